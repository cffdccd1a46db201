' Renames the files of one folder through a search and replace pattern. It loads the folder's
' files, finds the names that match the search text, checks the new names for collisions, can copy
' the folder to a new backup directory, and then renames. Private Boolean flags chain the steps
' through the command CanExecute handlers: the collision check opens only after a search that
' found matches, and renaming opens only after a clean collision check. Each step creates a
' data-layer worker, gives it its inputs, the shared progress reporter and the current
' cancellation token, and runs it. The step then reads the worker's ResultadoValidacion and
' TaskStatus and writes the outcome to the report control. Both list views are bound to one
' candidate collection, and their scroll positions and selections are mirrored.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports H_FotosComprobarEstandarNombres2024.LayerAccesoDatos
Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos
Imports Wpf_Dll_Libreria_2024

Partial Public Class Uc_BuscarReemplazarNombresFicheros

#Region "Dll_Infraestructura proyecto"

    ''' <summary>
    ''' Registers three bubbling routed events owned by this control type, so a hosting window can
    ''' listen for the accept, cancel and close actions anywhere up the element tree without holding
    ''' a reference to the control. Registration happens once per type in the shared initializer,
    ''' and WPF rejects a second registration of the same name for the same owner, so these names
    ''' must stay unique within the class.
    ''' </summary>
    Private Shared ReadOnly ZBotonAceptarPulsadoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZBotonAceptarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(Uc_BuscarReemplazarNombresFicheros))
    Private Shared ReadOnly ZBotonCancelarPulsadoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZBotonCancelarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(Uc_BuscarReemplazarNombresFicheros))
    Private Shared ReadOnly ZBotonClosePulsadoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZBotonClosePulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(Uc_BuscarReemplazarNombresFicheros))

    ''' <summary>
    ''' Subscriptions are stored in the element's routed-handler table under
    ''' ZBotonAceptarPulsadoEvent rather than in a delegate field, which is what lets XAML attach
    ''' handlers by name. The RaiseEvent block has no body, so raising is done through
    ''' ZOnBotonAceptarPulsado, which builds the RoutedEventArgs.
    ''' </summary>
    Public Custom Event ZBotonAceptarPulsado As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            MyBase.AddHandler(ZBotonAceptarPulsadoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            MyBase.RemoveHandler(ZBotonAceptarPulsadoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Creates new RoutedEventArgs that carry only the event identity. RaiseEvent fills in this
    ''' control as the source, and the event bubbles until some handler sets Handled.
    ''' </summary>
    Protected Sub ZOnBotonAceptarPulsado()
        MyBase.RaiseEvent(New RoutedEventArgs(ZBotonAceptarPulsadoEvent))
    End Sub

    ''' <summary>
    ''' Same handler-table wrapper as the accept event, here for the cancel event that
    ''' BotonCancelarCmd_Executed raises.
    ''' </summary>
    Public Custom Event ZBotonCancelarPulsado As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            MyBase.AddHandler(ZBotonCancelarPulsadoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            MyBase.RemoveHandler(ZBotonCancelarPulsadoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' The cancel command calls this only after AccionBotonCancelar has run. By the time the host
    ''' sees the event, the cancellation source has already been signalled and the inputs have been
    ''' restored.
    ''' </summary>
    Protected Sub ZOnBotonCancelarPulsado()
        MyBase.RaiseEvent(New RoutedEventArgs(ZBotonCancelarPulsadoEvent))
    End Sub

    ''' <summary>
    ''' Same wrapper for the close event; this control only forwards the close request to the host
    ''' through it.
    ''' </summary>
    Public Custom Event ZBotonClosePulsado As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            MyBase.AddHandler(ZBotonClosePulsadoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            MyBase.RemoveHandler(ZBotonClosePulsadoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Raised by the close command, which is available only while valorCanExecuteBotonTerminar is
    ''' True.
    ''' </summary>
    Protected Sub ZOnBotonClosePulsado()
        MyBase.RaiseEvent(New RoutedEventArgs(ZBotonClosePulsadoEvent))
    End Sub

#End Region

#Region "ciclo vida proceso"

    ''' <summary>
    ''' Gate for the duplicate-name check. It becomes True only when the match search ends with at
    ''' least one candidate. It returns to False at the start of each search, on a non-empty text
    ''' edit, on ZClear and when renaming starts.
    ''' </summary>
    Private semaforoBuscarCoincidencias As Boolean = False
    ''' <summary>
    ''' The only condition of the accept (rename) command's CanExecute. It is raised only inside the
    ''' polling task of AccionBuscarNombresRepetidos, when the collision worker reports valid names,
    ''' so renaming cannot be enabled without a clean collision check.
    ''' </summary>
    Private semaforoResultadoBotonBuscarNombresRepetidos As Boolean = False
    ''' <summary>
    ''' Lowered together with the other flags whenever the inputs change, a search finds nothing,
    ''' the form is cleared or a run starts.
    ''' </summary>
    Private semaforoPuedoEjecutarReemplazar As Boolean = False
    ''' <summary>
    ''' Returned as it is by the cancel command's CanExecute. AccionBotonEjecutar raises it for the
    ''' copy and rename, and it is lowered again at the end of that run, by the cancel command, by
    ''' AccionBotonCancelar and by ZClear.
    ''' </summary>
    Private valorCanExecuteBotonCancelar As Boolean = False
    ''' <summary>
    ''' Returned as it is by the close command's CanExecute. It starts True, is lowered while
    ''' AccionBotonEjecutar runs and is restored by ZClear, which that method calls at its end.
    ''' </summary>
    Private valorCanExecuteBotonTerminar As Boolean = True

#End Region

#Region "Fichero entrada y Salida Log"

    ''' <summary>
    ''' Copied into SeEscribeElLog of every worker this control creates: the loader, the match
    ''' search, the collision check, the copier and the renamer. A change takes effect only for
    ''' steps started afterwards.
    ''' </summary>
    Public Property SeEscribenFicherosLog As Boolean = False

#End Region

#Region "Encapsula logica negocio"

    ''' <summary>
    ''' Snapshot of the folder's files from the last successful load; it does not follow later
    ''' changes on disk. The validator requires it to be non-Nothing and non-empty, and the match
    ''' search reads it as its input.
    ''' </summary>
    Public Property ColeccionFicherosOriginales As ColeccionFicherosOriginalesCO
    ''' <summary>
    ''' Working list shown in both list views. It is rebuilt from the originals on text edits and
    ''' reloads, and replaced by the match search output. The Remove context menu prunes it. The
    ''' collision check then tests it, and it is finally handed to the renamer.
    ''' </summary>
    Public Property ColeccionFicherosParaReemplazarNombre As ColeccionFicherosParaReemplazarNombreCO

#End Region

#Region "Commands"
    ''' <summary>
    ''' Runs the full reload synchronously on the UI thread. The ValidationResult it returns is not
    ''' used here, because AccionCargaFicheros already writes its outcome to the report control.
    ''' </summary>
    Private Sub BotonRecargarFicherosOriginalesCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)

        AccionCargaFicheros()

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Named elements can still be Nothing while the XAML is loading and WPF already queries
    ''' commands. Returning early leaves CanExecute at its default of False.
    ''' </summary>
    Private Sub BotonRecargarFicherosOriginalesCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)

        If ControlOpenFolder Is Nothing Then Exit Sub

        ' Only a non-empty folder path is required here. Whether the folder exists is checked by
        ' the validator and the loader, which report the problem.
        If Me.ControlOpenFolder.ZText.Length > 0 Then
            e.CanExecute = True
        Else
            e.CanExecute = False
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' The search runs to completion before this handler returns, so the window does not respond
    ''' until the worker finishes.
    ''' </summary>
    Private Sub BotonBuscarCoincidenciasCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)

        AccionBuscarCoincidencias()

        e.Handled = True
    End Sub
    ''' <summary>
    ''' WPF re-queries CanExecute often, and every query runs the whole validator, which reads the
    ''' disk. A change outside the program, such as the backup folder being created, therefore
    ''' disables the search at the next requery.
    ''' </summary>
    Private Sub BotonBuscarCoincidenciasCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)

        If ControlTextBoxInformesDelProceso Is Nothing Then Exit Sub

        Dim CheckFuncionValidadoraDatosControl As ValidationResult
        CheckFuncionValidadoraDatosControl = AccionFuncionValidadoraDatosControl()
        ' The validator always builds a result, so this branch is only a guard; it leaves
        ' CanExecute at False.
        If CheckFuncionValidadoraDatosControl Is Nothing Then
            ' ok
        Else
            If CheckFuncionValidadoraDatosControl.IsValid Then
                ' ok
                e.CanExecute = True
            Else
                ' An invalid result carries the multi-line problem report in ErrorContent. It is
                ' pushed to the report control so the user sees why the search button is disabled.
                If CheckFuncionValidadoraDatosControl.ErrorContent Is Nothing Then
                    ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
                Else
                    If String.IsNullOrWhiteSpace(CheckFuncionValidadoraDatosControl.ErrorContent.ToString) Then
                        ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
                    Else
                        ControlTextBoxInformesDelProceso.ZText = CheckFuncionValidadoraDatosControl.ErrorContent.ToString
                    End If
                End If
                e.CanExecute = False
            End If
        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Returns once the collision worker has finished. The report and the rename flag are filled in
    ''' afterwards by the polling task that the method starts.
    ''' </summary>
    Private Sub BotonRCBotonBuscarNombresRepetidosCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)

        AccionBuscarNombresRepetidos()

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Enabled only when candidates exist and the last search succeeded. Example: right after a
    ''' load, the candidate list is filled but semaforoBuscarCoincidencias is False, so the button
    ''' stays disabled. A search that finds 2 matches leaves 2 candidates, sets the flag and enables
    ''' it.
    ''' </summary>
    Private Sub BotonRCBotonBuscarNombresRepetidosCmdCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        If ColeccionFicherosParaReemplazarNombre Is Nothing Then
            e.CanExecute = False
        Else
            If ColeccionFicherosParaReemplazarNombre.Count > 0 Then
                If Me.semaforoBuscarCoincidencias Then
                    e.CanExecute = True
                Else
                    e.CanExecute = False
                End If
            Else
                e.CanExecute = False
            End If
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' AccionBotonEjecutar is Async and is not awaited here. The handler returns at its first
    ''' Await, and the remaining steps resume on the UI thread as the copy and rename tasks
    ''' complete.
    ''' </summary>
    Private Sub BotonAceptarCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)

        AccionBotonEjecutar()

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Follows only the collision flag, so a successful search alone does not enable renaming.
    ''' </summary>
    Private Sub BotonAceptarCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        If semaforoResultadoBotonBuscarNombresRepetidos Then
            e.CanExecute = True
        Else
            e.CanExecute = False
        End If
    End Sub


    ''' <summary>
    ''' The order matters. AccionBotonCancelar signals the token and resets the form before the host
    ''' is notified, and the flag is lowered last so that the next requery disables cancel.
    ''' </summary>
    Private Sub BotonCancelarCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        AccionBotonCancelar()
        ZOnBotonCancelarPulsado()
        valorCanExecuteBotonCancelar = False
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Cancel is available only from the start of AccionBotonEjecutar until the run ends or is
    ''' cancelled.
    ''' </summary>
    Private Sub BotonCancelarCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = valorCanExecuteBotonCancelar
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only notifies the host; this control closes nothing itself.
    ''' </summary>
    Private Sub BotonCloseCmd_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        ZOnBotonClosePulsado()
    End Sub

    ''' <summary>
    ''' Close stays blocked while a copy or rename is running.
    ''' </summary>
    Private Sub BotonCloseCmd_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        e.CanExecute = valorCanExecuteBotonTerminar
    End Sub


#Region "rule eventos"
    ''' <summary>
    ''' Checked can be raised while the XAML is still loading, before the later named text boxes
    ''' exist, hence the Nothing checks. Manual mode empties both boxes so the user types their own
    ''' patterns.
    ''' </summary>
    Private Sub RadioButtonManual_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonManual.Checked
        If TextBoxTextoBuscar Is Nothing Then Exit Sub
        If TextBoxReemplazarPor Is Nothing Then Exit Sub

        Me.TextBoxTextoBuscar.ZText = String.Empty
        Me.TextBoxReemplazarPor.ZText = String.Empty
    End Sub

    ''' <summary>
    ''' Fills both boxes with a preset search and replace pair from GlobalCodigosRegEx, overwriting
    ''' whatever the user had typed.
    ''' </summary>
    Private Sub RadioButtonFechas_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonFechas.Checked
        If TextBoxTextoBuscar Is Nothing Then Exit Sub
        If TextBoxReemplazarPor Is Nothing Then Exit Sub

        TextBoxTextoBuscar.ZText = GlobalCodigosRegEx.PatronRegExBuscarNomficMasNumeroGuiones
        TextBoxReemplazarPor.ZText = GlobalCodigosRegEx.PatronRegExReemplazarPorNomficMasNumero
    End Sub
    ''' <summary>
    ''' Uses exactly the same pair of patterns as the dates option, so choosing either one produces
    ''' identical search and replace text.
    ''' </summary>
    Private Sub RadioButtonFechasMasIndice_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonFechasMasIndice.Checked
        If TextBoxTextoBuscar Is Nothing Then Exit Sub
        If TextBoxReemplazarPor Is Nothing Then Exit Sub

        TextBoxTextoBuscar.ZText = GlobalCodigosRegEx.PatronRegExBuscarNomficMasNumeroGuiones
        TextBoxReemplazarPor.ZText = GlobalCodigosRegEx.PatronRegExReemplazarPorNomficMasNumero
    End Sub

    ''' <summary>
    ''' The index-only option writes a different preset pair from GlobalCodigosRegEx into both
    ''' boxes.
    ''' </summary>
    Private Sub RadioButtonIndice_Checked(sender As Object, e As RoutedEventArgs) Handles RadioButtonIndice.Checked
        If TextBoxTextoBuscar Is Nothing Then Exit Sub
        If TextBoxReemplazarPor Is Nothing Then Exit Sub

        TextBoxTextoBuscar.ZText = GlobalCodigosRegEx.PatronRegExBuscarNomficSoloNumero
        TextBoxReemplazarPor.ZText = GlobalCodigosRegEx.PatronRegExReemplazarPorNomficSoloNumero
    End Sub

#End Region


    ''' <summary>
    ''' Rebuilds the candidate list from the originals through Create and binds it to the left view.
    ''' It empties the right view, which undoes any previous search result. The UI work is wrapped
    ''' in Dispatcher.Invoke so that the polling task of AccionBuscarNombresRepetidos can call this
    ''' from a pool thread.
    ''' </summary>
    Private Sub AccionMostrarFicherosOriginalesListView()
        ColeccionFicherosParaReemplazarNombre = ColeccionFicherosParaReemplazarNombreCO.Create(ColeccionFicherosOriginales)
        Dispatcher.Invoke(Sub()
                              ListViewListaFicherosOriginales.ItemsSource = ColeccionFicherosParaReemplazarNombre

                              TituloColumnaIzquierdo.Header = "Lista de ficheros del directorio"
                              ListViewListaFicherosConNombreConvertido.ItemsSource = Nothing
                          End Sub)

    End Sub

    ''' <summary>
    ''' Binds the same collection to both views. This keeps the rows aligned, which the scroll and
    ''' selection mirroring relies on. Dispatcher.Invoke lets pool-thread callers such as the
    ''' collision polling task use this method.
    ''' </summary>
    Private Sub AccionMostrarFicherosSeleccionadosToListView(paramColeccionFicherosParaReemplazarNombre As ColeccionFicherosParaReemplazarNombreCO)

        If ColeccionFicherosParaReemplazarNombre Is Nothing Then Exit Sub

        ' actualizamos la parte del listview original
        Dispatcher.Invoke(Sub()
                              ListViewListaFicherosOriginales.ItemsSource = paramColeccionFicherosParaReemplazarNombre
                              ListViewListaFicherosConNombreConvertido.ItemsSource = paramColeccionFicherosParaReemplazarNombre
                          End Sub)

    End Sub

    ''' <summary>
    ''' Returns the control to its initial state. It clears the folder, backup and text inputs, the
    ''' list views and the report, and resets the progress values and every flag. Callers that must
    ''' keep the inputs, AccionBotonEjecutar and AccionBotonCancelar, save them before the call and
    ''' write them back afterwards.
    ''' </summary>
    Public Sub ZClear()

        ControlOpenFolder.ZClear()
        ControlCopiaSeguridad.ZClear()

        ' Checking manual runs RadioButtonManual_Checked, which empties both boxes. If manual was
        ' already checked, no Checked event fires, so the explicit ZClear calls below still clear
        ' them.
        RadioButtonManual.IsChecked = True
        TextBoxTextoBuscar.ZClear()
        TextBoxReemplazarPor.ZClear()

        Me.ListViewListaFicherosOriginales.ItemsSource = Nothing
        Me.ListViewListaFicherosConNombreConvertido.ItemsSource = Nothing

        ControlTextBoxInformesDelProceso.ZClear()

        ' Progress restarts at 0 out of 100 with no text, and a new ProcentajeEvent is built from
        ' those values.
        Me.campoPorcentajeValor100x100Trabajo = 100
        Me.campoPorcentajeTareaRealizada = 0
        Me.campoPorcentajeTextoInformacion = String.Empty
        ProcentajeEvent = New Dll_Infraestructura2024.Util.Numeros.PorcentajeRealizadoEventArgs(Me.campoPorcentajeTareaRealizada, Me.campoPorcentajeValor100x100Trabajo, Me.campoPorcentajeTextoInformacion)


        'semaforoBuscarCoincidencias
        Me.semaforoBuscarCoincidencias = False
        'semaforoResultadoBotonBuscarNombresRepetidos
        Me.semaforoResultadoBotonBuscarNombresRepetidos = False
        'semaforoPuedoEjecutarReemplazar
        Me.semaforoPuedoEjecutarReemplazar = False
        'valorCanExecuteBotonCancelar
        Me.valorCanExecuteBotonCancelar = False
        'valorCanExecuteBotonTerminar
        Me.valorCanExecuteBotonTerminar = True


    End Sub

#End Region

#Region "cuando cambia/n el/los controles de datos modifica el estado del resto de controles"

    ''' <summary>
    ''' Any non-empty edit of the search text invalidates earlier results. The validator report is
    ''' shown, every step flag is lowered and the candidate list is rebuilt from the originals, so
    ''' the user must search and check collisions again. Emptying the box returns before any of this
    ''' and leaves the flags as they were.
    ''' </summary>
    Private Sub TextBoxTextoBuscar_ZValueChanged(sender As Object, e As RoutedEventArgs) Handles TextBoxTextoBuscar.ZValueChanged

        If ControlTextBoxInformesDelProceso Is Nothing Then Exit Sub
        If TextBoxTextoBuscar Is Nothing Then Exit Sub
        If TextBoxTextoBuscar.ZText Is Nothing Then Exit Sub
        If TextBoxTextoBuscar.ZText.Length = 0 Then Exit Sub

        Dim CheckFuncionValidadoraDatosControl As ValidationResult
        CheckFuncionValidadoraDatosControl = AccionFuncionValidadoraDatosControl()

        ' ErrorContent holds the validator's report in both outcomes. A valid form therefore shows
        ' the summary that begins with Validacion Ok, and an invalid one shows the list of
        ' problems.
        If CheckFuncionValidadoraDatosControl.ErrorContent Is Nothing Then
            ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
        Else
            If String.IsNullOrWhiteSpace(CheckFuncionValidadoraDatosControl.ErrorContent.ToString) Then
                ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
            Else
                ControlTextBoxInformesDelProceso.ZTextoInformes = CheckFuncionValidadoraDatosControl.ErrorContent.ToString
            End If
        End If


        ' Lowering these flags disables the collision check and rename commands at the next
        ' requery. Cancel is disabled and close is enabled.
        Me.semaforoBuscarCoincidencias = False
        Me.semaforoResultadoBotonBuscarNombresRepetidos = False
        Me.semaforoPuedoEjecutarReemplazar = False
        Me.valorCanExecuteBotonCancelar = False
        Me.valorCanExecuteBotonTerminar = True


        ' Replaces any search result with candidates rebuilt from the originals, and clears the
        ' right view.
        AccionMostrarFicherosOriginalesListView()


    End Sub

    ''' <summary>
    ''' Mirrors the search-box handler for the replace text, with the same early exits on empty
    ''' text, the same report, the same flag reset and the same candidate rebuild.
    ''' </summary>
    Private Sub TextBoxReemplazarPor_ZValueChanged(sender As Object, e As RoutedEventArgs) Handles TextBoxReemplazarPor.ZValueChanged

        If ControlTextBoxInformesDelProceso Is Nothing Then Exit Sub
        If TextBoxReemplazarPor Is Nothing Then Exit Sub
        If TextBoxReemplazarPor.ZText Is Nothing Then Exit Sub
        If TextBoxReemplazarPor.ZText.Length = 0 Then Exit Sub

        Dim CheckFuncionValidadoraDatosControl As ValidationResult
        CheckFuncionValidadoraDatosControl = AccionFuncionValidadoraDatosControl()

        If CheckFuncionValidadoraDatosControl.ErrorContent Is Nothing Then
            ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
        Else
            If String.IsNullOrWhiteSpace(CheckFuncionValidadoraDatosControl.ErrorContent.ToString) Then
                ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
            Else
                ControlTextBoxInformesDelProceso.ZTextoInformes = CheckFuncionValidadoraDatosControl.ErrorContent.ToString
            End If
        End If


        Me.semaforoBuscarCoincidencias = False
        Me.semaforoResultadoBotonBuscarNombresRepetidos = False
        Me.semaforoPuedoEjecutarReemplazar = False
        Me.valorCanExecuteBotonCancelar = False
        Me.valorCanExecuteBotonTerminar = True


        AccionMostrarFicherosOriginalesListView()

    End Sub

#End Region

#Region "Cunciones que se usan en las acciones"

#Region "Rule funcion validadora control"
    ''' <summary>
    ''' Returns a ValidationResult whose ErrorContent is always a text report, also on success. A
    ''' missing control or an unloaded file list returns at once with a one-line message. Every
    ''' other rule is collected into listaProblemas, so the user sees all problems in one report.
    ''' The checks read the disk, so two calls can give different results.
    ''' </summary>
    Private Function AccionFuncionValidadoraDatosControl() As ValidationResult

        ' Starting value; every path below replaces it before returning.
        Dim resultado As New ValidationResult(False, "Proceso [Validación datos del control] no realizado")

        ' valida que el control es instanciable
        If Me.ControlOpenFolder Is Nothing Then
            resultado = New ValidationResult(False, "Proceso [Validación datos del control] Control [OpenFolder] con valor Null")
            Return resultado
        End If

        If Me.ControlCopiaSeguridad Is Nothing Then
            resultado = New ValidationResult(False, "Proceso [Validación datos del control] Control [ControlCopiaSeguridad] con valor Null")
            Return resultado
        End If

        If ColeccionFicherosOriginales Is Nothing Then
            resultado = New ValidationResult(False, "Proceso [Validación datos del control] Control [ColeccionFicherosOriginales] con valor Null")
            Return resultado
        End If

        If TextBoxTextoBuscar Is Nothing Then
            resultado = New ValidationResult(False, "Proceso [Validación datos del control] Control [TextBoxTextoBuscar] con valor Null")
            Return resultado
        End If

        If TextBoxReemplazarPor Is Nothing Then
            resultado = New ValidationResult(False, "Proceso [Validación datos del control] Control [TextBoxReemplazarPor] con valor Null")
            Return resultado
        End If


        ' comprueba que el control trae datos coherentes
        Dim listaProblemas As New List(Of String)

        '  comprueba que el directorio inicial de búsqueda trae un valor coherente.
        Dim InicialDI As System.IO.DirectoryInfo = Nothing
        ' The folder rules are tested in sequence: empty path, then existence, then at least one
        ' file. Only the first failing rule is reported, because the later ones need an existing
        ' DirectoryInfo.
        If Me.ControlOpenFolder.ZText.Length = 0 Then
            listaProblemas.Add("ERROR - Regla de negocio, el [Directorio inicial de búsqueda], No puede estar vacía [Empty]")
        Else
            InicialDI = New System.IO.DirectoryInfo(Me.ControlOpenFolder.ZText)
            If Not InicialDI.Exists Then
                listaProblemas.Add("ERROR - Regla de negocio, el [Directorio inicial de búsqueda], SI, Si Tiene que existrir en el disco")
            Else
                ' miramos si hay ficheros en el directorio
                Dim LoteFicherosOriginalesFI() As System.IO.FileInfo = InicialDI.GetFiles
                ' GetFiles without arguments lists only the folder's own files, not files in
                ' subfolders. A folder that holds only subfolders therefore fails this rule.
                If LoteFicherosOriginalesFI.Length = 0 Then
                    listaProblemas.Add("ERROR - Regla de negocio, el [Directorio inicial de búsqueda], No puede estar vacio (sin ficheros)")
                End If
            End If
        End If


        ' comprueba que el directorio destino de copia existe
        Dim DestinoDI As System.IO.DirectoryInfo = Nothing
        ' The backup path must be set and must not exist yet. A folder already present at that
        ' path is reported as a problem, so each run needs a new backup path.
        If String.IsNullOrWhiteSpace(Me.ControlCopiaSeguridad.ZDirectorioDondeSeHaceLaCopia) Then
            listaProblemas.Add("ERROR - Regla de negocio, El [Directorio Copia] no puede ser NULL, Empty o WhiteSpace")
        Else
            ' comprobamos que existe
            DestinoDI = New System.IO.DirectoryInfo(Me.ControlCopiaSeguridad.ZDirectorioDondeSeHaceLaCopia)
            If DestinoDI.Exists Then
                ' no debe existir
                listaProblemas.Add("ERROR - Regla de negocio, el  [Directorio Copia], NO, no Tiene que existrir en el disco")
            End If
        End If


        ' comprueba que los directorios no son iguales
        If Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.Equals(InicialDI, DestinoDI) Then
            ' Compares the source and backup folders as DirectoryInfo objects. Either one can
            ' still be Nothing here when an earlier rule failed.
            listaProblemas.Add("ERROR - Regla de negocio, Los directorios [Inicial de búsqueda] y [Copia de seguridad] deben ser DIFERENTES")
        End If

        ' comprueba que hay ficheros en el directorio original
        If ColeccionFicherosOriginales.Count = 0 Then
            ' Uses the count from the last load, not the disk. A folder emptied after loading
            ' passes this rule but fails the GetFiles rule above.
            listaProblemas.Add("ERROR - Regla de negocio, Colección Observable Ficheros ORIGINALES Del Directorio No puede estar vacía [Empty]")
        End If

        ' Comprobar si tiene valor el texto buscado
        If String.IsNullOrWhiteSpace(TextBoxTextoBuscar.ZText) Then
            ' Whitespace-only text counts as missing, so a pattern made only of spaces is
            ' rejected.
            listaProblemas.Add("ERROR - Regla de negocio, El texto a [Buscar] No puede tener un valor NULL, Empty o WhiteSpace")
        End If

        ' comprobar si tiene valor el texto reemplazado
        If String.IsNullOrWhiteSpace(TextBoxReemplazarPor.ZText) Then
            listaProblemas.Add("ERROR - Regla de negocio, El texto a [Reemplazar Por] No puede tener un valor NULL, Empty o WhiteSpace")
        End If

        ' comprobar si no hay problemas
        If listaProblemas.Count = 0 Then
            ' los compara los dos text
            If String.Equals(TextBoxTextoBuscar.ZText, TextBoxReemplazarPor.ZText, StringComparison.InvariantCultureIgnoreCase) Then
                ' Compared only when every other rule passed, ignoring case under the invariant
                ' culture. IMG and img count as equal, so that pair is rejected.
                listaProblemas.Add("ERROR - Regla de negocio, Los Textos  [Buscar] y [Reemplazar Por] deben ser DIFERENTES")
            End If
        End If


        ' Success report. The {0,-36} format item left-aligns each label in a 36-character column,
        ' followed by the value in brackets. The writer uses the current culture, so the file
        ' count is formatted for the local culture.
        If listaProblemas.Count = 0 Then
            ' todo correcto
            Using SwPresentacion As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                SwPresentacion.WriteLine("----")
                SwPresentacion.WriteLine("Funcion Validadora de datos del Form.")
                SwPresentacion.WriteLine("Validacion Ok.")
                If Me.ControlOpenFolder IsNot Nothing Then
                    SwPresentacion.WriteLine("{0,-36} [{1}]", "Nombre Directorio original", Me.ControlOpenFolder.ZText)
                End If
                If Me.ColeccionFicherosOriginales IsNot Nothing Then
                    SwPresentacion.WriteLine("{0,-36} [{1}]", "Número de ficheros del directorio", Me.ColeccionFicherosOriginales.Count)
                End If
                SwPresentacion.WriteLine("{0,-36} [{1}]", "Nombre Directorio Copia seguridad", Me.ControlCopiaSeguridad.ZDirectorioDondeSeHaceLaCopia)
                SwPresentacion.WriteLine("{0,-36} [{1}]", "Texto Buscar", Me.TextBoxTextoBuscar.ZText)
                SwPresentacion.WriteLine("{0,-36} [{1}]", "Texto Reemplazar por", Me.TextBoxReemplazarPor.ZText)
                SwPresentacion.WriteLine("/Eof")
                SwPresentacion.Flush()
                Dim InformeFinal As String
                InformeFinal = SwPresentacion.ToString()
                resultado = New ValidationResult(True, InformeFinal)
            End Using
        End If

        ' Failure report, with one line per problem followed by the count. Example: empty search
        ' and replace boxes on an otherwise valid form give two problem lines and Encontrados 2.
        ' The case-insensitive comparison is skipped because problems already exist.
        If listaProblemas.Count > 0 Then
            Using SwPresentacion As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                SwPresentacion.WriteLine("----")
                SwPresentacion.WriteLine("Funcion Validadora de datos del Form.")
                SwPresentacion.WriteLine("PROBLEMAS - PROBLEMAS - En la Validacion")
                For Each item In listaProblemas
                    SwPresentacion.WriteLine(item)
                Next
                SwPresentacion.WriteLine("Encontrados  {0}", listaProblemas.Count)
                SwPresentacion.WriteLine("/Eof")
                SwPresentacion.Flush()
                Dim InformeFinal As String
                InformeFinal = SwPresentacion.ToString
                resultado = New ValidationResult(False, InformeFinal)
            End Using
        End If

        Return resultado
    End Function
#End Region

#Region "Accion Generar Nombre Directorio Para Copias Seguridad"

    ''' <summary>
    ''' Proposes a backup folder for the chosen source folder. It clears the backup control and asks
    ''' UtilDirectorios.GeneraRutaNuevaParaCopiarElDirectorio for a path. On success it writes that
    ''' path into the control and ticks the backup checkbox. On failure it clears the backup
    ''' control, shows the message and empties both list views. AccionCargaFicheros calls this
    ''' before loading, so a failure here also stops the load.
    ''' </summary>
    Public Function AccionGenerarNombreDirectorioParaCopiasSeguridad() As ValidationResult

        ' Reference value that EsValidoGenerar is compared with below; it stays True.
        Dim EsValido As Boolean = True
        Dim resultado As New ValidationResult(False, "Proceso no ejecutado")

        If Me.ControlTextBoxInformesDelProceso Is Nothing Then
            Return New ValidationResult(False, "problema  hay controles que AUN no estan definidos")
        End If

        If Me.ControlOpenFolder Is Nothing Then
            Return New ValidationResult(False, "problema  hay controles que AUN no estan definidos")
        End If

        ' obtenemos el directorio inicial
        Dim Inicial As String = Me.ControlOpenFolder.ZText

        ' borramos el control para generar un valor por defecto
        Me.ControlCopiaSeguridad.ZClear()

        ' Tracks success across the two steps. It becomes False on an empty source path or an
        ' invalid result from the generator.
        Dim EsValidoGenerar As Boolean = True

        If String.IsNullOrWhiteSpace(Inicial) Then
            Me.ControlCopiaSeguridad.ZClear()

            resultado = New ValidationResult(False, "problema  No hay un directorio inicial")
            Me.ControlTextBoxInformesDelProceso.ZText = "problema  No hay un directorio inicial"

            EsValidoGenerar = False
        End If

        If EsValidoGenerar Then
            ' si hay un directorio inicial ejecutamos la function que genera un directorio de copia.
            resultado = Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.GeneraRutaNuevaParaCopiarElDirectorio(Inicial)
            EsValidoGenerar = resultado.IsValid
        End If


        ' Equivalent to testing EsValidoGenerar for True. On success, the generator's ErrorContent
        ' holds the new path rather than an error message, and that path is copied into the backup
        ' control.
        If EsValidoGenerar = EsValido Then
            ' si todo esta ok, entra en el bloque
            ' sino esta ok, se sale y resetea los controles que han podido ser modificados.
            ' punto de salida ok.
            ' modificamos los controles
            Me.ControlCopiaSeguridad.ZDirectorioDondeSeHaceLaCopia = resultado.ErrorContent.ToString

            Me.ControlCopiaSeguridad.ZCheckBoxHacerCopiasDeSeguridad = True

        Else
            ' punto de salida NO ok
            ' algo ha salido mal.
            ' devolvemos todos los controles a su estado de limpieza

            Me.ControlCopiaSeguridad.ZClear()

            ' The failure text comes either from the generator or from the empty-path branch
            ' above.
            Me.ControlTextBoxInformesDelProceso.ZText = resultado.ErrorContent.ToString

            Me.ListViewListaFicherosOriginales.ItemsSource = Nothing

            Me.TituloColumnaIzquierdo.Header = ""

            Me.ListViewListaFicherosConNombreConvertido.ItemsSource = Nothing

        End If

        Return resultado

    End Function

#End Region


#Region "Rules eventos"
    ''' <summary>
    ''' Clearing the folder resets the whole form, then leaves a note in the report explaining why
    ''' it is empty.
    ''' </summary>
    Private Sub ControlOpenFolder_ZBotonBorrarPulsado(sender As Object, e As RoutedEventArgs) Handles ControlOpenFolder.ZBotonBorrarPulsado
        Me.ZClear()
        ControlTextBoxInformesDelProceso.ZText = "[Directorio Inicial] - Borrado por el usuario"

    End Sub

    ''' <summary>
    ''' Any change of folder triggers a full reload, which also proposes a new backup path and
    ''' rebuilds the candidate list.
    ''' </summary>
    Private Sub ControlOpenFolder_ZValueChanged(sender As Object, e As RoutedEventArgs) Handles ControlOpenFolder.ZValueChanged
        ' cuando cambie el directorio hay que recargar todos los datos y borrar la parte de RENOMBRE
        AccionCargaFicheros()
    End Sub
#End Region

#Region "Token cancel"
    ''' <summary>
    ''' Shared cancellation source. AccionCargaFicheros and AccionBuscarCoincidencias replace it
    ''' with a new one, so a cancel only reaches the token handed out after the last replacement.
    ''' The collision check, copy and rename reuse whatever token is current, and
    ''' AccionBotonCancelar signals it.
    ''' </summary>
    Dim sourceCancellationToken As System.Threading.CancellationTokenSource = New System.Threading.CancellationTokenSource()
    ''' <summary>
    ''' Public copy of the current token. It is reassigned each time the source is replaced, so a
    ''' holder of an older token does not see later cancels.
    ''' </summary>
    Public Property TokenCancelacion As System.Threading.CancellationToken = sourceCancellationToken.Token
#End Region

    ''' <summary>
    ''' Reloads the folder. It renews the cancellation token, proposes a backup path and runs the
    ''' loader. On success it stores the files in ColeccionFicherosOriginales and shows them as
    ''' candidates. An empty folder path returns the initial invalid result without touching the UI,
    ''' and any failure clears both views and shows the message.
    ''' </summary>
    Private Function AccionCargaFicheros() As ValidationResult

        ' generar nuevo objeto para el token de cancelacion por defecto
        sourceCancellationToken = New System.Threading.CancellationTokenSource()
        TokenCancelacion = sourceCancellationToken.Token


        Dim resultado As New ValidationResult(False, "Proceso no ejecutado")

        If String.IsNullOrWhiteSpace(Me.ControlOpenFolder.ZText) Then
            Return resultado
        End If

        ' obtenemos el directorio destino por defecto
        resultado = AccionGenerarNombreDirectorioParaCopiasSeguridad()

        ' Loading is skipped when no backup path could be proposed; the generator's message then
        ' reaches the failure branch below.
        If resultado.IsValid Then
            ' The loader's ExecuteTrabajo is called directly rather than through a Task. Its
            ' output is wrapped through Create before the Using block disposes the loader.
            Using CargaFicheros As New CargaFicherosDelDirectorioCQSTask
                CargaFicheros.ValorEntradaDirectorioInicialDI = New System.IO.DirectoryInfo(Me.ControlOpenFolder.ZText)
                CargaFicheros.TokenCancelacion = Me.TokenCancelacion
                CargaFicheros.SeEscribeElLog = Me.SeEscribenFicherosLog
                CargaFicheros.ExecuteTrabajo()

                resultado = CargaFicheros.ResultadoValidacion
                If resultado.IsValid Then
                    Me.ColeccionFicherosOriginales = ColeccionFicherosOriginalesCO.Create(CargaFicheros.ValorSalidaColeccionObservableFicherosDelDirectorioFI)
                    ControlTextBoxInformesDelProceso.ZText = CargaFicheros.ResultadoValidacion.ErrorContent.ToString
                End If

            End Using
        End If


        ' Showing the originals also rebuilds the candidate list and empties the right view, so a
        ' previous search result disappears after every reload.
        If resultado.IsValid Then
            ' Activa salida de datos del original
            AccionMostrarFicherosOriginalesListView()
            ' Setea titulo del primer lisview
        End If

        ' After a failure no files are displayed. ColeccionFicherosOriginales keeps whatever value
        ' it had before.
        If resultado.IsValid = False Then
            ' si hay problemas y deja el listview original a nothing
            Me.ListViewListaFicherosOriginales.ItemsSource = Nothing
            Me.TituloColumnaIzquierdo.Header = ""
            Me.ListViewListaFicherosConNombreConvertido.ItemsSource = Nothing


            ControlTextBoxInformesDelProceso.ZText = resultado.ErrorContent.ToString
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Runs the match search with the original files, the search and replace patterns, the progress
    ''' reporter and a fresh token. The task is started and then waited on, so the UI thread blocks
    ''' until the search ends. Progress reports posted to the UI thread are processed only once it
    ''' is free again. The outcome decides whether semaforoBuscarCoincidencias is raised.
    ''' </summary>
    Private Function AccionBuscarCoincidencias() As ValidationResult

        ' Lowered first, so a failed or empty search always leaves the collision check disabled.
        semaforoBuscarCoincidencias = False

        Dim resultado As New ValidationResult(False, "Proceso [Buscar Coincidencias] no ejecutado")

        ' generar nuevo objeto para el token de cancelacion por defecto
        sourceCancellationToken = New System.Threading.CancellationTokenSource()
        TokenCancelacion = sourceCancellationToken.Token


        Dim objBuscar As BuscarCoincidenciasFicherosCqsTask
        objBuscar = BuscarCoincidenciasFicherosCqsTask.CreateNew
        objBuscar.ValorEntradaColeccionFicherosOriginales = Me.ColeccionFicherosOriginales
        objBuscar.ValorEntradaPatronRegExCadenaBuscada = Me.TextBoxTextoBuscar.ZText
        objBuscar.ValorEntradaPatronRegExReemplazarPor = Me.TextBoxReemplazarPor.ZText
        objBuscar.SeEscribeElLog = Me.SeEscribenFicherosLog
        objBuscar.Progress = progress
        objBuscar.TokenCancelacion = Me.TokenCancelacion

        Dim TaskBuscarCoincidencias As New Task(Of ValidationResult)(Function()
                                                                         objBuscar.ExecuteTrabajo()
                                                                         Return objBuscar.ResultadoValidacion
                                                                     End Function)
        TaskBuscarCoincidencias.Start()
        ' If ExecuteTrabajo throws, Wait raises an AggregateException and the method ends here.
        TaskBuscarCoincidencias.Wait()


        resultado = TaskBuscarCoincidencias.Result

        ' The previous candidate list is emptied before it is replaced or rebuilt below.
        Me.ColeccionFicherosParaReemplazarNombre.Clear()


        Dim finishTask As Boolean = False
        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [Buscar Coincidencias]  Esperando finalización"

        ' Reads the worker's own TaskStatus, not the Task's. The loop leaves only on
        ' RanToCompletion, Faulted or Canceled; any other status repeats the Select at once, with
        ' no delay.
        Do

            Select Case objBuscar.TaskStatus

                Case TaskStatus.RanToCompletion
                    finishTask = True
                    Dim InformeAeditar As String = String.Empty
                    ' No matches. The folder is reloaded, which renews the token and proposes a
                    ' new backup path, and the originals are shown again. The report lists the
                    ' file count and both patterns.
                    If objBuscar.ValorSalidaColeccionParaRenombrar.Count = 0 Then
                        ' No hay coincidencias
                        Me.semaforoPuedoEjecutarReemplazar = False
                        ' volvemos a dejar los datos como el primer directorio original
                        AccionCargaFicheros()
                        AccionMostrarFicherosOriginalesListView()
                        ' actualizar el encabezado cuando no hay ficheros
                        Me.TituloColumnaIzquierdo.Header = "Lista de ficheros [Buscar]"
                        ' como str
                        Using SW As New System.IO.StringWriter
                            SW.WriteLine("Hay [{0}] ficheros en el directorio", Me.ColeccionFicherosOriginales.Count)
                            SW.WriteLine("NINGUN fichero cumple la condion [Buscar]")
                            SW.WriteLine("Buscar........ [{0}]", Me.TextBoxTextoBuscar.ZText)
                            SW.WriteLine("Reemplazar por [{0}]", Me.TextBoxReemplazarPor.ZText)

                            If resultado.ErrorContent Is Nothing Then
                                Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
                            Else
                                If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                                    Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "No hay descripcion"
                                Else
                                    Me.ControlTextBoxInformesDelProceso.ZTextoInformes = resultado.ErrorContent.ToString
                                End If
                            End If

                            SW.Flush()
                            InformeAeditar = SW.ToString

                        End Using

                        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = InformeAeditar

                        ' Returned as invalid even though the search ran without error, because
                        ' there is nothing to rename; the collision check therefore stays
                        ' disabled.
                        resultado = New ValidationResult(False, InformeAeditar)

                    Else
                        ' Matches found. The worker's output becomes the candidate list, is bound
                        ' to both views, and enables the collision check. Example: 10 files with 3
                        ' matches produce Hay [10] and Se han encontrado [3] in the report,
                        ' followed by the worker's own message.
                        Me.semaforoBuscarCoincidencias = True
                        Me.ColeccionFicherosParaReemplazarNombre = objBuscar.ValorSalidaColeccionParaRenombrar
                        AccionMostrarFicherosSeleccionadosToListView(objBuscar.ValorSalidaColeccionParaRenombrar)
                        ' actualizar el encabezado
                        Me.TituloColumnaIzquierdo.Header = "Lista de ficheros [Buscar]"
                        ' como str
                        Using SW As New System.IO.StringWriter
                            SW.WriteLine("Hay [{0}] ficheros en el directorio", Me.ColeccionFicherosOriginales.Count)
                            SW.WriteLine("Se han encontrado [{0}] ficheros que cumplen la condicon [Buscar]", Me.ColeccionFicherosParaReemplazarNombre.Count)
                            SW.WriteLine("Buscar........ [{0}]", Me.TextBoxTextoBuscar.ZText)
                            SW.WriteLine("Reemplazar por [{0}]", Me.TextBoxReemplazarPor.ZText)

                            If resultado.ErrorContent Is Nothing Then
                                SW.WriteLine("No hay descripcion")
                            Else
                                If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                                    SW.WriteLine("No hay descripcion")
                                Else
                                    SW.WriteLine(resultado.ErrorContent.ToString)
                                End If
                            End If

                            SW.Flush()
                            InformeAeditar = SW.ToString
                        End Using


                        resultado = New ValidationResult(True, InformeAeditar)
                        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = InformeAeditar

                    End If

                ' Faulted or canceled. Only the worker's message is shown,
                ' semaforoBuscarCoincidencias stays False and the candidate list stays empty.
                Case TaskStatus.Faulted
                    finishTask = True
                    If resultado.ErrorContent Is Nothing Then
                        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Excepcion no controlada no esta descrita"
                    Else
                        If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                            Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Excepcion no controlada no esta descrita"
                        Else
                            Me.ControlTextBoxInformesDelProceso.ZTextoInformes = resultado.ErrorContent.ToString
                        End If
                    End If

                Case TaskStatus.Canceled
                    finishTask = True
                    If resultado.ErrorContent Is Nothing Then
                        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "El usuario ha cancelado la operacion y no descibe el motivo"
                    Else
                        If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                            Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "El usuario ha cancelado la operacion y no descibe el motivo"
                        Else
                            Me.ControlTextBoxInformesDelProceso.ZTextoInformes = resultado.ErrorContent.ToString
                        End If
                    End If


                Case Else
                    ' la tarea todavia no ha finalizado
                    ' no hay que hacer nada.
            End Select

        Loop While finishTask = False

        Return resultado

    End Function

    ''' <summary>
    ''' Checks the candidate names for collisions. The worker receives the current candidate list
    ''' and the existing token, which is not renewed here, and runs in a task that is waited on. The
    ''' report, the list views and semaforoResultadoBotonBuscarNombresRepetidos are then updated by
    ''' a polling task started with Task.Run. The method returns at once with the worker's own
    ''' result.
    ''' </summary>
    Private Function AccionBuscarNombresRepetidos() As ValidationResult

        ' Lowered first, so the rename command stays disabled unless this run finishes valid.
        Me.semaforoResultadoBotonBuscarNombresRepetidos = False

        Dim resultado As New ValidationResult(False, "Proceso [Buscar Repetidos] no ejecutado")

        ' set valores de entrada
        Dim objBuscarNombreRepetidos As BuscarColisionesDeNombresFicherosCqsTask
        objBuscarNombreRepetidos = BuscarColisionesDeNombresFicherosCqsTask.CreateNew
        objBuscarNombreRepetidos.ValorEntradaColeccionParaRenombrar = Me.ColeccionFicherosParaReemplazarNombre
        objBuscarNombreRepetidos.Progress = progress
        objBuscarNombreRepetidos.TokenCancelacion = Me.TokenCancelacion
        objBuscarNombreRepetidos.SeEscribeElLog = Me.SeEscribenFicherosLog

        ' Shared with the polling lambda by closure; the lambda sets it to end its loop.
        Dim finishTask As Boolean

        ' set task para ejecutar el trabajo,
        ' ejecutamos el trabajo
        Dim TaskBuscarNombresRepetidos As New Task(Of ValidationResult)(Function()
                                                                            objBuscarNombreRepetidos.ExecuteTrabajo()
                                                                            Return objBuscarNombreRepetidos.ResultadoValidacion
                                                                        End Function)
        TaskBuscarNombresRepetidos.Start()
        TaskBuscarNombresRepetidos.Wait()
        resultado = TaskBuscarNombresRepetidos.Result


        finishTask = False
        ' Placeholder shown until the polling task writes the final report.
        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [Buscar Repetidos]  Esperando finalización"
        ' mientras no Task run esta iniciado, hay que esperar.
        ' si hay una cancelacion hay que intentar salir.
        Dim SubTaskEstadoTaskBuscarNombresRepetidos = Task.Run(Sub()
                                                                   Do
                                                                       Select Case objBuscarNombreRepetidos.TaskStatus

                                                                           ' Completed. The views are refreshed and a report is
                                                                           ' built from the worker's IsValid. Only the valid
                                                                           ' branch raises
                                                                           ' semaforoResultadoBotonBuscarNombresRepetidos and
                                                                           ' enables the accept command. The invalid branch
                                                                           ' reports the name problems and leaves renaming
                                                                           ' disabled.
                                                                           Case TaskStatus.RanToCompletion

                                                                               finishTask = True

                                                                               ' actualiza el listview con los datos cargados.
                                                                               Me.AccionMostrarFicherosSeleccionadosToListView(objBuscarNombreRepetidos.ValorEntradaColeccionParaRenombrar)


                                                                               Dim Informe As String
                                                                               ' IsValid is read from the worker, not from
                                                                               ' resultado, while the report text still comes from
                                                                               ' resultado's ErrorContent.
                                                                               If objBuscarNombreRepetidos.IsValid Then
                                                                                   Using SW As New System.IO.StringWriter
                                                                                       SW.WriteLine("No hay problemas con los nombres ")
                                                                                       If resultado.ErrorContent Is Nothing Then
                                                                                           SW.WriteLine("No hay descripcion")
                                                                                       Else
                                                                                           If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                                                                                               SW.WriteLine("No hay descripcion")
                                                                                           Else
                                                                                               SW.WriteLine(resultado.ErrorContent.ToString)
                                                                                           End If
                                                                                       End If
                                                                                       SW.Flush()
                                                                                       Informe = SW.ToString
                                                                                   End Using
                                                                                   resultado = New ValidationResult(True, Informe)
                                                                                   Me.ControlTextBoxInformesDelProceso.ZText = Informe
                                                                                   Me.semaforoResultadoBotonBuscarNombresRepetidos = True
                                                                               End If

                                                                               If objBuscarNombreRepetidos.IsValid = False Then
                                                                                   Using SW As New System.IO.StringWriter
                                                                                       SW.WriteLine("PROBLEMA - hay problemas con los nombres ")
                                                                                       If resultado.ErrorContent Is Nothing Then
                                                                                           SW.WriteLine("No hay descripcion")
                                                                                       Else
                                                                                           If String.IsNullOrWhiteSpace(resultado.ErrorContent.ToString) Then
                                                                                               SW.WriteLine("No hay descripcion")
                                                                                           Else
                                                                                               SW.WriteLine(resultado.ErrorContent.ToString)
                                                                                           End If
                                                                                       End If
                                                                                       SW.Flush()
                                                                                       Informe = SW.ToString
                                                                                   End Using
                                                                                   resultado = New ValidationResult(False, Informe)
                                                                                   Me.ControlTextBoxInformesDelProceso.ZText = Informe
                                                                               End If


                                                                               ' actualiza el listview con los datos cargados.
                                                                               Me.AccionMostrarFicherosSeleccionadosToListView(objBuscarNombreRepetidos.ValorEntradaColeccionParaRenombrar)


                                                                           ' Faulted or canceled. The worker's message is shown
                                                                           ' and the candidate list is rebuilt from the
                                                                           ' originals, which discards the search result; the
                                                                           ' rename flag stays False.
                                                                           Case TaskStatus.Faulted
                                                                               finishTask = True
                                                                               If resultado.ErrorContent Is Nothing Then
                                                                                   Me.ControlTextBoxInformesDelProceso.ZText = "Excepcion no controlada no esta descrita"
                                                                               Else
                                                                                   If String.IsNullOrWhiteSpace(
                                                            resultado.ErrorContent.ToString) Then
                                                                                       Me.ControlTextBoxInformesDelProceso.ZText = "Excepcion no controlada no esta descrita"
                                                                                   Else
                                                                                       Me.ControlTextBoxInformesDelProceso.ZText = resultado.ErrorContent.ToString
                                                                                   End If
                                                                               End If
                                                                               ' actualiza el listview con los datos cargados.
                                                                               Me.AccionMostrarFicherosOriginalesListView()

                                                                           Case TaskStatus.Canceled
                                                                               finishTask = True
                                                                               If resultado.ErrorContent Is Nothing Then
                                                                                   Me.ControlTextBoxInformesDelProceso.ZText = "El usuario ha cancelado la operacion y no descibe el motivo"
                                                                               Else
                                                                                   If String.IsNullOrWhiteSpace(
                                                            resultado.ErrorContent.ToString) Then
                                                                                       Me.ControlTextBoxInformesDelProceso.ZText = "El usuario ha cancelado la operacion y no descibe el motivo"
                                                                                   Else
                                                                                       Me.ControlTextBoxInformesDelProceso.ZText = resultado.ErrorContent.ToString
                                                                                   End If
                                                                               End If
                                                                               AccionMostrarFicherosOriginalesListView()


                                                                           Case Else
                                                                               ' La tarea todavia no ha terminado de ejecuarse
                                                                               ' no hace falta hacer nada
                                                                       End Select

                                                                   Loop While Not finishTask
                                                               End Sub)

        ' Returns the value read from the worker task; the polling task can still be running at
        ' this point.
        Return resultado

    End Function

    ''' <summary>
    ''' Runs the rename. It revalidates the form, disables the step buttons and close, enables
    ''' cancel and lowers the step flags. It then copies the folder and renames the candidates.
    ''' Afterwards it saves the inputs, calls ZClear, restores the inputs and reloads. The reload
    ''' makes the views show the new names and proposes another backup path, since the one just used
    ''' now exists.
    ''' </summary>
    Private Async Function AccionBotonEjecutar() As Task(Of ValidationResult)

        Dim CheckFuncionValidadoraDatosControl As ValidationResult
        CheckFuncionValidadoraDatosControl = Me.AccionFuncionValidadoraDatosControl()

        ' The validator runs again because the disk may have changed since the search; in
        ' particular, the backup folder must still not exist.
        If CheckFuncionValidadoraDatosControl.IsValid Then

            Me.ButtonRecargarFicheros.IsEnabled = False
            Me.ButtonBuscarCoincidencias.IsEnabled = False
            Me.ButtonBuscarNombresRepetidos.IsEnabled = False
            Me.ButtonRename.IsEnabled = False

            ' The buttons are switched directly through IsEnabled, in addition to the CanExecute
            ' values set below.
            Me.ButtonCancelar.IsEnabled = True
            Me.ButtonClose.IsEnabled = False

            ' habilita boton cancelar
            Me.valorCanExecuteBotonCancelar = True

            ' reseteamos la ejecucion
            semaforoBuscarCoincidencias = False
            semaforoResultadoBotonBuscarNombresRepetidos = False
            semaforoPuedoEjecutarReemplazar = False

            ' desahbilita los botones de ejecucion
            ' desahibilita el boton de terminar
            Me.valorCanExecuteBotonCancelar = True
            Me.valorCanExecuteBotonTerminar = False

            ' Ejecuta la copia del directorio si el check lo tiene activado
            CheckFuncionValidadoraDatosControl = Await AccionCopiaDirectorio()

            ' When the backup checkbox is off, the copier is marked RanToCompletion by hand, and
            ' AccionCopiaDirectorio turns that into a valid result, so renaming goes ahead without
            ' a copy. Only a faulted or canceled copy stops here.
            If Not CheckFuncionValidadoraDatosControl.IsValid Then
                Me.ControlTextBoxInformesDelProceso.ZText = CheckFuncionValidadoraDatosControl.ErrorContent.ToString
                Return CheckFuncionValidadoraDatosControl
            End If

            ' Ejecuta el rename de los ficheros seleccionados
            CheckFuncionValidadoraDatosControl = Await AccionSoloRenameFicheros()
            ' The rename report replaces the copy report in the report control.
            Me.ControlTextBoxInformesDelProceso.ZText = CheckFuncionValidadoraDatosControl.ErrorContent.ToString

            Me.valorCanExecuteBotonCancelar = False

            ' All buttons are re-enabled before ZClear. The step commands still end up disabled
            ' through their CanExecute handlers, because ZClear lowers the flags.
            Me.ButtonRecargarFicheros.IsEnabled = True
            Me.ButtonBuscarCoincidencias.IsEnabled = True
            Me.ButtonBuscarNombresRepetidos.IsEnabled = True
            Me.ButtonRename.IsEnabled = True
            Me.ButtonCancelar.IsEnabled = True
            Me.ButtonClose.IsEnabled = True

            ' guardamos los datos para restaurarlos
            Dim DirectorioInicial As String = Me.ControlOpenFolder.ZText
            Dim Buscar As String = Me.TextBoxTextoBuscar.ZText
            Dim ReemplazarPor As String = Me.TextBoxReemplazarPor.ZText

            ' reseteamos el formulario (reseteamos todos los campos y controles)
            ZClear()

            ' Restauramos los datos para dejar el estado correcto, 
            Me.ControlOpenFolder.ZText = DirectorioInicial
            ' Writing the patterns back after ZClear leaves the same search and replace text ready
            ' for another pass.
            Me.TextBoxTextoBuscar.ZText = Buscar
            Me.TextBoxReemplazarPor.ZText = ReemplazarPor
            ' The reload reads the renamed files from disk and asks for a new backup path.
            Me.AccionCargaFicheros()

        Else
            Me.ControlTextBoxInformesDelProceso.ZText = CheckFuncionValidadoraDatosControl.ErrorContent.ToString
        End If

        Return CheckFuncionValidadoraDatosControl

    End Function

    ''' <summary>
    ''' Copies the source folder to the backup folder when the checkbox is ticked, creating a new
    ''' copier on each call. In the two skip cases the copier gets an explanatory result and is
    ''' marked RanToCompletion by hand, so the shared polling code below handles all three cases
    ''' alike. The copy and the polling each run on a pool thread and are awaited.
    ''' </summary>
    Private Async Function AccionCopiaDirectorio() As Task(Of ValidationResult)
        Dim resultado As New ValidationResult(False, "Proceso [CopiaDirectorio] no ejecutado")

        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [CopiaDirectorio]  Iniciado"
        If Me.ControlOpenFolder Is Nothing Then
            Return New ValidationResult(False, "El control [ControlOpenFolder] no esta (aun) instanciado")
        End If

        ' Replaces any copier from an earlier run; the polling loop reads this field.
        ObjCopiador = Dll_Infraestructura2024.Util.Directorios.CopiarDirectorioCQS.CreateNew()


        If Me.ControlCopiaSeguridad.ZCheckBoxHacerCopiasDeSeguridad Then

            If String.IsNullOrWhiteSpace(Me.ControlOpenFolder.ZText) Then
                Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [CopiaDirectorio] No se ejecuta porque no hay [Nombre de fichero]"
                ObjCopiador.ResultadoValidacion = New ValidationResult(False, "Proceso [CopiaDirectorio] No se ejecuta porque no hay [Nombre de fichero]")
                ObjCopiador.TaskStatus = TaskStatus.RanToCompletion
            Else
                ' Source and destination come from the two folder controls; the validator required
                ' the destination not to exist.
                ObjCopiador.ValorEntradaDirectorioOriginalDI = New System.IO.DirectoryInfo(Me.ControlOpenFolder.ZText)
                ObjCopiador.ValorEntradaDirectorioDestinoDI = New System.IO.DirectoryInfo(Me.ControlCopiaSeguridad.ZDirectorioDondeSeHaceLaCopia)
                ObjCopiador.ValorEntradaFormaDeHacerlaCopiaE = 0
                ObjCopiador.SeEscribeElLog = Me.SeEscribenFicherosLog

                ObjCopiador.Progress = progress
                ' The copier receives the same progress reporter and current token as the other
                ' steps, so a cancel can reach it.
                ObjCopiador.TokenCancelacion = TokenCancelacion

                ' ejecutamos la copia del directorio.
                Await Task.Run(Sub()
                                   ObjCopiador.ExecuteTrabajo()
                               End Sub)

            End If
        Else
            Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [CopiaDirectorio] No se ejecuta porque el check esta descativado"
            ObjCopiador.ResultadoValidacion = New ValidationResult(False, "Proceso [CopiaDirectorio] No se ejecuta porque el check esta descativado")
            ObjCopiador.TaskStatus = TaskStatus.RanToCompletion
        End If


        ' mientras no Task run esta iniciado, hay que esperar.
        ' si hay una cancelacion hay que intentar salir.
        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [CopiaDirectorio]  Esperando finalización"
        ' Polling loop on a pool thread that repeats until the copier reports a final TaskStatus.
        ' RanToCompletion always yields a valid result, whatever the copier's own IsValid, and its
        ' message, or Ok when there is none, becomes the report. Faulted and Canceled yield
        ' invalid results carrying their messages.
        Await Task.Run(Sub()
                           Dim finishTask As Boolean = False
                           Do
                               Select Case ObjCopiador.TaskStatus
                                   Case TaskStatus.RanToCompletion
                                       Dim CadenaInforme As String
                                       If ObjCopiador.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "Proceso [CopiaDirectorio] Ok"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjCopiador.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "Proceso [CopiaDirectorio] Ok"
                                           Else
                                               CadenaInforme = ObjCopiador.ResultadoValidacion.ErrorContent.ToString
                                           End If
                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZTextoInformes = CadenaInforme

                                       resultado = New ValidationResult(True, CadenaInforme)
                                       finishTask = True


                                   Case TaskStatus.Faulted
                                       Dim CadenaInforme As String
                                       If ObjCopiador.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "[CopiaDirectorio] Excepcion no controlada no esta descrita"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjCopiador.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "[CopiaDirectorio] Excepcion no controlada no esta descrita"
                                           Else
                                               CadenaInforme = ObjCopiador.ResultadoValidacion.ErrorContent.ToString
                                           End If

                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZTextoInformes = CadenaInforme

                                       resultado = New ValidationResult(False, CadenaInforme)
                                       finishTask = True

                                   Case TaskStatus.Canceled
                                       Dim CadenaInforme As String
                                       If ObjCopiador.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "[CopiaDirectorio] El usuario ha cancelado la operacion y no descibe el motivo"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjCopiador.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "[CopiaDirectorio] El usuario ha cancelado la operacion y no descibe el motivo"
                                           Else
                                               CadenaInforme = ObjCopiador.ResultadoValidacion.ErrorContent.ToString
                                           End If
                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZTextoInformes = CadenaInforme

                                       resultado = New ValidationResult(False, CadenaInforme)
                                       finishTask = True

                                   Case Else
                                       ' La tarea todavia no ha terminado de ejecuarse
                                       ' no hace falta hacer nada
                               End Select

                           Loop While Not finishTask
                       End Sub)

        Return resultado
    End Function

    ''' <summary>
    ''' Renames the candidate files with a new renamer that shares the same progress reporter and
    ''' token. It then polls the renamer's TaskStatus the same way as the copy: RanToCompletion
    ''' gives a valid result, while Faulted and Canceled give an invalid one, each with the
    ''' renamer's message or a default text.
    ''' </summary>
    Private Async Function AccionSoloRenameFicheros() As Task(Of ValidationResult)
        Dim resultado As New ValidationResult(False, "Proceso [RenameFicherosDelDirectorio] no ejecutado")

        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [RenameFicherosDelDirectorio]  Iniciado"
        ' ObjRename is replaced on each run; the polling lambda reads this field.
        Me.ObjRename = RenameFicherosSeleccionadosCqsTask.CreateNew
        Me.ObjRename.ValorEntradaColeccionFicherosParaReemplazarNombre = Me.ColeccionFicherosParaReemplazarNombre
        Me.ObjRename.SeEscribeElLog = Me.SeEscribenFicherosLog

        Me.ObjRename.Progress = progress
        Me.ObjRename.TokenCancelacion = TokenCancelacion

        ' ejecutamos el rename de los ficheros que cumplen la condicion.
        Await Task.Run(Sub()
                           ObjRename.ExecuteTrabajo()
                       End Sub)

        ' mientras no Task run esta iniciado, hay que esperar.
        ' si hay una cancelacion hay que intentar salir.
        Me.ControlTextBoxInformesDelProceso.ZTextoInformes = "Proceso [RenameFicherosDelDirectorio]  Esperando finalización"
        ' Started only after the rename task has been awaited, so the loop inspects the status the
        ' renamer left behind.
        Await Task.Run(Sub()
                           Dim finishTask As Boolean = False
                           Do
                               Select Case ObjRename.TaskStatus

                                   Case TaskStatus.RanToCompletion
                                       Dim CadenaInforme As String
                                       If ObjRename.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "Proceso [RenameFicherosDelDirectorio] Ok"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjRename.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "Proceso [RenameFicherosDelDirectorio] Ok"
                                           Else
                                               CadenaInforme = ObjRename.ResultadoValidacion.ErrorContent.ToString
                                           End If
                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZTextoInformes = CadenaInforme

                                       resultado = New ValidationResult(True, CadenaInforme)
                                       finishTask = True

                                   Case TaskStatus.Faulted
                                       Dim CadenaInforme As String
                                       If ObjRename.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "[RenameFicherosDelDirectorio] Excepcion no controlada no esta descrita"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjRename.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "[RenameFicherosDelDirectorio] Excepcion no controlada no esta descrita"
                                           Else
                                               CadenaInforme = ObjRename.ResultadoValidacion.ErrorContent.ToString
                                           End If
                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZText = CadenaInforme

                                       resultado = New ValidationResult(False, CadenaInforme)
                                       finishTask = True

                                   Case TaskStatus.Canceled
                                       Dim CadenaInforme As String
                                       If ObjRename.ResultadoValidacion.ErrorContent Is Nothing Then
                                           CadenaInforme = "[RenameFicherosDelDirectorio] El usuario ha cancelado la operacion y no descibe el motivo"
                                       Else
                                           If String.IsNullOrWhiteSpace(ObjRename.ResultadoValidacion.ErrorContent.ToString) Then
                                               CadenaInforme = "[RenameFicherosDelDirectorio] El usuario ha cancelado la operacion y no descibe el motivo"
                                           Else
                                               CadenaInforme = ObjRename.ResultadoValidacion.ErrorContent.ToString
                                           End If
                                       End If
                                       Me.ControlTextBoxInformesDelProceso.ZText = CadenaInforme

                                       resultado = New ValidationResult(False, CadenaInforme)
                                       finishTask = True

                                   Case Else
                                       ' el proceso sigue activo
                                       ' no hacer nada salvo dirmir porque el while() todavia hay que continuar

                               End Select

                           Loop While Not finishTask
                       End Sub)

        Return resultado
    End Function

#End Region

#Region "progress bar"
    ''' <summary>
    ''' Progress values for the report control: a total of 100 and 0 done. Field initializers run
    ''' inside the constructor, so GetCurrentMethod returns the constructor, and its name becomes
    ''' the initial text.
    ''' </summary>
    Protected campoPorcentajeValor100x100Trabajo As Long = 100
    Protected campoPorcentajeTareaRealizada As Long = 0
    Protected campoPorcentajeTextoInformacion As String = System.Reflection.MethodBase.GetCurrentMethod().Name

    ''' <summary>
    ''' Built from the three fields at construction, and rebuilt by ZClear after they are reset.
    ''' </summary>
    Protected Friend ProcentajeEvent As New Dll_Infraestructura2024.Util.Numeros.PorcentajeRealizadoEventArgs(Me.campoPorcentajeTareaRealizada, Me.campoPorcentajeValor100x100Trabajo, Me.campoPorcentajeTextoInformacion)

    ''' <summary>
    ''' Progress(Of T) captures the synchronization context that is current when it is created. This
    ''' field is initialized during construction on the UI thread, so reports from workers on pool
    ''' threads are posted back to that thread, where the handler updates the report control. The
    ''' same instance is handed to every worker.
    ''' </summary>
    Private ReadOnly progress As New Progress(Of Dll_Infraestructura2024.Util.Numeros.PorcentajeRealizadoEventArgs)(Sub(porcentaje As Dll_Infraestructura2024.Util.Numeros.PorcentajeRealizadoEventArgs)
                                                                                                                         ' método que será llamado cuando se reporte el progreso
                                                                                                                         ControlTextBoxInformesDelProceso.ZActualizaDatos(porcentaje)
                                                                                                                     End Sub)
#End Region

#Region "rename button"

    ''' <summary>
    ''' Assigned anew by AccionCopiaDirectorio and AccionSoloRenameFicheros on each run; the polling
    ''' loops read these fields rather than locals.
    ''' </summary>
    Private WithEvents ObjCopiador As Dll_Infraestructura2024.Util.Directorios.CopiarDirectorioCQS
    Private WithEvents ObjRename As RenameFicherosSeleccionadosCqsTask

    ''' <summary>
    ''' Cancels the running work and resets the form while keeping the user's inputs. The source is
    ''' signalled first so that workers holding its token can stop. The buttons are re-enabled, and
    ''' the folder and patterns are saved, cleared by ZClear and restored. ZClear also drops the
    ''' candidate list and every step flag.
    ''' </summary>
    Private Sub AccionBotonCancelar()

        Me.sourceCancellationToken.Cancel()

        ' Botones que estaban habiliatos cuando se ha pulsado el boton cancelar
        Me.ButtonRecargarFicheros.IsEnabled = True
        Me.ButtonBuscarCoincidencias.IsEnabled = True
        Me.ButtonBuscarNombresRepetidos.IsEnabled = True
        Me.ButtonRename.IsEnabled = True
        Me.ButtonCancelar.IsEnabled = True
        ' boton terminar
        Me.ButtonClose.IsEnabled = True

        'valorCanExecuteBotonCancelar
        Me.valorCanExecuteBotonCancelar = False

        ' The inputs are captured before ZClear empties them.
        Dim DirectorioInicial As String = Me.ControlOpenFolder.ZText
        Dim Buscar As String = Me.TextBoxTextoBuscar.ZText
        Dim ReemplazarPor As String = Me.TextBoxReemplazarPor.ZText

        ' reseteamos el formulario (reseteamos todos los campos y controles)
        ZClear()

        ' Restauramos los datos para dejar el estado correcto, 
        Me.ControlOpenFolder.ZText = DirectorioInicial
        Me.TextBoxTextoBuscar.ZText = Buscar
        Me.TextBoxReemplazarPor.ZText = ReemplazarPor

        ' mensaje informativo
        Me.ControlTextBoxInformesDelProceso.ZActualizaDatosProcesoTerminado(Nothing)
        Me.ControlTextBoxInformesDelProceso.ZText = "Boton Cancelar pulsado."

    End Sub

#End Region


#Region "TOOLTIP Y CONTEXTMENU"

#Region "ToolTip y ContextMenu"
    ''' <summary>
    ''' A double-click shows the item's report and opens its original file through the shell, using
    ''' the program associated with its file type. Disposing the Process object afterwards only
    ''' releases the local handle; the opened program keeps running. An empty selection exits
    ''' without any action.
    ''' </summary>
    Private Sub ListViewListaFicherosOriginales_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListViewListaFicherosOriginales.MouseDoubleClick
        Dim miListView As ListView = CType(sender, ListView)
        Dim UnItem As UnItemColeccionFicheros = CType(miListView.SelectedItem, UnItemColeccionFicheros)
        If UnItem Is Nothing Then Exit Sub
        ControlTextBoxInformesDelProceso.ZText = UnItem.ToInforme

        ' este fichero no ha sido modificado, abrir el fichero original
        Using P As New System.Diagnostics.Process
            With P
                .StartInfo.FileName = UnItem.FicheroViejoFI.FullName
                .StartInfo.UseShellExecute = True
                .StartInfo.CreateNoWindow = True
                .Start()
            End With
        End Using

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Context-menu version of the double-click. It always reads the selection from the left view,
    ''' whichever element raised the click.
    ''' </summary>
    Private Sub EditLVCM_Click(sender As Object, e As RoutedEventArgs)
        Dim miListView As ListView = ListViewListaFicherosOriginales
        Dim UnItem As UnItemColeccionFicheros = CType(miListView.SelectedItem, UnItemColeccionFicheros)
        If UnItem Is Nothing Then Exit Sub
        ControlTextBoxInformesDelProceso.ZText = UnItem.ToInforme

        ' este fichero no ha sido modificado, abrir el fichero original
        Using P As New System.Diagnostics.Process
            With P
                .StartInfo.FileName = UnItem.FicheroViejoFI.FullName
                .StartInfo.UseShellExecute = True
                .StartInfo.CreateNoWindow = True
                .Start()
            End With
        End Using

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Copies the selected file's original name, which is its Name without the folder, into the
    ''' search box through ZSelectedText.
    ''' </summary>
    Private Sub BuscarLVCM_Click(sender As Object, e As RoutedEventArgs)
        Dim sourceListView As ListView = ListViewListaFicherosOriginales
        Dim UnItem As UnItemColeccionFicheros = CType(sourceListView.SelectedItem, UnItemColeccionFicheros)
        If UnItem Is Nothing Then Exit Sub
        ControlTextBoxInformesDelProceso.ZText = UnItem.ToInforme

        ' seleccionamos el texto que queremos reemplazar
        TextBoxTextoBuscar.ZSelectedText = UnItem.FicheroViejoFI.Name
    End Sub

    ''' <summary>
    ''' Removes the selected file from the candidate list, so it is neither checked nor renamed.
    ''' Both views share this collection and are rebound only when Remove found the item.
    ''' </summary>
    Private Sub RemoveLVCM_Click(sender As Object, e As RoutedEventArgs)
        Dim sourceListView As ListView = ListViewListaFicherosOriginales

        If sourceListView.SelectedItem IsNot Nothing Then
            Dim UnItem As UnItemColeccionFicheros = CType(sourceListView.SelectedItem, UnItemColeccionFicheros)

            If ColeccionFicherosParaReemplazarNombre.Remove(UnItem) Then
                AccionMostrarFicherosSeleccionadosToListView(ColeccionFicherosParaReemplazarNombre)
            End If

        End If

    End Sub
#End Region

#Region "Sincronizar los scroll de los dos listview"

    ''' <summary>
    ''' Shared by the scroll and selection handlers. While one handler mirrors a change to the other
    ''' view, its twin returns at once instead of mirroring the change back.
    ''' </summary>
    Private SemaforoScrollChanged As Boolean

    ''' <summary>
    ''' Scrolling the left list moves the right one to the same vertical and horizontal offsets,
    ''' which keeps rows aligned because both views show the same collection.
    ''' </summary>
    Private Sub ScrollViewerListaOriginal_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewerListaOriginal.ScrollChanged

        ' Evitar un bucle infinito cuando ponemos los avisos de cambios en los dos sientido: entre el original y el modificado
        If SemaforoScrollChanged Then Exit Sub

        ' lo seteamos mientras esta activo el proceso de comparacion
        Me.SemaforoScrollChanged = True

        ' hacemos los cambios
        Dim ScrollActivo As ScrollViewer = TryCast(sender, ScrollViewer)
        If ScrollActivo Is ScrollViewerListaOriginal Then
            ' Estamos en el ScrolViewer1 cambiando  entonces el listview1 modifica el scroll del listview2
            ScrollViewerListaModificada.ScrollToVerticalOffset(e.VerticalOffset)
            ScrollViewerListaModificada.ScrollToHorizontalOffset(e.HorizontalOffset)
        End If

        ' libera el semaforo de que el sistema esta ocupado
        Me.SemaforoScrollChanged = False
        ' Handled stops the bubbling ScrollChanged here, so containers above do not react to this
        ' inner scroll.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Mirror of the left handler: scrolling the right list moves the left one to the same offsets.
    ''' </summary>
    Private Sub ScrollViewerListaModificada_ScrollChanged(sender As Object, e As ScrollChangedEventArgs) Handles ScrollViewerListaModificada.ScrollChanged
        ' Evitar un bucle infinito cuando ponemos los avisos de cambios en los dos sientido: entre el original y el modificado
        If SemaforoScrollChanged Then Exit Sub

        ' lo seteamos mientras esta activo el proceso de comparacion
        Me.SemaforoScrollChanged = True

        ' hacemos los cambios
        Dim ScrollActivo As ScrollViewer = TryCast(sender, ScrollViewer)
        If ScrollActivo Is ScrollViewerListaModificada Then
            ' Estamos en el ScrolViewer2 cambiando entonces el listview2 modifica el scroll del listview1 
            ScrollViewerListaOriginal.ScrollToVerticalOffset(e.VerticalOffset)
            ScrollViewerListaOriginal.ScrollToHorizontalOffset(e.HorizontalOffset)
        End If

        ' libera el semaforo de que el sistema esta ocupado
        Me.SemaforoScrollChanged = False
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Selecting a row on the left selects the same object on the right, where it exists because
    ''' both views are bound to one collection. Setting SelectedItem raises the right view's
    ''' SelectionChanged at once, and the flag makes that handler return.
    ''' </summary>
    Private Sub ListViewListaFicherosOriginales_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListViewListaFicherosOriginales.SelectionChanged
        ' Evitar un bucle infinito cuando ponemos los avisos de cambios en los dos sientido: entre el original y el modificado
        If SemaforoScrollChanged Then Exit Sub

        ' lo seteamos mientras esta activo el proceso de comparacion
        Me.SemaforoScrollChanged = True

        Dim sourceListView = CType(sender, ListView)
        Me.ListViewListaFicherosConNombreConvertido.SelectedItem = sourceListView.SelectedItem

        ' libera el semaforo de que el sistema esta ocupado
        Me.SemaforoScrollChanged = False
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Mirror of the left handler: selecting on the right selects the same object on the left,
    ''' guarded by the same flag.
    ''' </summary>
    Private Sub ListViewListaFicherosConNombreConvertido_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListViewListaFicherosConNombreConvertido.SelectionChanged
        ' Evitar un bucle infinito cuando ponemos los avisos de cambios en los dos sientido: entre el original y el modificado
        If SemaforoScrollChanged Then Exit Sub

        ' lo seteamos mientras esta activo el proceso de comparacion
        Me.SemaforoScrollChanged = True

        Dim sourceListView = CType(sender, ListView)

        Me.ListViewListaFicherosOriginales.SelectedItem = sourceListView.SelectedItem

        ' libera el semaforo de que el sistema esta ocupado
        Me.SemaforoScrollChanged = False
        e.Handled = True
    End Sub

#End Region


#End Region

End Class
