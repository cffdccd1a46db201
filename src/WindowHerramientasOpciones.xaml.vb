' A WPF window that keeps its position, size, topmost flag, state and visibility between runs in a
' settings store opened through IniFileXml. The store's file is named after the module and the
' section after this class. Initialization reads the stored values and every close writes them
' back. Both steps build a formatted error report on failure, log it and rethrow it wrapped in an
' InvalidOperationException. The close command, a right-click or a normal close all end in the
' same save, and a left-button press drags the window.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log


''' <summary>
''' Create date:        2021.09.21
''' Last update date:   2021.09.21
''' Lest update date:   2022.01.29
''' Last update date:   2024.11.24
''' </summary>
Partial Public Class WindowHerramientasOpciones
    Inherits Window

    ''' <summary>
    ''' Keys shared by the read and write methods; renaming one orphans values already stored under
    ''' the old name.
    ''' </summary>
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"
    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"

    ''' <summary>
    ''' Fallbacks passed to the getters when reading, and written instead of infinite RestoreBounds
    ''' values when saving.
    ''' </summary>
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 460
    Private Const VALOR_WIN_HEIGHT As Integer = 460


    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Evento que controla la correcta inicilización del formularío
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Argumento del evento</param>
    Private Sub MainWindow_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        ' Fields are set up first (the method is currently empty), then stored geometry is applied
        ' while still in Initialized, before the window is first shown.
        InicializacionCamposFormulario()

        LeerDatosVentanaDeIni()

    End Sub

    ''' <summary>
    ''' Evento que controla el comportamiento al intentar cerrar el formulario
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Argumento del evento</param>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles Me.Closing


        ' Saving runs on every Closing event; an exception thrown by the save propagates out of
        ' this handler.
        GuardarDatosVentanaEnIni()


    End Sub

    ''' <summary>
    ''' Establece los valores iniciales de la interface relacionados con los datos
    ''' </summary>
    Private Sub InicializacionCamposFormulario()

    End Sub
    ''' <summary>
    ''' Recupera del fichero de configuración las caracteristicas de visualización
    ''' del formulario
    ''' </summary>
    Private Sub LeerDatosVentanaDeIni()

        Try

            ' For a module named "App.exe" the store name is "App"; the section is this class's
            ' name, and the save method derives both the same way so they match.
            Dim nombreFicheroSinExtension As String = System.IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod.Module.Name)
            Dim nombreSeccion As String = MethodBase.GetCurrentMethod.DeclaringType.Name

            ' Using disposes the store on exit, including when a getter throws.
            Using _Ini As IIniFile = New IniFileXml(nombreFicheroSinExtension)

                'Hay que componer
                If _Ini.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
                    ' Left and Top are applied only when the stored Left is above 0 and the window
                    ' is not centered; a stored Left of -1200, for a monitor to the left, is
                    ' skipped and the XAML position kept.
                    If Me.WindowStartupLocation <> Windows.WindowStartupLocation.CenterScreen Then
                        Me.Left = _Ini.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Me.Top = _Ini.GetDouble(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                End If
                ' Size is applied unconditionally, giving 460 by 460 when the fallbacks are used.
                Me.Width = _Ini.GetDouble(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Me.Height = _Ini.GetDouble(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                Me.Topmost = _Ini.GetBoolean(nombreSeccion, CADENA_WIN_TOP_MOST, False)

                'Estado de la ventana
                Me.WindowState = _Ini.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_STATE, WindowState.Normal)

                'Visibilidad
                Me.Visibility = _Ini.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, Visibility.Visible)


            End Using

        Catch ex As Exception
            ' Builds a multi-line report: separator, local time, module, class and method, a
            ' description, the exception type and message, then an end marker.
            Dim mensaje_Excepcion As String
            Using _SW As New StringWriter(CultureInfo.CurrentCulture)

                _SW.WriteLine("----")
                _SW.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))

                ' GetCurrentMethod is called inside this method, so the report names this method
                ' and not the caller.
                _SW.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod.Module.Name, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name)
                _SW.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")

                _SW.WriteLine("----")

                _SW.WriteLine("Mensaje de error del sistema:")
                ' Defensive checks so the report is still produced if the exception or its type is
                ' Nothing.
                If ex Is Nothing Then
                    ' Error inesperado, la excepción no debería ser Null.
                    _SW.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        ' Error inesperado, el elemento [Type] de la instancia no debería ser Null.
                        _SW.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        _SW.WriteLine("GetType: [{0}]", ex.GetType.ToString())
                    End If

                    _SW.WriteLine("Message: [{0}]", ex.Message)

                End If
                _SW.WriteLine("/ Eof")

                _SW.Flush()

                mensaje_Excepcion = _SW.ToString

            End Using

            ' Logs under the module name and passes the assembly full name as an extra argument,
            ' which the save path does not pass.
            Using appLog As New LogAplicacion2020(MethodBase.GetCurrentMethod.Module.Name)
                appLog.WriteEntryError(mensaje_Excepcion, Global.System.Reflection.MethodBase.GetCurrentMethod.Module.Assembly.FullName)
            End Using

            ' The original exception becomes InnerException, so the Initialized handler sees the
            ' failure.
            Throw New InvalidOperationException(mensaje_Excepcion, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Almacena las carectísticas de visualización actuales de este formualrio
    ''' para volver a cargarse en una próxiar ejecución
    ''' </summary>
    Private Sub GuardarDatosVentanaEnIni()

        Try

            Dim nombreFicheroSinExtension As String = System.IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod.Module.Name)
            Dim nombreSeccion As String = MethodBase.GetCurrentMethod.DeclaringType.Name


            Using _Ini As IIniFile = New IniFileXml(nombreFicheroSinExtension)

                'Hay que descomponer
                If Me.WindowState = WindowState.Normal Then
                    ' In Normal state the live Left, Top, Width and Height are the real
                    ' normal-state bounds.
                    _Ini.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Me.Left)
                    _Ini.WriteValue(nombreSeccion, CADENA_WIN_TOP, Me.Top)
                    _Ini.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Me.Width)
                    _Ini.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Me.Height)
                Else
                    ' When minimized or maximized, RestoreBounds holds the normal bounds, but it
                    ' can be Rect.Empty, whose X and Y are +Infinity and whose sizes are
                    ' -Infinity. A window opened maximized and never restored therefore saves 20,
                    ' 20, 460, 460.
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_TOP, Me.RestoreBounds.Top)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        _Ini.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
                    End If
                End If

                _Ini.WriteValue(nombreSeccion, CADENA_WIN_TOP_MOST, Me.Topmost)

                ' Estado de la ventana
                Dim estadoVentana As Integer = Me.WindowState
                ' Stored as an integer so GetInt32 can read it back; Maximized is saved as 2.
                _Ini.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_STATE, estadoVentana)

                ' Visibilitat
                Dim visibilidadVentana As Integer = Me.Visibility
                ' Visible is saved as 0, the value the read method restores.
                _Ini.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, visibilidadVentana)

                ' Flush writes the changes before the store is disposed.
                _Ini.Flush()

            End Using

        Catch ex As Exception

            ' Same report format as the read method, with a write-specific description.
            Dim mensaje_Excepcion As String
            Using _SW As New StringWriter(CultureInfo.CurrentCulture)

                _SW.WriteLine("----")
                _SW.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))

                _SW.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod.Module.Name, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name)
                _SW.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")

                _SW.WriteLine("----")

                _SW.WriteLine("Mensaje de error del sistema:")
                If ex Is Nothing Then
                    ' Error inesperado, la excepción no debería ser Null.
                    _SW.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        ' Error inesperado, el elemento [Type] de la instancia no debería ser Null.
                        _SW.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        _SW.WriteLine("GetType: [{0}]", ex.GetType.ToString())
                    End If

                    _SW.WriteLine("Message: [{0}]", ex.Message)

                End If
                _SW.WriteLine("/ Eof")

                _SW.Flush()

                mensaje_Excepcion = _SW.ToString

            End Using

            Using appLog As New LogAplicacion2020(MethodBase.GetCurrentMethod.Module.Name)
                ' Only the message is logged here, without the assembly name.
                appLog.WriteEntryError(mensaje_Excepcion)
            End Using

            ' Rethrown from the Closing path, so the exception reaches whatever triggered the
            ' close.
            Throw New InvalidOperationException(mensaje_Excepcion, ex)
        End Try


    End Sub

    ''' <summary>
    ''' Routes the close command to the shared close action, so the save in Closing still runs.
    ''' </summary>
    Private Sub CloseCommandBinding_Executed(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)

        AccionCerrarVentana()

    End Sub

    Private Sub CloseCommandBinding_CanExecute(ByVal sender As Object, ByVal e As CanExecuteRoutedEventArgs)

        ' Closing is always allowed, so any control bound to the command stays enabled.
        e.CanExecute = True

    End Sub


    Private Sub AccionCerrarVentana()

        ' Close raises Closing, which saves the settings.
        Me.Close()

    End Sub

    Private Sub Window_MouseDown(sender As Object, e As MouseButtonEventArgs)

        ' Begin dragging the window
        If e.ChangedButton = MouseButton.Left Then
            ' DragMove throws unless the left button is down, so it is only called for that
            ' button.
            Me.DragMove()
        End If

    End Sub

    Private Sub Window_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs)

        ' Right-clicking anywhere on the window closes it through the same path, saving its
        ' settings.
        Call AccionCerrarVentana()

    End Sub

End Class
