' Main window code-behind. When initialized, it restores its position, size, topmost flag, window
' state, visibility and the log-writing menu option from an XML-backed settings file, and it saves
' them back when closing. The reader and the writer both take the file name from the running
' module's name and the section from the declaring type's name, so they meet at the same keys. The
' rest of the class routes menu commands: file commands act on the main user control, tool
' commands call static helpers or open modal windows, and help commands delegate to a help helper
' class. The log-writing menu check state is pushed into the main control's SeEscribenFicherosLog
' flag at startup and whenever it changes.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Public Class MainWindowMenus
    ''' <summary>
    ''' Key names inside the settings section, shared by LeerDatosVentanaDeIni and
    ''' GuardarDatosVentanaEnIni; renaming one makes the saved value unreachable, and the reader
    ''' then falls back to its default.
    ''' </summary>
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"
    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"
    ''' <summary>
    ''' Key for the log-writing check state, stored as a Boolean and read with a default of False.
    ''' </summary>
    Private Const CADENA_SE_ESCRIBEN_FICHEROS_LOG As String = "SeEscribenFicherosLog"

    ''' <summary>
    ''' These are the defaults of the GetDouble reads, and the fallbacks used when RestoreBounds is
    ''' empty.
    ''' </summary>
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 770
    Private Const VALOR_WIN_HEIGHT As Integer = 750

    ''' <summary>
    ''' Initialized is raised before the window is first shown, so the restored bounds and state are
    ''' in place before first display.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles MyBase.Initialized
        InicializacionCamposFormulario()
        LeerDatosVentanaDeIni()
    End Sub

    ''' <summary>
    ''' The save runs here, while Left, Top and RestoreBounds still describe the live window; a save
    ''' failure surfaces from this handler as an InvalidOperationException.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        GuardarDatosVentanaEnIni()
    End Sub

    Private Sub InicializacionCamposFormulario()

    End Sub

    ''' <summary>
    ''' Each value is read with a default, so a missing key yields the default instead of an error.
    ''' If any read throws, the remaining reads are skipped: properties set so far keep their
    ''' restored values and the rest keep their XAML values. The error is logged and not rethrown,
    ''' so the window still opens.
    ''' </summary>
    Private Sub LeerDatosVentanaDeIni()
        Try
            ' For a module named App.exe the file name becomes App, and the section is the class
            ' name, MainWindowMenus. Both must match those built in GuardarDatosVentanaEnIni or
            ' saved values are never found.
            Dim nombreFicheroSinExtension As String = Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            Dim nombreSeccion As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using miIni As Dll_Infraestructura2024.Util.Ini.IIniFile = New Dll_Infraestructura2024.Util.Ini.IniFileXml(nombreFicheroSinExtension)
                ' The saved position is applied only when Left is above zero and the window is not
                ' set to center on screen. A saved Left of 0 or a negative value skips both Left
                ' and Top. With no saved key the default 20 passes the test, giving a position of
                ' 20,20.
                If miIni.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
                    If Me.WindowStartupLocation <> Windows.WindowStartupLocation.CenterScreen Then
                        Me.Left = miIni.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Me.Top = miIni.GetDouble(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                End If

                ' Size is restored unconditionally; with no saved keys the window opens at 770 by
                ' 750.
                Me.Width = miIni.GetDouble(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Me.Height = miIni.GetDouble(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                Me.Topmost = miIni.GetBoolean(nombreSeccion, CADENA_WIN_TOP_MOST, False)

                Me.MenuHerramientasGenerarLog.IsChecked = miIni.GetBoolean(nombreSeccion, CADENA_SE_ESCRIBEN_FICHEROS_LOG, False)

                ' Pushes the restored check state into the main control. The null guard means a
                ' missing control only skips this step instead of aborting the remaining reads.
                If Me.ControlPrincipal Is Nothing = False Then
                    Me.ControlPrincipal.SeEscribenFicherosLog = Me.MenuHerramientasGenerarLog.IsChecked
                End If

                ' WindowState and Visibility are stored as their enum integers by
                ' GuardarDatosVentanaEnIni and cast back here. A window saved as Maximized (2)
                ' reopens maximized, and one saved as Minimized (1) reopens minimized.
                Me.WindowState = CType(miIni.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_STATE, System.Windows.WindowState.Normal), System.Windows.WindowState)
                Me.Visibility = CType(miIni.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, System.Windows.Visibility.Visible), System.Windows.Visibility)
            End Using

        Catch ex As Exception
            ' Builds a multi-line error report: a separator, the local time in the current
            ' culture's full format, module > type > method, a description, then the exception
            ' type and message, closed by an end marker.
            Dim elMensaje As String

            Using sw = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                ' The format {0,-16} left-aligns the label in a 16-character field so the
                ' bracketed values line up across report lines.
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                sw.WriteLine("ERROR {0} > {1} > {2}", System.Reflection.MethodBase.GetCurrentMethod().Module.Name, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                sw.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")
                sw.WriteLine("----")

                sw.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else

                    If ex.GetType Is Nothing Then
                        sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sw.WriteLine("GetType: [{0}]", ex.GetType.ToString)
                    End If

                    sw.WriteLine("Message: [{0}]", ex.Message)
                End If

                sw.WriteLine("/ Eof")
                sw.Flush()

                elMensaje = sw.ToString
            End Using

            ' The error is logged and the window opens with the defaults for whatever was not read.
            Using milogError As Dll_Infraestructura2024.Util.Log.ILogSencillo = New Dll_Infraestructura2024.Util.Log.LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
                milogError.WriteEntryError(elMensaje)
            End Using

        End Try
    End Sub

    ''' <summary>
    ''' In the Normal state the live Left, Top, Width and Height are saved. Otherwise (minimized or
    ''' maximized) RestoreBounds is saved, so a window closed while maximized reopens at its earlier
    ''' normal size rather than the screen size.
    ''' </summary>
    Private Sub GuardarDatosVentanaEnIni()
        Try
            Dim nombreFicheroSinExtension As String = Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            Dim nombreSeccion As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using miIni As Dll_Infraestructura2024.Util.Ini.IIniFile = New Dll_Infraestructura2024.Util.Ini.IniFileXml(nombreFicheroSinExtension)

                If Me.WindowState = WindowState.Normal Then
                    miIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Me.Left)
                    miIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, Me.Top)
                    miIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Me.Width)
                    miIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Me.Height)
                Else
                    ' RestoreBounds can be Rect.Empty, whose X and Y are positive infinity and
                    ' whose Width and Height are negative infinity. Either infinity is replaced by
                    ' the matching default, so a maximized window with empty restore bounds saves
                    ' 20, 20, 770, 750.
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, Me.RestoreBounds.Top)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        miIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
                    End If
                End If

                ' The remaining values are written whatever the window state. TopMost is the live
                ' Topmost flag, and the log option is the menu check state.
                miIni.WriteValue(nombreSeccion, CADENA_WIN_TOP_MOST, Me.Topmost)
                miIni.WriteValue(nombreSeccion, CADENA_SE_ESCRIBEN_FICHEROS_LOG, Me.MenuHerramientasGenerarLog.IsChecked)

                ' Enum to integer, e.g. Normal 0, Minimized 1, Maximized 2; LeerDatosVentanaDeIni
                ' casts these back.
                Dim estadoVentana As Integer = CInt(Me.WindowState)
                miIni.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_STATE, estadoVentana)

                ' Visibility to integer: Visible 0, Hidden 1, Collapsed 2.
                Dim visibilidadVentana As Integer = CInt(Me.Visibility)
                miIni.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, visibilidadVentana)

                ' All writes are committed with one Flush after every value is set, inside the
                ' Using that owns the settings object.
                miIni.Flush()
            End Using
        Catch ex As Exception
            Dim elMensaje As String

            Using sw = New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                sw.WriteLine("ERROR {0} > {1} > {2}", System.Reflection.MethodBase.GetCurrentMethod().Module.Name, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                sw.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")
                sw.WriteLine("----")

                sw.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else

                    If ex.GetType Is Nothing Then
                        sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sw.WriteLine("GetType: [{0}]", ex.GetType.ToString)
                    End If

                    sw.WriteLine("Message: [{0}]", ex.Message)
                End If

                sw.WriteLine("/ Eof")
                sw.Flush()

                elMensaje = sw.ToString
            End Using

            Using milogError As New Dll_Infraestructura2024.Util.Log.LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
                milogError.WriteEntryError(elMensaje)
            End Using

            ' Unlike the read path, this one rethrows after logging: the report becomes the
            ' message and the original exception becomes the inner exception, so the caller of
            ' Close sees the failure.
            Throw New InvalidOperationException(elMensaje, ex)
        End Try
    End Sub

    Private Function TextoParaStatusBar() As String
        Dim respuesta As String = String.Empty

        Using trabajo As Util.Menus.StatusBarTextoCopyrightCQS = New Util.Menus.StatusBarTextoCopyrightCQS()
            trabajo.ExecuteTrabajo()
            respuesta = trabajo.GetTextoCopyright
        End Using

        Return respuesta
    End Function

#Region "Funciones del Menu"

    ''' <summary>
    ''' InitializeComponent loads the XAML; the Initialized handler restores saved settings once
    ''' that initialization completes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OpcionMenuSiempreSeEjecutaCmd_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub

    Private Sub OpcionMenuDebeHaberAlgunTextoEnElTextBox_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub

    Private Sub OpcionMenuTieneQueHaberTextoSeleccionadoCmd_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        e.CanExecute = True
        e.Handled = True
    End Sub

#Region "Fichero SubMenu"

    Private Sub MenuFicheroNewCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' A new document means clearing the main control's contents through its ZClear member.
        Me.ControlPrincipal.ZClear()
        e.Handled = True
    End Sub

    Private Sub MenuFicheroPrintCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dim dialogoImprimir As New PrintDialog()
        ' ShowDialog returns a nullable Boolean; comparing Nothing with True gives Nothing, which
        ' If treats as false. Only an explicit OK prints.
        If dialogoImprimir.ShowDialog() = True Then
            ' Prints the main control as rendered on screen, with the window title as the print
            ' job description.
            dialogoImprimir.PrintVisual(Me.ControlPrincipal, Me.Title)
        End If
        e.Handled = True
    End Sub

    Private Sub MenuFicheroClose_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Closing raises the Closing event, so both the menu and the control's close button below
        ' save window settings on the same path.
        Me.Close()
        e.Handled = True
    End Sub

    Private Sub ControlPrincipal_ZBotonClosePulsado(sender As Object, e As RoutedEventArgs) Handles ControlPrincipal.ZBotonClosePulsado
        Me.Close()
        e.Handled = True
    End Sub

#End Region

#Region "Ventana SubMenu"

    Private Sub MenuVentanaSiempreVisibleCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Copies the menu item's check state into Topmost; GuardarDatosVentanaEnIni saves this
        ' value under the TopMost key.
        Me.Topmost = Me.MenuVentanaSiempreVisible.IsChecked
        e.Handled = True
    End Sub

#End Region

#Region "Edicion SubMenu"

    Private Sub MenuEdicionUndoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionRedoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionCutCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionCopyCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionCopyAllCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionSelectAllCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionQuitarSeleccionCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionPasteCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionDeleteCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

    Private Sub MenuEdicionBuscarEnGoogleCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        System.Media.SystemSounds.Beep.Play()
        e.Handled = True
    End Sub

#End Region

#Region "Herramientas SubMenu"

#Region "Herramientas SubSubMenu"

    Private Sub MenuHerramientasCalculadoraCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' The external tool launches are static helpers in the infrastructure library; this window
        ' only marks the command as handled.
        Dll_Infraestructura2024.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasCalculadora()
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasNotepadCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dll_Infraestructura2024.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasBlokDeNotas()
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasNavegadorCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dll_Infraestructura2024.Util.Menus.WpfMenuMisHerramientas.AccionMenuHerramientasNavegador()
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasOpcionesCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Dim miOpciones = New WindowHerramientasOpciones
        ' ShowDialog blocks until the options window is dismissed, and only then is it explicitly
        ' closed.
        miOpciones.ShowDialog()
        miOpciones.Close()

        e.Handled = True
    End Sub

    Private Sub MenuHerramientasEscribirLog_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' This handler, the Checked handler and the Unchecked handler all read IsChecked instead
        ' of assuming a direction, so the same assignment keeps the control's log flag in step
        ' from every entry point.
        Me.ControlPrincipal.SeEscribenFicherosLog = Me.MenuHerramientasGenerarLog.IsChecked
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasGenerarLog_Checked(sender As Object, e As RoutedEventArgs)
        Me.ControlPrincipal.SeEscribenFicherosLog = Me.MenuHerramientasGenerarLog.IsChecked
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasGenerarLog_Unchecked(sender As Object, e As RoutedEventArgs)
        Me.ControlPrincipal.SeEscribenFicherosLog = Me.MenuHerramientasGenerarLog.IsChecked
        e.Handled = True
    End Sub

    Private Sub MenuHerramientasGenerarNombreRutaCopiaSeguridad_Click(sender As Object, e As RoutedEventArgs)
        ' Delegates to the main control, which generates the backup directory name itself.
        Me.ControlPrincipal.AccionGenerarNombreDirectorioParaCopiasSeguridad()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Holds the checking window while it is shown. It is created on demand and set back to Nothing
    ''' afterwards, because a WPF window that has been closed cannot be shown again; each command
    ''' run therefore gets a fresh instance.
    ''' </summary>
    Private WithEvents ObjWindows As H_FotosComprobarEstandarNombres2024.MainWindowMenus

    Private Sub RCMenuHerramientasComprobarNombresDIFICmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Try
            If Me.ObjWindows Is Nothing Then
                Me.ObjWindows = New H_FotosComprobarEstandarNombres2024.MainWindowMenus()
            End If

            ' The main control's current folder text is handed to the checking window before it
            ' opens, so it starts on the same folder.
            Me.ObjWindows.ControlOpenFolderTexto = Me.ControlPrincipal.ControlOpenFolder.ZText

            Me.ObjWindows.ShowDialog()
            Me.ObjWindows.Close()

            Me.ObjWindows = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub RCMenuHerramientasComprobarNombresDIFICmd_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        ' The command is enabled only when the main control and its folder control exist and the
        ' folder text is non-empty. An empty path disables it, and AndAlso stops before
        ' dereferencing a missing control.
        If Me.ControlPrincipal Is Nothing = False AndAlso
                Me.ControlPrincipal.ControlOpenFolder Is Nothing = False AndAlso
                Me.ControlPrincipal.ControlOpenFolder.ZText.Length > 0 Then

            e.CanExecute = True
        Else
            e.CanExecute = False
        End If

        e.Handled = True
    End Sub

#End Region

#End Region

#Region "Ayuda Musica"

    Private Sub MenuMusicaKamakawiwo_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' UseShellExecute set to True makes the system open the address with its default
            ' handler; without it, starting a web address as a process fails on .NET Core.
            ' Exceptions are swallowed, so a failed launch leaves the window unaffected.
            System.Diagnostics.Process.Start(New ProcessStartInfo("https://www.youtube.com/watch?v=V1bFr2SWP1I") With {.UseShellExecute = True})
        Catch miError As Exception

        End Try
    End Sub

    Private Sub MenuMusicaEricClapton_Click(sender As Object, e As RoutedEventArgs)
        Try
            System.Diagnostics.Process.Start(New ProcessStartInfo("https://www.youtube.com/watch?v=zWI4-uLCosU") With {.UseShellExecute = True})
        Catch miError As Exception

        End Try
    End Sub

    Private Sub MenuMusicaCatStevensFatherAndSon_Click(sender As Object, e As RoutedEventArgs)
        Try
            System.Diagnostics.Process.Start(New ProcessStartInfo("https://www.youtube.com/watch?v=4vHyzGslkWM") With {.UseShellExecute = True})
        Catch miError As Exception

        End Try
    End Sub

    Private Sub MenuMusicaAdele_Click(sender As Object, e As RoutedEventArgs)
        Try
            System.Diagnostics.Process.Start(New ProcessStartInfo("https://www.youtube.com/watch?v=fh3gQsNXMQU") With {.UseShellExecute = True})
        Catch miError As Exception

        End Try
    End Sub

#End Region

#Region "Ayuda SubMenu"

    Private Sub MenuAyudaContenidosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' The help helper is constructed with this window and disposed by the Using once the
        ' action returns; instance actions like this one run against it.
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            miOrd.AccionMenuAyudaContenidos()
        End Using
    End Sub

    Private Sub MenuAyudaWikipediaPaginaInicioCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.AccionMenuAyudaWikypedia()
        End Using
    End Sub

    Private Sub MenuAyudaLicenciaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            miOrd.AccionMenuAyudaLicencia()
        End Using
    End Sub

    Private Sub MenuAyudaSoporteTecnicoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            miOrd.AccionMenuAyudaSoporteTecnico()
        End Using
    End Sub

    Private Sub MenuAyudaAcercaDeCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            miOrd.AccionMenuAyudaAcercaDe()
        End Using
    End Sub

    Private Sub MenuAyudaInformarErrorCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.AccionMenuAyudaInformarError()
        End Using
    End Sub

    Private Sub MenuAyudaProporcionarSugerenciaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        Using miOrd As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.AccionMenuAyudaInformarError()
        End Using
    End Sub

    Private Sub MenuAyudaInformacionSistemaWinInstaladoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' System tools are launched through static members of the help helper class, so no
        ' instance or owner window is needed.
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaInformacionDelSistema()
    End Sub

#End Region

#Region "Informacion del sistema"

    Private Sub MenuAyudaInformacionSistemaDxDiagCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaDiagnosticoDirectX()
    End Sub

#End Region

#Region "Herramientas de Windows"

    Private Sub MenuAyudaMonitorDeRecursosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaMonitorDeRecursos()
    End Sub

    Private Sub MenuAyudaMonitorDeRendimientoCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaMonitorDeRendimiento()
    End Sub

    Private Sub MenuAyudaPanelDeControlCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaPanelDeControl()
    End Sub

    Private Sub MenuAyudaSimboloDelSistemaCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaSimboloDelSistema()
    End Sub

    Private Sub MenuAyudaVersionWindowsCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaVersionWindows()
    End Sub

    Private Sub MenuAyudaInformacionDeWindowsCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfLanzarAyudaHerramientaInformacionDelSistema()
    End Sub

#Region "Administracion del sistema"

    Private Sub MenuAyudaAdministracionDeEquiposCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfAyudaAdministracionDeEquipos()
    End Sub

    Private Sub MenuAyudaAdministracionDeDiscosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' The instance created here is disposed at the end of the Using; the action itself is a
        ' static call.
        Using miClass As New H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda(Me)
            H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfAyudaAdministracionDeDiscos()
        End Using
    End Sub

    Private Sub MenuAyudaVisorDeEventosCmd_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfAyudaVisorDeEventos()
    End Sub

    Private Sub MenuAyudaWindowsPowerShellCmd(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' Launches the shell tool through the same static help helper as the other system tools.
        H_FotosFicherosRulesRenameRegEx2024.WpfMenuAyuda.WpfAyudaWindowsPowerShell()
    End Sub

#End Region

#End Region

#End Region

End Class
