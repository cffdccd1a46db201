' Shows a single picture in a borderless window that remembers its placement between runs. When
' the window initializes, it loads the picture and then restores position, size, topmost flag,
' state and visibility from a settings file named after the module. When it closes, it writes the
' same values back under the same section and keys, so the read and write methods must stay in
' step. A command or a right-click closes the window, a left-button press drags it, and a
' double-click asks a command object to open a web address. Settings failures are logged and
' rethrown as InvalidOperationException.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Dll_Infraestructura2024.Util.Command
Imports Dll_Infraestructura2024.Util.Converter
Imports Dll_Infraestructura2024.Util.Ensamblado
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log

Partial Public Class WindowMuestraFotoJalvavel
    ''' <summary>
    ''' Key names inside the class's section of the settings file; renaming one makes previously
    ''' saved values unreadable under the new key.
    ''' </summary>
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"

    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    ''' <summary>
    ''' The stored key text differs from the property name, so keep it as is to keep reading files
    ''' already written with it.
    ''' </summary>
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"

    ''' <summary>
    ''' Fallback geometry in WPF device-independent units, passed alongside each read and written on
    ''' save whenever the restore bounds are infinite.
    ''' </summary>
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 460
    Private Const VALOR_WIN_HEIGHT As Integer = 460

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The image is loaded before the settings are applied, and all of this runs before the window
    ''' is first shown, so restored size and state take effect without a visible jump.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        'Inicializar campos formulario
        InicializacionCamposFormulario()
        'Leer de Ini, datos de la ventana 
        LeerDatosVentanaDeIni()

    End Sub
    ''' <summary>
    ''' Runs on every close, including closes from AccionCerrarVentana, so each path out of the
    ''' window saves its placement; a save failure is rethrown from here.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        'Guardar datos en Ini 
        GuardarDatosVentanaEnIni()

    End Sub

    Private Sub InicializacionCamposFormulario()
        AccionCargaImagen()
    End Sub

    Private Sub LeerDatosVentanaDeIni()
        Try
            ' The module name without its extension names the settings file, and the class name is
            ' the section, so for a module "Visor.exe" values go under "Visor" in section
            ' "WindowMuestraFotoJalvavel".
            Dim nombreModuloActual As String = IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
            Dim nombreClase As String = MethodBase.GetCurrentMethod().DeclaringType.Name

            Using file As IIniFile = New IniFileXml(nombreModuloActual)
                '
                If file.GetDouble(nombreClase, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
                    'Cuando se realice un restablecer, de la ventana de ubicaciones, las ventanas se recolocan por el centro 
                    If WindowStartupLocation <> WindowStartupLocation.CenterScreen Then
                        Left = file.GetDouble(nombreClase, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Top = file.GetDouble(nombreClase, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                End If
                ' Width and Height are restored regardless of the Left test or the startup
                ' location.
                Width = file.GetDouble(nombreClase, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Height = file.GetDouble(nombreClase, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)

                Topmost = file.GetBoolean(nombreClase, CADENA_WIN_TOP_MOST, False)
                ' State and visibility are stored as their integer enum values, so a stored 2
                ' restores Maximized for WindowState and Collapsed for Visibility.
                WindowState = CType(file.GetInt32(nombreClase, CADENA_WIN_WINDOW_STATE, WindowState.Normal), WindowState)

                Visibility = CType(file.GetInt32(nombreClase, CADENA_WIN_WINDOW_VISIBILITY, Visibility.Visible), Visibility)
            End Using
        Catch ex As Exception

            Dim mensaje As String
            Using writer As New StringWriter(CultureInfo.CurrentCulture)
                writer.WriteLine("----")
                ' The label is left-aligned in a 16-character column, and the "F" pattern gives
                ' the full date and long time in the current culture.
                writer.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
                writer.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod.Name)
                writer.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")
                writer.WriteLine("----")
                writer.WriteLine("Mensaje de error del sistema:")
                If ex Is Nothing Then
                    writer.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    Dim errorType As Type = ex.GetType()
                    If errorType Is Nothing Then
                        writer.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        writer.WriteLine("GetType: [{0}]", errorType.ToString())
                    End If
                    writer.WriteLine("Message: [{0}]", ex.Message)
                End If
                writer.WriteLine("/ Eof")
                writer.Flush()
                mensaje = writer.ToString()
            End Using

            'Guardamos el error en LOG del sistema
            Using logs As New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
                logs.WriteEntryError(mensaje)
            End Using

            ' Wrapping keeps the original exception as InnerException, while the message carries
            ' the same text written to the log.
            Throw New InvalidOperationException(mensaje, ex)
        End Try

    End Sub

    Private Sub GuardarDatosVentanaEnIni()
        Try
            Dim nombreModuloActual As String = IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
            Dim nombreClase As String = MethodBase.GetCurrentMethod().DeclaringType.Name

            Using file As IIniFile = New IniFileXml(nombreModuloActual)
                'Margenes ventana 
                If WindowState = WindowState.Normal Then
                    file.WriteValue(nombreClase, CADENA_WIN_LEFT, Left)
                    file.WriteValue(nombreClase, CADENA_WIN_TOP, Top)
                    file.WriteValue(nombreClase, CADENA_WIN_WIDTH, Width)
                    file.WriteValue(nombreClase, CADENA_WIN_HEIGHT, Height)
                Else
                    ' RestoreBounds is Rect.Empty when no restore rectangle exists, and that
                    ' rectangle's X and Y are +Infinity while its Width and Height are -Infinity,
                    ' so each side falls back to its VALOR_ constant rather than writing an
                    ' infinity.
                    If Double.IsPositiveInfinity(RestoreBounds.Left) OrElse Double.IsNegativeInfinity(RestoreBounds.Left) Then
                        file.WriteValue(nombreClase, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        file.WriteValue(nombreClase, CADENA_WIN_LEFT, RestoreBounds.Left)
                    End If

                    If Double.IsPositiveInfinity(RestoreBounds.Top) OrElse Double.IsNegativeInfinity(RestoreBounds.Top) Then
                        file.WriteValue(nombreClase, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        file.WriteValue(nombreClase, CADENA_WIN_TOP, RestoreBounds.Top)
                    End If

                    If Double.IsPositiveInfinity(RestoreBounds.Width) OrElse Double.IsNegativeInfinity(RestoreBounds.Width) Then
                        file.WriteValue(nombreClase, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        file.WriteValue(nombreClase, CADENA_WIN_WIDTH, RestoreBounds.Width)
                    End If

                    If Double.IsPositiveInfinity(RestoreBounds.Height) OrElse Double.IsNegativeInfinity(RestoreBounds.Height) Then
                        file.WriteValue(nombreClase, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        file.WriteValue(nombreClase, CADENA_WIN_HEIGHT, RestoreBounds.Height)
                    End If
                End If

                'TopMost
                file.WriteValue(nombreClase, CADENA_WIN_TOP_MOST, Topmost)

                'WindowState
                Dim ventanaEstado As Integer = CInt(WindowState)
                ' State is written even when the bounds came from RestoreBounds, so a window
                ' closed maximized with restore bounds 100,50,600x400 saves those bounds plus
                ' state 2 and reopens maximized over them.
                file.WriteValue(nombreClase, CADENA_WIN_WINDOW_STATE, ventanaEstado)

                Dim ventanaVisibilidad As Integer = CInt(Visibility)
                file.WriteValue(nombreClase, CADENA_WIN_WINDOW_VISIBILITY, ventanaVisibilidad)

                ' Flushing inside the Using block writes the values out before the file object is
                ' disposed.
                file.Flush()
            End Using
        Catch ex As Exception

            Dim mensaje As String
            Using writer As New StringWriter(CultureInfo.CurrentCulture)
                writer.WriteLine("----")
                writer.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
                writer.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod.Name)
                writer.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")
                writer.WriteLine("----")
                writer.WriteLine("Mensaje de error del sistema:")
                If ex Is Nothing Then
                    writer.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    Dim errorType As Type = ex.GetType()
                    If errorType Is Nothing Then
                        writer.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        writer.WriteLine("GetType: [{0}]", errorType.ToString())
                    End If
                    writer.WriteLine("Message: [{0}]", ex.Message)
                End If
                writer.WriteLine("/ Eof")
                writer.Flush()
                mensaje = writer.ToString()
            End Using

            'Guardamos el error en LOG del sistema
            Using logs As New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
                logs.WriteEntryError(mensaje)
            End Using

            Throw New InvalidOperationException(mensaje, ex)
        End Try
    End Sub

  
    ''' <summary>
    ''' The generator turns the bare file name into a full path in the resources folder; the Source
    ''' is set only when that path exists, so a missing file leaves the image empty without raising
    ''' an error.
    ''' </summary>
    Private Sub AccionCargaImagen()
        Dim nombreFichero As String = "2021-07-20_02-reducida.jpg"
        Using obj As New GeneradorNombreCompletoEnCarpetaRecursos2024(nombreFichero)
            obj.ExecuteTrabajo()
            If File.Exists(obj.ValorSalidaNombreCompletoFicheroString) Then
                ImageYoElProgramadorAmpliado.Source = FileInfoToBitmapImageConverter.ConvertFileInfoToBitmapImage(obj.ValorSalidaNombreCompletoFicheroString)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Close raises Closing, so every caller of this method also triggers GuardarDatosVentanaEnIni.
    ''' </summary>
    Private Sub AccionCerrarVentana()
        'Cerramos la ventana 
        Me.Close()
    End Sub

    Private Sub CloseCommandBinding_Executed(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        AccionCerrarVentana()
        ' Marking the command handled stops it routing further once the window has closed.
        e.Handled = True
    End Sub

    Private Sub Window_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A right-click anywhere on the window closes it through the same path as the close
        ' command.
        AccionCerrarVentana()
        e.Handled = True
    End Sub

    Private Sub Window_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' DragMove drags the borderless window while the left button stays pressed, and throws
        ' for any other button.
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then Me.DragMove()
        e.Handled = True
    End Sub

    Private Sub Window_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Try
            Using miWebjm As New InternetProcessStartUrlCommnad
                miWebjm.Execute("www.autor-web.example")
                ' Failure comes back through ResultadoOperacion rather than as an exception, so
                ' its error content is logged explicitly here.
                If miWebjm.ResultadoOperacion.IsValid = False Then
                    Using logs As New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
                        logs.WriteEntryError(miWebjm.ResultadoOperacion.ErrorContent.ToString())
                    End Using
                End If
            End Using

        Catch ex As Exception

        End Try
        e.Handled = True
    End Sub


End Class
