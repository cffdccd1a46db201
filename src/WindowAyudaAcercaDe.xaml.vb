Imports Dll_Infraestructura2024
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Lanzar
Imports H_FotosFicherosRulesRenameRegEx2024.Util
Imports H_FotosFicherosRulesRenameRegEx2024.Util.Menus

Public Class WindowAyudaAcercaDe

    'Para cada ventana
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"
    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"
    'Valores para la recuperacion la primera vez de las medidas de la ventana
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 550
    Private Const VALOR_WIN_HEIGHT As Integer = 410

    ''' <summary>
    ''' Inicializar los campos del formulario y recuperar las medidas de la ventana
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' The fields are filled before the settings are read, so they are already set if reading
        ' the settings throws.
        InicializacionCamposFormulario()
        LeerDatosVentanaDeIni()


    End Sub

    ''' <summary>
    ''' Guradamos las posiciones de la ventana
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' An exception while saving is rethrown from the Closing handler, out of the call to
        ' Close.
        GuardarDatosVentanaEnIni()

    End Sub

    Private Sub InicializacionCamposFormulario()
        'Nombre de la aplicacion
        Me.textBoxName.Text = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)

        ' Mostrar la version para poder confirmarla
        'Version desde AssemblyInfo y los datos de compilacion
        Using VersionInfo As New GetVersionInfo(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)
            Me.textBoxVersion.Text = VersionInfo.GetVersionFechaCompilacion
        End Using

        Dim cadenaTextoBarraCopyRight As String = String.Empty
        Using obj As New StatusBarTextoCopyrightCQS
            obj.ExecuteTrabajo()
            ' The text is copied to a local before the Using block disposes the object.
            cadenaTextoBarraCopyRight = obj.GetTextoCopyright
        End Using
        Me.textBoxCopyRight.Text = cadenaTextoBarraCopyRight

        Me.textBoxDescripcion.Text = TextoDescripcionAplicacion.GetDescripcionSencilla()
        'Estado de la imagen del Autor
        AccionCargaImagen()


    End Sub

    Private Sub LeerDatosVentanaDeIni()
        Dim nombreFicheroSinExtension As String
        Dim seccion As String
        'Para poder colocar el fichero de inicializacion en la misma ruta que el ejecutable
        'Asi no hay problemas con los usuarios que pueden no tener derechos en Windows

        Try
            ' Module.Name is the file name of the module that holds this code, for example
            ' "App.dll" gives the file name "App".
            nombreFicheroSinExtension = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            ' The section is the class name, so each window keeps its own section in a file shared
            ' by the whole module.
            seccion = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
            Using iniFile As IIniFile = New IniFileXml(nombreFicheroSinExtension)
                ' A stored Left of zero or less, for example a window saved on a monitor to the
                ' left of the primary one, keeps the default position instead.
                If iniFile.GetDouble(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
                    ' The XAML sets WindowStartupLocation to CenterScreen, so the saved Left and
                    ' Top take effect only if that attribute is changed.
                    If Me.WindowStartupLocation <> Windows.WindowStartupLocation.CenterScreen Then
                        Me.Left = iniFile.GetDouble(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Me.Top = iniFile.GetDouble(seccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                End If
                'Recuperar el Ancho y Alto, incluso si esta minimizada
                Me.Width = iniFile.GetDouble(seccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Me.Height = iniFile.GetDouble(seccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)

                Me.Topmost = iniFile.GetBoolean(seccion, CADENA_WIN_TOP_MOST, False)
                'Repintado de la ventana en 1º lugar dentro del Zorder
                Me.WindowState = CType(iniFile.GetInt32(seccion, CADENA_WIN_WINDOW_STATE, Windows.WindowState.Normal), Windows.WindowState)
                'Visibilidad de la ventana
                Me.Visibility = CType(iniFile.GetInt32(seccion, CADENA_WIN_WINDOW_VISIBILITY, Windows.Visibility.Visible), Windows.Visibility)
            End Using

        Catch ex As Exception
            ' The log text is written and then rethrown as the message of the new exception, so an
            ' unreadable settings file stops the Initialized handler and the window does not open.
            Dim log As String

            'Usar la clase StringWriter y enviar la salida al 'Output' y al fichero de logs
            Using sw As New IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", Date.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                ' GetCurrentMethod here names this method, not the event handler that called it.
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
                log = sw.ToString
            End Using
            'Probar a escribir en el log de errores
            Using LogAplicacion As New Dll_Infraestructura2024.Util.Log.LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
                LogAplicacion.WriteEntryError(log)
            End Using

            'Relanzamos la excepción envuelta, no podemos hacer nada aqui
            Throw New InvalidOperationException(log, ex)

        End Try

    End Sub

    Private Sub GuardarDatosVentanaEnIni()
        'Nombre de la sección con el nombre de la clase para que quede único
        Dim seccion As String
        Dim nombreFicheroSinExtension As String
        Dim estadoVentana As Integer
        Dim WindowsVisibilityInt32 As Integer

        'Para poder colocar el fichero de inicializacion en la misma ruta que el ejecutable
        'Asi no hay problemas con los usuarios que pueden no tener derechos en Windows
        Try
            nombreFicheroSinExtension = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            seccion = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
            Using iniFile As IIniFile = New IniFileXml(nombreFicheroSinExtension)
                ' Only in the Normal state do Left, Top, Width and Height hold the normal bounds;
                ' when minimized or maximized they are taken from RestoreBounds instead.
                If Me.WindowState = Windows.WindowState.Normal Then
                    'Permitimos guardar las medidas cuando WindowState = 0)
                    iniFile.WriteValue(seccion, CADENA_WIN_LEFT, Me.Left)
                    iniFile.WriteValue(seccion, CADENA_WIN_TOP, Me.Top)
                    iniFile.WriteValue(seccion, CADENA_WIN_WIDTH, Me.Width)
                    iniFile.WriteValue(seccion, CADENA_WIN_HEIGHT, Me.Height)
                Else
                    'Permitimos guardar las medidas mientras WindowState = 2
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
                        ' RestoreBounds is Rect.Empty when there are no restore bounds, and
                        ' Rect.Empty has Left and Top at positive infinity, so the default is
                        ' stored instead of an infinite coordinate.
                        iniFile.WriteValue(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        iniFile.WriteValue(seccion, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
                        iniFile.WriteValue(seccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        iniFile.WriteValue(seccion, CADENA_WIN_TOP, Me.RestoreBounds.Top)
                    End If

                    ' In Rect.Empty, Width and Height are negative infinity, which is why both
                    ' infinities are tested.
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
                        iniFile.WriteValue(seccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        iniFile.WriteValue(seccion, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
                        iniFile.WriteValue(seccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        iniFile.WriteValue(seccion, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
                    End If

                End If
                ' Topmost is saved in every window state, not only in Normal.
                iniFile.WriteValue(seccion, CADENA_WIN_TOP_MOST, Me.Topmost)
                'Repintado de la ventana en 1º lugar dentro del Zorder
                estadoVentana = CInt(Me.WindowState)
                ' A window closed while minimized is saved as Minimized and opens minimized next
                ' time.
                iniFile.WriteValue(seccion, CADENA_WIN_WINDOW_STATE, estadoVentana)
                'Visibilidad de la ventana
                WindowsVisibilityInt32 = CInt(Me.Visibility)
                iniFile.WriteValue(seccion, CADENA_WIN_WINDOW_VISIBILITY, WindowsVisibilityInt32)
                'Escribir al disco
                iniFile.Flush()
            End Using

        Catch ex As Exception
            Dim log As String

            'Usar la clase StringWriter y enviar la salida al 'Output' y al fichero de logs
            Using sw As New System.IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", Date.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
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
                log = sw.ToString
            End Using
            'Probar a escribir en el log de errores
            Using LogAplicacion As New Dll_Infraestructura2024.Util.Log.LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
                LogAplicacion.WriteEntryError(log)
            End Using

            'Relanzamos la excepción envuelta, no podemos hacer nada aqui
            Throw New InvalidOperationException(log, ex)

        End Try


    End Sub

    Private Sub CloseCommandBinding_Executed(sender As Object, e As Windows.Input.ExecutedRoutedEventArgs)
        AccionCerrarVentana()

    End Sub

    Private Sub CloseCommandBinding_CanExecute(sender As Object, e As Windows.Input.CanExecuteRoutedEventArgs)
        'Se activa siempre, independientemente de lo que haya podido pasar antes
        e.CanExecute = True

    End Sub

    Private Sub AccionCerrarVentana()
        'Cerramos la ventana de Help/Acerca de
        Me.Close()

    End Sub

    Private Sub Window_MouseDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        'Move Window around
        If e.ChangedButton = Windows.Input.MouseButton.Left Then Me.DragMove()
    End Sub

    ''' <summary>
    ''' A right click anywhere in the window closes it.
    ''' </summary>
    Private Sub Window_MouseRightButtonDown(sender As Object, e As Windows.Input.MouseButtonEventArgs)
        'Permitimos que se cierre la ventana ( 2 de Octubre de 2015)
        AccionCerrarVentana()
    End Sub

    Private Sub AccionCargaImagen()
        'Confirmar que en el DesignTime que esta en self("xxxx.jpg")
        'Mejor pasar el nombre
        Dim nombreCompletoImagen As String
        nombreCompletoImagen = "2021-07-20_02-reducida.jpg"
        Using ObjetoAcceso As New Dll_Infraestructura2024.Util.Ensamblado.GeneradorNombreCompletoEnCarpetaRecursos2024(nombreCompletoImagen)
            ObjetoAcceso.ExecuteTrabajo()
            ' Nuevo 2024 lo confirmamos
            If IO.File.Exists(ObjetoAcceso.ValorSalidaNombreCompletoFicheroString) Then
                'Mostrar la imagen del NET correcta
                ImageYoElProgramadorCarnet.Source = Dll_Infraestructura2024.Util.Converter.FileInfoToBitmapImageConverter.ConvertFileInfoToBitmapImage(ObjetoAcceso.ValorSalidaNombreCompletoFicheroString)
            End If


        End Using
    End Sub

    Private Sub HiperlinkDescripcionAmpliada_Click(sender As Object, e As RoutedEventArgs)
        Dim ventanaAyuda As New WindowAyudaContenidos
        ' With this window as Owner, the help window stays above it and this window accepts no
        ' input until the help window closes.
        ventanaAyuda.Owner = Me
        ventanaAyuda.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        'Activar la ayuda en modo MODAL dentro del ambito de la ventana propietaria
        'Que no se pueda tocar nada de lo anterior hasta que se cierre
        'la ventana de preguntas.
        ventanaAyuda.ShowDialog()
        ventanaAyuda.Close()

    End Sub

    Private Sub HiperlinkHacerSugerencia_Click(sender As Object, e As RoutedEventArgs)
        ' The suggestion link and the bug link both use this handler.
        WpfLanzarCorreoInformarDeUnBug.InformarDeUnBug()

    End Sub


    Private Sub ButtonImagenAutor_Click(sender As Object, e As RoutedEventArgs)
        'Ejecutar la ventana con la foto del autor
        Dim ventanaImagen As New WindowMuestraFotoJalvavel

        ventanaImagen.ShowDialog()

    End Sub

End Class
