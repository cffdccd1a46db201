Imports System
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports System.Windows.Controls

Imports Dll_Infraestructura2024.Util.Interfaces
Imports Dll_Infraestructura2024.Util.Task
Imports Dll_Infraestructura2024.Util.Numeros
Imports Dll_Infraestructura2024.Util.Log
Imports Dll_Infraestructura2024.Util.Lanzar
Imports Dll_Infraestructura2024.Util.NomFic
Imports Dll_Infraestructura2024.Util.Progress

Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos


''' <summary>
''' Renames every item of the input collection whose semaphore allows it, writes a log report in the
''' folder of the first item, and leaves the overall result in ResultadoValidacion.
''' </summary>
Public Class RenameFicherosSeleccionadosCqsTask
    Inherits VariablesTaskBase
    Implements ICommandSencilla

    ' Me llega desde la capa Gui
    Public Property ValorEntradaColeccionFicherosParaReemplazarNombre As ColeccionFicherosParaReemplazarNombreCO

    ''' <summary>
    ''' Default for SeEscribeElLog. When it is False a null log is used, so every Log call in the
    ''' process can stay unconditional.
    ''' </summary>
    Const ESCRIBO_EL_INFORME_LOG As Boolean = True
    Dim Log As ILogSencillo2020
    Public Property SeEscribeElLog As Boolean = ESCRIBO_EL_INFORME_LOG

#Region "Constructor"

    ''' <summary>
    ''' Protected, so outside code builds the task through CreateNew, Create or the parameter
    ''' constructor. The input starts as Nothing, so CanExecute returns False until a collection is
    ''' set.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        ValorEntradaColeccionFicherosParaReemplazarNombre = Nothing
    End Sub


    ''' <summary>
    ''' The task comes back with no input, so the collection must be assigned before ExecuteTrabajo,
    ''' or ExecuteTrabajo returns without doing anything.
    ''' </summary>
    Public Shared Function CreateNew() As RenameFicherosSeleccionadosCqsTask
        Dim retorno As RenameFicherosSeleccionadosCqsTask = New RenameFicherosSeleccionadosCqsTask()

        Return retorno
    End Function

    Public Shared Function Create(paramValorEntradaColeccionFicherosParaReemplazarNombre As ColeccionFicherosParaReemplazarNombreCO) As RenameFicherosSeleccionadosCqsTask
        Dim retorno As RenameFicherosSeleccionadosCqsTask = New RenameFicherosSeleccionadosCqsTask() With {
            .ValorEntradaColeccionFicherosParaReemplazarNombre = paramValorEntradaColeccionFicherosParaReemplazarNombre
        }
        Return retorno
    End Function

    ''' <summary>
    ''' Este constructor lo que hace es evitar que yo me llame a mi mismo con el constructor parameterless
    ''' en la fabrica
    ''' </summary>
    Public Sub New(paramValorEntradaColeccionFicherosParaReemplazarNombre As ColeccionFicherosParaReemplazarNombreCO)
        Me.New()
        Me.ValorEntradaColeccionFicherosParaReemplazarNombre = paramValorEntradaColeccionFicherosParaReemplazarNombre
    End Sub


#End Region

#Region "Implemento los metodos de ICommandSencilla"

    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged


    ''' <summary>
    ''' Starts as True, so the first CanExecute on a non-empty collection raises no event. Only a
    ''' change from the last returned value raises CanExecuteChanged.
    ''' </summary>
    Dim campoCanExecuteAnterior As Boolean = True

    ''' <summary>
    ''' Returns False for a Nothing or empty collection. Calling it can raise CanExecuteChanged, so
    ''' it is not free of side effects.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
        Dim resultado As Boolean = True
        If Me.ValorEntradaColeccionFicherosParaReemplazarNombre Is Nothing OrElse Me.ValorEntradaColeccionFicherosParaReemplazarNombre.Count = 0 Then resultado = False

        If resultado <> Me.campoCanExecuteAnterior Then
            Me.campoCanExecuteAnterior = resultado
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End If

        Return resultado
    End Function
#End Region

#Region "Command"

    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
        ' Esto es un comando que puede llamarse desde un boton
        ' si se llama desde un boton, hay que volver a ejecutar CanExecute
        ' antes de el proceso
        ' y ademas, lo hacemos aqui, porque si es llamado desde CancelableTask
        ' no se vuelve a ejecutar.
        ' Y si viene desde un boton, tampoco deberia haber ejecutado el boton
        ' si no puedo ejecutar la funcion
        ' With an empty batch the task ends Faulted with the reason, so a caller waiting on
        ' TaskStatus stops waiting.
        If Me.CanExecute() = False Then
            Me.ResultadoValidacion = New ValidationResult(False, "Proceso [RenameFicherosDirectorio] no ejecutado. la coleccion tiene valor NULL o EMPTY ")
            Me.TaskStatus = TaskStatus.Faulted
            Return
        End If

        ' The rename runs to its end before this returns, and its outcome is stored in
        ' ResultadoValidacion inside the Finally block of the rename method.
        Task.Run(Function() AccionRenameFicherosDirectorio()).GetAwaiter().GetResult()

    End Sub

    ''' <summary>
    ''' Es una funcion auxiliar de ejecucion que dispara una excepcion en el caso
    ''' de que se detecte que se este llamando a la funcion ExecuteTrabajo
    ''' sin haberse llamado previamente a la funcion CanExecute()
    '''
    ''' </summary>
    Private Sub AuxDispararErrorExecute()
        ' Provoco una excepcion porque si ahora me llaman a mi ExecuteTrabajo
        ' directamente sin haber ya pasado por mi anterior funcion CanExecute()
        Dim mensaje As String = Me.ResultadoValidacion.ErrorContent.ToString()
        Using logAplicacion As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
            logAplicacion.WriteEntryError(mensaje)
        End Using

        WpfLanzarNotepad.MostarTextoToNotePad(mensaje)

        Throw New ArgumentException(mensaje)


    End Sub

    ' Implementacion de IDisposable

    ''' <param name="paramQuienMeLLama">Si true, me llama alguien. Si false, me llama el GC</param>
    Protected Overrides Sub Dispose(paramQuienMeLLama As Boolean)

        If Me.IsDisposed = False Then
            ' The collection is released and the base Dispose is called only on an explicit
            ' Dispose. A call from the GC does nothing here.
            If paramQuienMeLLama Then

                ' libero recursos
                If Me.ValorEntradaColeccionFicherosParaReemplazarNombre IsNot Nothing Then
                    Me.ValorEntradaColeccionFicherosParaReemplazarNombre.Clear()
                    Me.ValorEntradaColeccionFicherosParaReemplazarNombre = Nothing
                End If

                MyBase.Dispose(paramQuienMeLLama)
            Else
                'el GC libera sus recursos
            End If
        End If
    End Sub

#End Region

#Region "Metodos que realizan la tarea"

    ''' <summary>
    ''' A Nothing or empty collection returns a failed result before any log, status or progress is
    ''' touched. Every other path stores its result in ResultadoValidacion.
    ''' </summary>
    Private Async Function AccionRenameFicherosDirectorio() As Task(Of ValidationResult)


        ' Default failure result. Every path that reaches the end of the Try or the Catch replaces
        ' it.
        Dim ValidationResultADevolver As ValidationResult = New ValidationResult(False, "Proceso [RenameFicherosDirectorio] aun no se ha ejecutado ")

        ' La lista no puede estar sin valor.
        If Me.ValorEntradaColeccionFicherosParaReemplazarNombre Is Nothing OrElse Me.ValorEntradaColeccionFicherosParaReemplazarNombre.Count = 0 Then
            Return New ValidationResult(False, "Proceso [RenameFicherosDirectorio] no ejecutado. la coleccion tiene valor NULL o EMPTY ")

        End If

        Dim mensaje As String
        ' The report always goes into the folder of the first item, even when later items are in
        ' other folders. For example, C:\Fotos\a.jpg gives
        ' C:\Fotos\InformeProceso_RenameFicherosDirectorio.LandavelLog.
        Dim rutaDirectorio As String = Me.ValorEntradaColeccionFicherosParaReemplazarNombre(0).FicheroViejoFI.DirectoryName
        ' The trailing separator is needed because the file name is joined to the folder by plain
        ' concatenation.
        rutaDirectorio = Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(rutaDirectorio)
        Dim nombreSinExtension As String = "InformeProceso_RenameFicherosDirectorio"
        Dim extension As String = "LandavelLog"
        Dim rutaNombreFic As New IO.FileInfo($"{rutaDirectorio}{nombreSinExtension}.{extension}")
        If Me.SeEscribeElLog Then
            Me.Log = New LogSencillo2020(rutaNombreFic)
        Else
            Me.Log = New LogSencillo2020Null()
        End If

        Me.Log.WriteEntry("----")
        Me.Log.WriteEntry($" Proceso  Rename los ficheros que estan en la coleccion de entrada")
        Me.Log.WriteEntry($" Los item de la coleccion contienen ")
        Me.Log.WriteEntry($" Un objeto [FileInfo] con el nombre viejo del fichero")
        Me.Log.WriteEntry($" Un objeto [FileInfo] con el nombre nuevo del fichero")
        Me.Log.WriteEntry($" Un [semaforo] que indica si se puede cambiar el nombre o no")
        Me.Log.WriteEntry("----")


        Dim ContadorResultados As DiccionarioContadores = DiccionarioContadores.CreateNew

        ' One rename object is reused for every item. Its inputs are overwritten on each pass and
        ' its ResultadoValidacion is read right after the await, so items must run one at a time.
        Dim objFileRename As FileRename2024Cqs = FileRename2024Cqs.CreateNew()


        ' The status moves from Created to Running, then ends as RanToCompletion or Faulted.
        ' IsBusy is cleared again in Finally whatever happens.
        Me.TaskStatus = TaskStatus.Created
        Me.IsBusy = True
        Me.Log.WriteEntry($"TaskStatus..: [{Me.TaskStatus.ToString()}] ")

        Try

            Me.TaskStatus = TaskStatus.Running
            Me.IsBusy = True

            Me.Log.WriteEntry($"Inicio del proceso Rename ")
            Me.Log.WriteEntry($"----")

            Me.campoPorcentajeTareaRealizada = 0
            ' The progress total is the item count, so 10 items give Valor100Por100 = 10 while
            ' ValorParcial starts at 0.
            Me.campoPorcentajeValor100x100Trabajo = Me.ValorEntradaColeccionFicherosParaReemplazarNombre.Count()

            ' Progress is optional. Without it, the log is the only report.
            If Me.Progress IsNot Nothing Then
                Me.ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                Me.ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                Me.ProcentajeEvent.Identificador = String.Empty

                ' Los percentajes son fijos para RunWoker. En cualquier otro caso hay que sobreescribirlos
                Me.Progress.Report(Me.ProcentajeEvent)
            End If

            ' Set both by items rejected by the rules and by renames that fail. Either one makes
            ' the overall result False.
            Dim existeAlgunFicheroNoModificado As Boolean = False

            ' Recorro toda la coleccion pasada por parametros
            For Each itemFichero As UnItemColeccionFicheros In Me.ValorEntradaColeccionFicherosParaReemplazarNombre

                ' Every item counts as treated. The semaphore then splits it into accepted or
                ' rejected.
                ContadorResultados.SumarUnoTotalTratados()


                ' Items that fail the naming rules are never handed to the rename object.
                If itemFichero.SemaforoPuedoCambiarElNombre Then
                    ContadorResultados.SumarUnoTotalAceptados()

                    ' El fichero cumple todas las reglas de validacion

                    objFileRename.ValorEntradaNombreFicheroViejoFI = itemFichero.FicheroViejoFI
                    objFileRename.ValorEntradaNombreFicheroNuevoFI = itemFichero.FicheroNuevoFI
                    ' The rename runs on a thread-pool thread, and awaiting it keeps the loop
                    ' strictly sequential.
                    Await Task.Run(AddressOf objFileRename.ExecuteTrabajo)

                    If objFileRename.ResultadoValidacion.IsValid Then
                        ContadorResultados.SumarUno("Aceptados-NombreCambiado")
                        ' The rename's own message is logged when it has one. Otherwise a generic
                        ' Ok line naming the old file is logged.
                        If objFileRename.ResultadoValidacion.ErrorContent Is Nothing OrElse String.IsNullOrWhiteSpace(objFileRename.ResultadoValidacion.ErrorContent.ToString()) Then
                            mensaje = $"Proceso [RenameFicherosDirectorio] - Ok - Rename fichero [{itemFichero.FicheroViejoFI.FullName}] finalizado Ok "
                        Else
                            mensaje = objFileRename.ResultadoValidacion.ErrorContent.ToString()
                        End If

                        Me.Log.WriteEntryInfo(mensaje)
                    Else
                        existeAlgunFicheroNoModificado = True
                        ContadorResultados.SumarUno("Aceptados-Nombre-NO-Cambiado")
                        If objFileRename.ResultadoValidacion.ErrorContent Is Nothing OrElse String.IsNullOrWhiteSpace(objFileRename.ResultadoValidacion.ErrorContent.ToString()) Then
                            mensaje = $"Proceso [RenameFicherosDirectorio] - ERROR - Rename fichero [{itemFichero.FicheroViejoFI.FullName}]  Con un error no definido"
                        Else
                            mensaje = objFileRename.ResultadoValidacion.ErrorContent.ToString()
                        End If

                        Me.Log.WriteEntryWarning(mensaje)
                    End If

                    ' Only accepted items advance the progress counter. Rejected items are logged
                    ' but not reported to Progress.
                    Me.campoPorcentajeTareaRealizada += 1
                    If Me.Progress IsNot Nothing Then
                        Me.ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                        Me.ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                        Me.ProcentajeEvent.Identificador = mensaje

                        ' Los percentajes son fijos para RunWoker. En cualquier otro caso hay que sobreescribirlos
                        Me.Progress.Report(Me.ProcentajeEvent)
                    End If

                Else
                    ContadorResultados.SumarUnoTotalRechazados()
                    ' un fichero no cumple algunas reglas de validacion.
                    existeAlgunFicheroNoModificado = True
                    mensaje = String.Empty
                    ' Builds a two-line warning: a header with the old file name, then the rule
                    ' error or "Error sin definir".
                    Using w As IO.StringWriter = New IO.StringWriter()
                        w.WriteLine($"Proceso [RenameFicherosDirectorio] - ERROR - El fichero [{itemFichero.FicheroViejoFI.FullName}] no cumple las reglas de validacion y no se cambia de nombre")
                        If itemFichero.ResultadoValidacion.ErrorContent Is Nothing OrElse String.IsNullOrWhiteSpace(itemFichero.ResultadoValidacion.ErrorContent.ToString()) Then
                            w.WriteLine($"Error sin definir")
                        Else
                            w.WriteLine(itemFichero.ResultadoValidacion.ErrorContent.ToString())
                        End If

                        w.Flush()
                        mensaje = w.ToString()
                    End Using

                    Me.Log.WriteEntryWarning(mensaje)
                End If

            Next

            ' The overall result is True only when every item was accepted and renamed.
            If existeAlgunFicheroNoModificado Then
                ' Ha habido algún Error
                mensaje = "Proceso [RenameFicherosDirectorio] - ERROR - Ha habido algunos fichros que no se cambiaron de nombre"
                ValidationResultADevolver = New ValidationResult(False, mensaje)

                Me.Log.WriteEntryWarning(mensaje)
            Else
                ' no ha habido ningún Error
                mensaje = "Proceso  [RenameFicherosDirectorio] - Ok - Proceso finalizado Ok"
                ValidationResultADevolver = New ValidationResult(True, mensaje)

                Me.Log.WriteEntryInfo(mensaje)
            End If


            Me.campoPorcentajeTareaRealizada = Me.campoPorcentajeValor100x100Trabajo
            If Me.Progress IsNot Nothing Then
                Me.ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                Me.ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                Me.ProcentajeEvent.Identificador = String.Empty

                ' Los percentajes son fijos para RunWoker. En cualquier otro caso hay que sobreescribirlos
                Me.Progress.Report(Me.ProcentajeEvent)
            End If

            ' The result is published before the final status, which the screen polls for.
            Me.ResultadoValidacion = ValidationResultADevolver
            Me.TaskStatus = TaskStatus.RanToCompletion
            Me.IsBusy = False

        Catch ex As Exception
            ' Ha habido un error que ha provocado una excepcion
            Me.ResultadoValidacion = New ValidationResult(False, ex.Message)
            Me.TaskStatus = TaskStatus.Faulted
            Me.IsBusy = False


            ' The exception message becomes the returned result, and it is also written to the
            ' log.
            ValidationResultADevolver = New ValidationResult(False, ex.Message)

            ' Tambien lo escribo en el log, porque el Resultado se me puede perder y al mismo tiempo quiero que me devuelvan el Resultado
            Me.Log.WriteEntryError(ex.Message)


        Finally

            ' Runs on success and on failure: the counter report is written, the log is closed,
            ' the counters are disposed and the result is published.
            Me.Log.WriteEntry("/Eof - proceso")
            Me.IsBusy = False
            Me.Log.WriteEntry(ContadorResultados.ToInforme())
            Me.Log.Close()
            ContadorResultados.Dispose()

            ' Devuelvo el resultado del proceso
            Me.ResultadoValidacion = ValidationResultADevolver

        End Try
        Return ValidationResultADevolver
    End Function


#End Region


End Class
