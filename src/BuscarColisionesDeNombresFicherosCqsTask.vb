' Checks a collection of files queued for renaming for name collisions, handing the per-file and
' cross-file rules to ColeccionObsevableParaCambioDeNombreValidationRule. Callers build an
' instance with Create or the public constructor, then run ExecuteTrabajo, which throws on a null
' or empty collection, or call BusquedaDeColisionesDeNombres directly, which only marks the task
' Faulted in that case. A run moves TaskStatus and IsBusy through their states, reports progress
' at zero and at full, writes a report log and stores the outcome in ResultadoValidacion. Dispose
' empties and releases the input collection.
Imports Dll_Infraestructura2024.LogDirectorios
Imports Dll_Infraestructura2024.Util.Log

Public Class BuscarColisionesDeNombresFicherosCqsTask
    Inherits Dll_Infraestructura2024.Util.Task.VariablesTaskBase
    Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla, System.IDisposable

    ''' <summary>
    ''' Input for the check. CanExecute needs it non-null with at least one item, and Dispose calls
    ''' Clear on it before setting it to Nothing.
    ''' </summary>
    Public Property ValorEntradaColeccionParaRenombrar As LayerAccesoDatos.ColeccionFicherosParaReemplazarNombreCO

    Const ESCRIBO_EL_INFORME_LOG As Boolean = True
    Dim Log As ILogSencillo2020
    ''' <summary>
    ''' When False, the run writes to LogSencillo2020Null instead of a file-backed LogSencillo2020.
    ''' </summary>
    Public Property SeEscribeElLog As Boolean = ESCRIBO_EL_INFORME_LOG

    ''' <summary>
    ''' Reachable from outside only through CreateNew and Create. It leaves the collection Nothing,
    ''' so CanExecute reports False until the property is set.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        ValorEntradaColeccionParaRenombrar = Nothing
    End Sub

    Public Shared Function CreateNew() As BuscarColisionesDeNombresFicherosCqsTask
        Return New BuscarColisionesDeNombresFicherosCqsTask
    End Function

    ''' <summary>
    ''' Uses an object initializer, so unlike the public constructor it accepts Nothing without
    ''' throwing.
    ''' </summary>
    Public Shared Function Create(paramValorEntradaColeccionParaRenombrar As LayerAccesoDatos.ColeccionFicherosParaReemplazarNombreCO) As BuscarColisionesDeNombresFicherosCqsTask
        Return New BuscarColisionesDeNombresFicherosCqsTask With {.ValorEntradaColeccionParaRenombrar = paramValorEntradaColeccionParaRenombrar}
    End Function

    Public Sub New(paramValorEntradaColeccionParaRenombrar As LayerAccesoDatos.ColeccionFicherosParaReemplazarNombreCO)
        Me.New()
        If paramValorEntradaColeccionParaRenombrar Is Nothing Then
            ArgumentNullException.ThrowIfNull(paramValorEntradaColeccionParaRenombrar)
        End If
        Me.ValorEntradaColeccionParaRenombrar = paramValorEntradaColeccionParaRenombrar
    End Sub


    ''' <summary>
    ''' When CanExecute fails, this returns after marking the task Faulted, without opening a log or
    ''' changing ResultadoValidacion.
    ''' </summary>
    Public Sub BusquedaDeColisionesDeNombres()

        If CanExecute() = False Then
            Me.TaskStatus = TaskStatus.Faulted
            MyBase.IsBusy = False
            Exit Sub
        End If

        ' Item(0) exists because CanExecute has just rejected empty collections. The report goes
        ' into the folder of the first item's original file.
        Dim rutaDirectorioLog As String = ValorEntradaColeccionParaRenombrar.Item(0).FicheroViejoFI.DirectoryName

        rutaDirectorioLog = Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(rutaDirectorioLog)

        Dim identificadorInforme As String = String.Format("InformeProceso_{0}", System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)
        Dim extLog As String = "LandavelLog"

        ' For a folder "D:\Fotos\" this gives
        ' "D:\Fotos\InformeProceso_BuscarColisionesDeNombresFicherosCqsTask.LandavelLog", because
        ' the identifier takes this class's name.
        Dim ficheroDestinoLogInforme As System.IO.FileInfo = New System.IO.FileInfo(String.Format("{0}{1}.{2}", rutaDirectorioLog, identificadorInforme, extLog))
        ' The switch is read at every run, so it can be changed between runs.
        If SeEscribeElLog = True Then
            Log = New LogSencillo2020(ficheroDestinoLogInforme)
        Else
            Log = New LogSencillo2020Null()
        End If

        Log.WriteEntry("----")
        Log.WriteEntry("Inicio del proceso  Comprobar los choques de nombres ")
        Log.WriteEntry(" Reglas de validación")
        Log.WriteEntry(" A) Control de existencia de valores en la colección para cambios de nombre")
        Log.WriteEntry(" B) Hacer la validación interna de cada item")
        Log.WriteEntry(" C) Comprobar nombres [Originales] no hay nombres repetidos")
        Log.WriteEntry(" D) Comprobar que en los [Nombres Generados] no hay nombres repetidos")
        Log.WriteEntry(" E) los viejos y los nuevos diferentes todos")
        Log.WriteEntry(" F) Los nuevos no deben existir en el disco")
        Log.WriteEntry("----")


        Dim ContadorResultados As Dll_Infraestructura2024.Util.Numeros.DiccionarioContadores = Dll_Infraestructura2024.Util.Numeros.DiccionarioContadores.CreateNew

        Dim resultadoFinalParaElResultado As New System.Windows.Controls.ValidationResult(False, "Tarea no iniciada")

        Me.TaskStatus = TaskStatus.Created
        MyBase.IsBusy = True
        Log.WriteEntry(String.Format("TaskStatus..: [{0}] ", Me.TaskStatus.ToString))

        Try

            Me.TaskStatus = TaskStatus.Running
            MyBase.IsBusy = True
            Log.WriteEntry(String.Format("TaskStatus..: [{0}] ", Me.TaskStatus.ToString))

            Log.WriteEntry("Inicio del proceso Comprobacion de colisiones de nombres ")
            Log.WriteEntry("----")

            ' The progress scale equals the item count. With 5 items this reports 0 of 5 here and
            ' 5 of 5 after validation, with no steps in between from this method.
            Me.campoPorcentajeTareaRealizada = 0
            Me.campoPorcentajeValor100x100Trabajo = ValorEntradaColeccionParaRenombrar.Count

            If MyBase.Progress IsNot Nothing Then
                ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                ProcentajeEvent.Identificador = String.Empty
                MyBase.Progress.Report(ProcentajeEvent)
            End If

            Dim mensajeControlValidado As String
            Dim ValidadorColeccion As ColeccionObsevableParaCambioDeNombreValidationRule = ColeccionObsevableParaCambioDeNombreValidationRule.CreateNew
            ' The validator gets the same progress sink and cancellation token, so any finer
            ' progress or cancellation comes from it.
            ValidadorColeccion.Progress = MyBase.Progress
            ValidadorColeccion.TokenCancelacion = MyBase.TokenCancelacion
            ' Using disposes the validator even when Validate throws.
            Using ValidadorColeccion

                '----- 1) la comprobacion de las reglas entre cada uno de los ficheros
                '     se hace en el validador
                resultadoFinalParaElResultado = ValidadorColeccion.Validate(Me.ValorEntradaColeccionParaRenombrar, System.Globalization.CultureInfo.CurrentCulture)
                ' The validator's message is logged as a warning whether the result is valid or
                ' not.
                mensajeControlValidado = resultadoFinalParaElResultado.ErrorContent.ToString
                Log.WriteEntryWarning(mensajeControlValidado)

                If MyBase.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = Me.campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.Identificador = String.Empty
                    MyBase.Progress.Report(ProcentajeEvent)
                End If
            End Using

            ' RanToCompletion means the check finished, not that it passed. The pass or fail
            ' outcome is in ResultadoValidacion.
            Me.TaskStatus = TaskStatus.RanToCompletion
            MyBase.IsBusy = False
            Log.WriteEntry(String.Format("TaskStatus..: [{0}] ", Me.TaskStatus.ToString))

        Catch ex As Exception
            Me.TaskStatus = TaskStatus.Faulted
            MyBase.IsBusy = False
            resultadoFinalParaElResultado = New System.Windows.Controls.ValidationResult(False, ex.Message)
        Finally
            Log.WriteEntry("/Eof - proceso")
            MyBase.IsBusy = False
            Log.WriteEntry(ContadorResultados.ToInforme)
            Log.Close()
            ContadorResultados.Dispose()
            MyBase.ResultadoValidacion = resultadoFinalParaElResultado

        End Try
    End Sub


#Region "Implementacion interface ICommandSencilla"
    Public Event CanExecuteChanged As EventHandler Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.CanExecuteChanged


    ''' <summary>
    ''' Starts True, so the first call that returns False raises CanExecuteChanged, and a first call
    ''' returning True does not.
    ''' </summary>
    Private campoCanExecuteAnterior As Boolean = True

    ''' <summary>
    ''' Calling this can raise CanExecuteChanged as a side effect, because every call compares its
    ''' result with the last one it stored.
    ''' </summary>
    Public Function CanExecute() As Boolean Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.CanExecute
        Dim resultado As Boolean = True
        If Me.ValorEntradaColeccionParaRenombrar Is Nothing Then
            resultado = False
        Else
            If Me.ValorEntradaColeccionParaRenombrar.Count = 0 Then
                resultado = False
            End If
        End If

        '----- control logico de disparar el evento-----
        Dim soyDiferente As Boolean = Not Object.Equals(Me.campoCanExecuteAnterior, resultado)
        If soyDiferente = True Then
            Me.campoCanExecuteAnterior = resultado
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End If

        Return resultado
    End Function

    Public Sub ExecuteTrabajo() Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.ExecuteTrabajo
        ' A failed check here ends in an exception, unlike a direct call to
        ' BusquedaDeColisionesDeNombres.
        If Me.CanExecute = False Then
            ' Unlike a direct call to BusquedaDeColisionesDeNombres, this path ends in an
            ' exception. AuxDispararErrorExecute reads the message set here.
            MyBase.ResultadoValidacion = New System.Windows.Controls.ValidationResult(False, "la coleccion tiene un error, o es NULL, o esta vacia (Empty)")
            Me.AuxDispararErrorExecute()
        Else
            Me.BusquedaDeColisionesDeNombres()
        End If
    End Sub

    ''' <summary>
    ''' Writes the message to the application log, shows it in Notepad, then throws
    ''' ArgumentException with the same text. It relies on ResultadoValidacion having been set just
    ''' before the call.
    ''' </summary>
    Private Sub AuxDispararErrorExecute()
        Dim textoError As String = (MyBase.ResultadoValidacion.ErrorContent).ToString
        Using log1 As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            log1.WriteEntryError(textoError)
        End Using
        Dll_Infraestructura2024.Util.Lanzar.WpfLanzarNotepad.MostarTextoToNotePad(textoError)
        Throw New ArgumentException(textoError)
    End Sub

#End Region

#Region "Implementacion de Disposable"
    Private campoDisposedValue As Boolean

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property
    ''' <summary>
    ''' Only the first call with True does any work. Calls with False do nothing and do not set the
    ''' disposed flag.
    ''' </summary>
    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)

        If Me.campoDisposedValue = False Then
            If paramQuienMeLLama = True Then
                ' The flag is set before the cleanup runs, so a repeated Dispose call skips the
                ' cleanup.
                Me.campoDisposedValue = True
                If Me.ValorEntradaColeccionParaRenombrar IsNot Nothing Then
                    Me.ValorEntradaColeccionParaRenombrar.Clear()
                    Me.ValorEntradaColeccionParaRenombrar = Nothing
                End If

                MyBase.Dispose()

            End If
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Ponga el código de limpieza en el método "Dispose(paramQuienMeLLama As Boolean)".
        Dispose(paramQuienMeLLama:=True)
        ' Suppresses finalization because Dispose has already released everything, including the
        ' base class's resources through MyBase.Dispose.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
