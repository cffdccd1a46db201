' Lists the files of one directory for display: the directory is checked, a file search task is
' run on it with fixed options, and the files found are gathered into an observable collection
' that a WPF grid can bind to. ExecuteTrabajo checks CanExecute, and then Refresh runs RefreshTask
' on a separate task and blocks until it ends, so callers see a synchronous call. RefreshTask
' writes a process log into the same directory and leaves that log file out of the results. It
' records the outcome in TaskStatus, IsBusy and ResultadoValidacion. The input directory and the
' output collection are instance state read by validation, counting and Dispose.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.Ficheros
Imports Dll_Infraestructura2024.Util.Interfaces
Imports Dll_Infraestructura2024.Util.Log
Imports Dll_Infraestructura2024.Util.Numeros
Imports Dll_Infraestructura2024.Util.Task
Imports H_FotosComprobarEstandarNombres2024.Utils
Imports Dll_Infraestructura2024.Util.Directorios
Imports Wpf_Dll_Libreria_2024.Util.Ficheros
Imports Wpf_Dll_Libreria_2024.Util.Ficheros.Busquedas

''' <summary>
''' Antes de clase CargaFicherosDelDirectorioTask
''' Clase Destinada a Validar los Datos de formularios que quiero levantar
''' para que sirva de ejemplo (sencillo es eso)
''' </summary>
Public Class CargaFicherosDelDirectorioCQSTask
    Inherits VariablesTaskBase
    Implements ICommandSencilla

#Region " Constructores "
    ''' <summary>
    ''' Returns an instance with no directory, so CanExecute stays false until
    ''' ValorEntradaDirectorioInicialDI is assigned.
    ''' </summary>
    Public Shared Function CreateNew() As CargaFicherosDelDirectorioCQSTask
        Dim MiNew As New CargaFicherosDelDirectorioCQSTask()
        Return MiNew
    End Function
    ''' <summary>
    ''' Stores a fresh DirectoryInfo built from the argument's FullName rather than the caller's
    ''' object. A null argument fails on FullName before the property setter's null check can apply.
    ''' </summary>
    Public Shared Function Create(paramDirectorioInicialDI As DirectoryInfo) As CargaFicherosDelDirectorioCQSTask
        Dim MiNew As New CargaFicherosDelDirectorioCQSTask With {
            .ValorEntradaDirectorioInicialDI = New DirectoryInfo(paramDirectorioInicialDI.FullName)
        }
        Return MiNew
    End Function
    ''' <summary>
    ''' Defaults: the process log is written, and no progress reporter or cancellation token is
    ''' passed on to the search.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.SeEscribeElLog = True
        Me.Progress = Nothing
        Me.TokenCancelacion = Nothing
    End Sub

    Public Sub New(paramDirectorioInicialDI As DirectoryInfo)
        ' Chains to the parameterless constructor so the log default and the empty progress
        ' settings apply first.
        MyClass.New()

        Me.ValorEntradaDirectorioInicialDI = New DirectoryInfo(paramDirectorioInicialDI.FullName)

    End Sub
    ''' <summary>
    ''' Progress and TokenCancelacion are handed unchanged to BuscarFicherosCqsTask in RefreshTask,
    ''' which is where reporting and cancellation take effect.
    ''' </summary>
    Public Sub New(paramDirectorioInicialDI As DirectoryInfo,
                   paramProgress As IProgress(Of PorcentajeRealizadoEventArgs),
                   paramTokenCancelacion As System.Threading.CancellationToken)
        Call Me.New()
        Me.ValorEntradaDirectorioInicialDI = New DirectoryInfo(paramDirectorioInicialDI.FullName)

        Me.Progress = paramProgress
        Me.TokenCancelacion = paramTokenCancelacion

    End Sub
#End Region

#Region " Refresh Requery "
    ''' <remarks>
    ''' Las funciones CQS tienen QUE SER todas SINCRONOS
    ''' </remarks>
    Public Sub Refresh()
        ' RefreshTask runs on its own task with the LongRunning hint, and Wait blocks the caller
        ' until it finishes, which keeps the call synchronous. Anything thrown outside
        ' RefreshTask's Try block, such as while the log is being created, reaches the caller
        ' wrapped in an AggregateException by Wait.
        Dim tarea = New Task(
                Sub()
                    Me.RefreshTask()
                End Sub, TaskCreationOptions.PreferFairness Or
                         TaskCreationOptions.LongRunning)
        tarea.Start()
        tarea.Wait()
    End Sub
    ''' <summary>
    ''' Reads the directory through the search task and fills the output collection. Errors inside
    ''' the Try block are not rethrown: success and failure both end in TaskStatus, IsBusy and
    ''' ResultadoValidacion, which callers must read afterwards.
    ''' </summary>
    Public Sub RefreshTask()
        ' On this exit no log is written and ResultadoValidacion holds the reason from Validate.
        If Not Me.CanExecute Then
            ' Salida
            Me.Validate()
            Me.TaskStatus = TaskStatus.Faulted
            Me.IsBusy = False
            Exit Sub
        End If

        Dim dirAuxiliar As String = Me.ValorEntradaDirectorioInicialDI.FullName
        ' The separator is added at the end so the log path below can be built by plain
        ' concatenation. For a directory C:\Fotos, the log becomes
        ' C:\Fotos\InformeProceso_CargaFicherosDelDirectorioCQSTask with the fixed extension.
        dirAuxiliar = UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(dirAuxiliar)
        Dim nombreFicheroLog As String = String.Format("InformeProceso_{0}",
                                                       MethodBase.GetCurrentMethod.DeclaringType.Name)
        Dim myExtOriginal As String = "LandavelLog"
        Dim myFicheroLog As New FileInfo(String.Format("{0}{1}.{2}",
                                                  dirAuxiliar,
                                                 nombreFicheroLog,
                                                 myExtOriginal))
        ' With logging off, a null-object log is used, so every WriteEntry and Close below can be
        ' called without checks.
        If Me.SeEscribeElLog = True Then
            Me.Log = New LogSencillo2020(myFicheroLog)
        Else
            Me.Log = New LogSencillo2020Null
        End If
        Me.Log.WriteEntry("--------")
        Me.Log.WriteEntry("myProceso [{0}]", MethodBase.GetCurrentMethod.DeclaringType.Name)
        Me.Log.WriteEntry("--------")
        Me.Log.WriteEntry("Este proceso se encarga de leer todos los ficheros de un directorio ")
        Me.Log.WriteEntry("y cargarlos en una colección (FileInfo) de ficheros")
        Me.Log.WriteEntry("Directorio Leído [{0}] ", Me.ValorEntradaDirectorioInicialDI.FullName)
        Me.Log.WriteEntry("--------")
        ' Created before the Try so the Finally block can always report and dispose it. It is
        ' later replaced by the counters from the search.
        Dim CountFicherosOK As IDiccionarioContadores = DiccionarioContadores.CreateNew
        CountFicherosOK.ValorEntradaNombreDeEsteContador = MethodBase.GetCurrentMethod.DeclaringType.Name
        Me.TaskStatus = TaskStatus.Created
        Me.IsBusy = True
        Me.Log.WriteEntry($"TaskStatus..: [{Me.TaskStatus.ToString}] ")

        ' Todas las task (o cqs) hay que ponerles este TRY/CATCH entero
        Try
            ' Añado esto para que funcione 
            ' el seguimiento de lanzamiento del proceso
            Me.TaskStatus = TaskStatus.Running
            Me.IsBusy = True
            Me.Log.WriteEntry($"TaskStatus..: [{Me.TaskStatus.ToString}] ")
            ' Reset to an empty collection at the start of each run, so a repeated Refresh does
            ' not add to the previous results.
            Me._ValorSalidaColeccionObservableFicherosDelDirectorioFI = New ObservableCollection(Of FileInfo)
            Me.campoPorcentajeTareaRealizada = 0
            Me.campoPorcentajeValor100x100Trabajo = Me.CountFicherosDirectorio
            Me.Log.WriteEntry("Iniciando el proceso de lectura de ficheros del directorio")
            ' Search options: only the top level of the directory is searched, and drive roots are
            ' allowed. Hidden, read-only, empty or missing directories are refused. Hidden files
            ' and files not on disk are skipped, while read-only and empty files are kept.
            Using validadorFicheros As New OpcionesDeBusquedaVO
                validadorFicheros.Reset()

                validadorFicheros.PermitirBusquedasRecursivasEnSubdirectorios = False
                validadorFicheros.PermitirDirectoriosOcultos = False
                validadorFicheros.PermitirDirectoriosQueNoExistenEnDisco = False
                validadorFicheros.PermitirDirectoriosRaizDeUnidades = True
                validadorFicheros.PermitirDirectoriosReadOnly = False
                validadorFicheros.PermitirDirectoriosVacios = False

                validadorFicheros.PermitirFicherosOcultos = False
                validadorFicheros.PermitirFicherosQueNoExistenEnDisco = False
                validadorFicheros.PermitirFicherosReadOnly = True
                validadorFicheros.PermitirFicherosVacios = True

                Me.Log.WriteEntry($" ---")
                Me.Log.WriteEntry($"Cargado el objeto VALIDADOR de Ficheros")
                Me.Log.WriteEntry($" ---")
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Buscar (recursivamente) En Subdirectorios    ", validadorFicheros.PermitirBusquedasRecursivasEnSubdirectorios)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Directorios Raíz De Unidades        ", validadorFicheros.PermitirDirectoriosRaizDeUnidades)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Directorios ReadOnly                ", validadorFicheros.PermitirDirectoriosReadOnly)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Directorios Ocultos                 ", validadorFicheros.PermitirDirectoriosOcultos)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Directorios Vacíos                  ", validadorFicheros.PermitirDirectoriosVacios)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Directorios Que No Existen En Disco ", validadorFicheros.PermitirDirectoriosQueNoExistenEnDisco)
                Me.Log.WriteEntry($" ---")
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Ficheros ReadOnly                   ", validadorFicheros.PermitirFicherosReadOnly)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Ficheros Ocultos                    ", validadorFicheros.PermitirFicherosOcultos)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Ficheros Vacíos                     ", validadorFicheros.PermitirFicherosVacios)
                Me.Log.WriteEntry("{0,-50}: [{1}]", " - Permitir Ficheros Que No Existen En Disco    ", validadorFicheros.PermitirFicherosQueNoExistenEnDisco)
                Me.Log.WriteEntry($" ---")
                ' The search receives this task's progress reporter and cancellation token. Its
                ' own log is switched on regardless of SeEscribeElLog.
                Using trabajo As New BuscarFicherosCqsTask(validadorFicheros, Me.ValorEntradaDirectorioInicialDI, Me.Progress, Me.TokenCancelacion)
                    trabajo.SeEscribeElLog = True
                    ' A nested task is started and waited on, so the list and the counters are
                    ' read only after the search has finished.
                    Dim tareaBusqueda = New Task(
                        Sub()
                            trabajo.ExecuteTrabajo()
                        End Sub)
                    tareaBusqueda.Start()
                    tareaBusqueda.Wait()
                    Me.Log.WriteEntry("Búsqueda")
                    Me.Log.WriteEntry("Se han encontrado [{0}] ficheros en el directorio", trabajo.ListaFicherosOfFileInfo.Count)

                    ' Quiero contabilizar los errores que me encuentre
                    ' Para obtener estos datos tengo que pasar un objeto DiccionarioContador
                    CountFicherosOK = trabajo.Contadores.ToClone

                    ' Replaced again just before filling, so only files from this search end up in
                    ' the output.
                    Me._ValorSalidaColeccionObservableFicherosDelDirectorioFI = New System.Collections.ObjectModel.ObservableCollection(Of FileInfo)
                    For Each fichero As FileInfo In trabajo.ListaFicherosOfFileInfo
                        ' This task's own log, written in the same folder, is not one of the found files.
                        If Me.SeEscribeElLog AndAlso UtilDirectorios.Equals(fichero, myFicheroLog) Then Continue For
                        Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI.Add(fichero)
                        ' Each kept file is logged with a running number, so the log lists the
                        ' same files the collection receives.
                        Me.Log.WriteEntry(ImplementacionValidationResult.ComponerMensajeParaErrorContent(paramConNumerador:=True, paramCaption:=Nothing, paramContent:=fichero.FullName, paramNote:=Nothing, paramInfo:=Nothing))
                    Next
                End Using
            End Using
            ' Reached only when the search and the copy loop finish without an exception. The
            ' summary count below comes from the filtered collection, so it is one less than the
            ' count logged at Búsqueda when the search found the log file.
            Me.TaskStatus = TaskStatus.RanToCompletion
            Me.IsBusy = False
            Me.Log.WriteEntry($"TaskStatus..: [{Me.TaskStatus.ToString}] ")
            Me.Log.WriteEntry($"/Eof - proceso de lectura de ficheros del directorio")
            'Salida
            Dim msg As String
            Using sr As New StringWriter()
                sr.WriteLine("Finalizada (sin problemas) la búsqueda de ficheros ")
                sr.WriteLine("Directorio [{0}] ", Me.ValorEntradaDirectorioInicialDI.FullName)
                sr.WriteLine("Se han encontrado [{0}] ficheros", Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI.Count)
                sr.Flush()
                msg = sr.ToString()
            End Using
            'Salida
            Me.ResultadoValidacion = New ValidationResult(True, msg)

        Catch ex As Exception
            ' Exceptions are stored in ResultadoValidacion, not rethrown. An exception from the
            ' search task arrives wrapped in an AggregateException by Wait, so the stored message
            ' is the wrapper's message.
            Me.TaskStatus = TaskStatus.Faulted
            Me.IsBusy = False
            Me.ResultadoValidacion = New ValidationResult(False, ex.Message)
        Finally
            ' Añado esto para que funcione 
            ' el seguimiento de lanzamiento del proceso
            Me.IsBusy = False
            ' Runs on success and failure alike: the counter report is appended before the log is
            ' closed, and then the counters are released.
            Me.Log.WriteEntry(CountFicherosOK.ToInforme)
            Me.Log.Close()
            CountFicherosOK.Dispose()
            CountFicherosOK = Nothing
        End Try

    End Sub
#End Region

#Region " VALIDATION "
    ''' <summary>
    ''' Runs the checks, stores the result in ResultadoValidacion and returns that same object.
    ''' </summary>
    Public Function Validate() As ValidationResult
        Me.ResultadoValidacion = Me.AuxFuncionValidadora
        Return Me.ResultadoValidacion
    End Function
    ''' <summary>
    ''' The checks are nested: a null directory skips the existence check, and a missing directory
    ''' skips the file check, so each failure is reported without the deeper checks. The file check
    ''' counts only top-level files.
    ''' </summary>
    Private Function AuxFuncionValidadora() As ValidationResult
        Dim resultado As ValidationResult = ValidationResult.ValidResult
        Dim listaErrores As New List(Of String)
        If Me.ValorEntradaDirectorioInicialDI Is Nothing Then

            listaErrores.Add(String.Format("{0} -- {1}",
                                           "El directorio (ValorEntradaDirectorioInicialDI) donde se buscaran los ficheros tiene un valor NULL ",
                                           "ERROR - Regla de negocio, La colección No puede tener un valor [NULL]"))
        Else
            If Not Me.ValorEntradaDirectorioInicialDI.Exists Then
                listaErrores.Add(String.Format("{0} -- {1}",
                                           "El directorio (ValorEntradaDirectorioInicialDI) donde se buscaran los ficheros  no existe",
                                           "ERROR - Regla de negocio, El directorio tiene que existir"))
            Else
                If Me.ValorEntradaDirectorioInicialDI.GetFiles.Length = 0 Then
                    listaErrores.Add(String.Format("{0} -- {1}",
                                           "El directorio (ValorEntradaDirectorioInicialDI) donde se buscaran los ficheros  no tiene ningún fichero",
                                           "ERROR - Regla de negocio, El directorio no puede estar vacío"))
                End If
            End If
        End If
        ' On any error, the message gets a header with the class, the method and the local time,
        ' followed by each error text. Without errors, ValidResult is returned.
        If listaErrores.Count > 0 Then
            Dim errorGeneral As String
            'converts to string
            Using writer As New StringWriter(CultureInfo.CurrentCulture)
                writer.WriteLine("----")
                writer.WriteLine("{0,-11} [{1}]", "Clase", MethodBase.GetCurrentMethod.DeclaringType.Name)
                writer.WriteLine("{0,-11} [{1}]", "Función", MethodBase.GetCurrentMethod.Name)
                writer.WriteLine("{0,-11} [{1}]", "Fecha local", DateTime.Now.ToString("F"))
                writer.WriteLine("----")
                writer.WriteLine("PROBLEMAS DE VALIDACION ")
                If listaErrores.Count > 1 Then
                    writer.WriteLine("Encontrados  {0}", listaErrores.Count)
                End If
                For Each item As String In listaErrores
                    writer.WriteLine(item)
                Next
                writer.Flush()
                errorGeneral = writer.ToString()
            End Using
            resultado = New ValidationResult(False, errorGeneral)
        End If
        Return resultado
    End Function

#End Region

#Region " Execute CanExecuteCambiado Implementado ¿Razor-Blazor? Me lo acabo de inventar igual o dual "
    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged
    Private campoCanExecuteAnterior As Boolean = True
    ''' <summary>
    ''' Needs a non-null directory with a non-blank path that exists. Unlike Validate, an empty
    ''' directory still passes here.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
        Dim resultadoCanExecute As Boolean = False
        If Me.ValorEntradaDirectorioInicialDI IsNot Nothing AndAlso
            Not String.IsNullOrWhiteSpace(Me.ValorEntradaDirectorioInicialDI.FullName) AndAlso
            Me.ValorEntradaDirectorioInicialDI.Exists Then
            resultadoCanExecute = True
        Else
            resultadoCanExecute = False
        End If
        'Escribimos una propiedad que avisa al front de que ha habido un cambio (IsValid)
        If Not Object.Equals(Me.campoCanExecuteAnterior,
                             resultadoCanExecute) Then
            Me.campoCanExecuteAnterior = resultadoCanExecute
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End If
        Return resultadoCanExecute
    End Function

    ''' <summary>
    ''' Entry point for the command: invalid input goes to AuxDispararErrorExecute, which throws;
    ''' valid input runs Refresh, whose outcome is then read from TaskStatus and
    ''' ResultadoValidacion.
    ''' </summary>
    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
        If Not Me.CanExecute Then
            Call Me.AuxDispararErrorExecute()
            Exit Sub
        End If

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Writes the current ResultadoValidacion text to the application log and passes it to
    ''' WpfLanzarNotepad.MostarTextoToNotePad. It then throws that text as an ArgumentException, so
    ''' ExecuteTrabajo never returns normally on invalid input.
    ''' </summary>
    Private Sub AuxDispararErrorExecute()
        Dim errorTexto As String = Me.ResultadoValidacion.ErrorContent.ToString
        Using miLog As New LogAplicacion2020(MethodBase.GetCurrentMethod.Module.Name)
            miLog.WriteEntryError(errorTexto)
        End Using
        Call Dll_Infraestructura2024.Util.Lanzar.WpfLanzarNotepad.MostarTextoToNotePad(errorTexto)
        ' Disparoun error
        Throw New ArgumentException(errorTexto)
    End Sub
#End Region

#Region " IDisposable "
    ''' <summary>
    ''' El objeto <seealso cref="Dispose" /> ha sido llamado.
    ''' </summary>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)
        ' Managed cleanup runs once, and only when called from Dispose. Clearing the collection
        ' raises its change notification to any bound view before the reference is dropped, and
        ' the base class is disposed on this same path.
        If Not Me.IsDisposed Then
            If paramQuienMeLLama Then
                If Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI IsNot Nothing Then
                    Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI.Clear()
                    Me._ValorSalidaColeccionObservableFicherosDelDirectorioFI = Nothing
                End If
                If Me.ValorEntradaDirectorioInicialDI IsNot Nothing Then
                    Me.ValorEntradaDirectorioInicialDI = Nothing
                End If

                MyBase.Dispose(True)
            Else
                ' Ha sido el GarbageColl<< quien me libera
                ' Solo libero recursos no gestionados
            End If
        End If
    End Sub
#End Region

#Region " Directorios Varios Propiedades "
    ''' <summary>
    ''' Returns 0 after Dispose has released the collection.
    ''' </summary>
    Public ReadOnly Property CountFicherosDirectorio As Integer
        Get
            If Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI Is Nothing Then
                Return 0
            Else
                Return Me.ValorSalidaColeccionObservableFicherosDelDirectorioFI.Count
            End If
        End Get
    End Property

    Private campoDirectorioInicialDI As DirectoryInfo = Nothing
    ''' <summary>
    ''' Null assignments are ignored, so the property cannot be reset to Nothing. A new
    ''' DirectoryInfo is stored only when the path differs ignoring case: with C:\Fotos stored,
    ''' assigning c:\FOTOS keeps the old object.
    ''' </summary>
    Public Property ValorEntradaDirectorioInicialDI As DirectoryInfo
        Get
            Return Me.campoDirectorioInicialDI
        End Get
        Set(value As DirectoryInfo)
            If value Is Nothing Then
                Exit Property
            End If
            Dim tengoQueCambiar As Boolean = False
            If Me.campoDirectorioInicialDI Is Nothing AndAlso value Is Nothing Then
                tengoQueCambiar = False
            ElseIf Me.campoDirectorioInicialDI Is Nothing OrElse value Is Nothing Then
                tengoQueCambiar = True

            Else
                If Not String.Equals(Me.campoDirectorioInicialDI.FullName.ToUpper,
                        value.FullName.ToUpper) Then
                    tengoQueCambiar = True
                End If
            End If
            If tengoQueCambiar Then
                Me.campoDirectorioInicialDI = New DirectoryInfo(value.FullName)
            End If
        End Set
    End Property
#End Region

#Region " Variables Seguimiento "
    Private Const ESCRIBO_EL_INFORME_LOG As Boolean = True
    ''' <summary>
    ''' Aplicaciones :
    ''' </summary>
    Private Log As ILogSencillo2020
#End Region

    ''' <summary>
    ''' Hidden from the debugger, since the public property below shows the same collection. It
    ''' starts empty, so the property is non-null until Dispose.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _ValorSalidaColeccionObservableFicherosDelDirectorioFI As ObservableCollection(Of FileInfo) = New ObservableCollection(Of FileInfo)

    ''' <summary>
    ''' NO PUEDE SER UNA LISTA <see cref="List(Of FileInfo)"/>
    ''' lleva que sea una <seealso cref="ObservableCollection(Of FileInfo)"/> 
    ''' Si no el Datagrid del WPF que me muestra la colección no se ENTERA que se ha cambiado la colección
    ''' </summary>
    Public ReadOnly Property ValorSalidaColeccionObservableFicherosDelDirectorioFI As ObservableCollection(Of FileInfo)
        Get
            Return _ValorSalidaColeccionObservableFicherosDelDirectorioFI
        End Get
    End Property
    ''' <summary>
    ''' Quiero que me diga si se produce el log de seguimiento
    ''' </summary>
    Public Property SeEscribeElLog As Boolean

End Class
