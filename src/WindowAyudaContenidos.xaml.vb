' A WPF help window that shows the application's description text and keeps its placement between
' runs in an XML-backed INI store. When it initializes, it fills the text box and then reads
' position, size, topmost flag, window state, visibility and font slider value. When it closes, it
' writes the same keys back, so reading and saving must agree on section and key names. The store
' name comes from the running module's file name without extension, and the section from the
' declaring type's name. Read or write failures are formatted, logged and rethrown as
' InvalidOperationException.
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Lógica de interacción para WindowAyudaContenidos.xaml
''' </summary>
Partial Public Class WindowAyudaContenidos


    '#################################################################################################################################
    '                                                                                                                                 #
    '                                                   S E C C I O N E S   D E   C O D I G O                                         #
    '                                                                                                                                 #
    '#################################################################################################################################

#Region "1.0.- Declaraciones"

    ''' <summary>
    ''' Key names inside the section; the read and save methods share them, so renaming one makes
    ''' the previously saved value unreachable and the default is used instead.
    ''' </summary>
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"
    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"
    Private Const CADENA_WIN_WINDOW_TAMAÑOFUENTE As String = "SliderFontSize"
    ''' <summary>
    ''' Defaults used when a key is missing on read, and on save when a RestoreBounds coordinate is
    ''' infinite.
    ''' </summary>
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 460
    Private Const VALOR_WIN_HEIGHT As Integer = 460

#End Region

#Region "2.0.- Constructor de la clase"


#End Region

#Region "3.0.- Eventos de la clase"

    ''' <summary>
    ''' Al acabar de cargar la ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' The text is set before the stored settings are read, so the description is already in
        ' place if the read then throws.
        InicializacionCamposFormulario()
        LeerDatosVentanaDeIni()
    End Sub

    ''' <summary>
    ''' Al cerrarse la ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Saving runs while the window still exists, so Left, Top, WindowState and RestoreBounds
        ' still describe the live window; an exception from the save propagates out of this
        ' handler.
        GuardarDatosVentanaEnIni()
    End Sub

    Private Sub InicializacionCamposFormulario()
        ' Same source as the GenerarTextoContenidos property, so both always show the same text.
        textBoxContenidos.Text = Util.Menus.TextoDescripcionAplicacion.GetDescripcion()
    End Sub

    ''' <summary>
    ''' Leemos el fichero INI e intentamos situar la ventana en el sitio adecuado
    ''' </summary>
    Private Sub LeerDatosVentanaDeIni()
        Try

            Dim nombre As String
            Dim seccion As String

            ' For example, a module named "MiApp.exe" gives the store name "MiApp", and the
            ' section is "WindowAyudaContenidos".
            nombre = Path.GetFileNameWithoutExtension(Reflection.MethodBase.GetCurrentMethod().Module.Name)
            seccion = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            ' The store is disposed when the Using block ends, including when a read throws.
            Using f As IIniFile = New IniFileXml(nombre)
                Dim leftval As Double
                Dim windowsstateval As Integer
                Dim windowsvisibilityval As Integer
                Dim tamañofuentesliderval As Integer

                ' The saved position is applied only
                ' when Left is greater than 0, so a saved Left of 0 or less (for example, a
                ' monitor to the left of the primary one) keeps the default placement. A
                ' missing key gives 20, so the position is applied.
                leftval = f.GetDouble(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                If (leftval > 0) Then
                    ' When startup is CenterScreen, the saved Left and Top are ignored, but the
                    ' saved size, state and other values are still applied below.
                    If Me.WindowStartupLocation <> WindowStartupLocation.CenterScreen Then
                        Me.Left = f.GetDouble(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Me.Top = f.GetDouble(seccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                End If

                ' Width and Height are applied whatever the startup location is, defaulting to 460
                ' by 460 on a first run.
                Me.Width = f.GetDouble(seccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Me.Height = f.GetDouble(seccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                Me.Topmost = f.GetBoolean(seccion, CADENA_WIN_TOP_MOST, False)
                ' State is stored as the enum's integer value written by the save method; the
                ' default is Normal.
                windowsstateval = f.GetInt32(seccion, CADENA_WIN_WINDOW_STATE, WindowState.Normal)
                Me.WindowState = CType(windowsstateval, WindowState)
                ' Visibility is restored as saved, so a stored Hidden or Collapsed value opens the
                ' window not visible.
                windowsvisibilityval = f.GetInt32(seccion, CADENA_WIN_WINDOW_VISIBILITY, Visibility.Visible)
                Me.Visibility = CType(windowsvisibilityval, Visibility)

                ' The saved slider value is a rounded integer; 10 is used when the key is absent.
                tamañofuentesliderval = f.GetInt32(seccion, CADENA_WIN_WINDOW_TAMAÑOFUENTE, 10)
                sliderFontSize.Value = tamañofuentesliderval

            End Using

        Catch ex As Exception

            'Tratamiento de excepciones
            Dim stexception As String
            ' Builds a multi-line report: separator, local time, module > type > method, a
            ' description of the failed step, then the exception type and message.
            Using sw As New StringWriter(CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
                ' Inside the Catch, GetCurrentMethod still refers to LeerDatosVentanaDeIni, so the
                ' report names this method.
                sw.WriteLine("ERROR {0} > {1} > {2}", Reflection.MethodBase.GetCurrentMethod().Module.Name, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name)
                sw.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")
                sw.WriteLine("----")
                sw.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sw.WriteLine("GetType: [{0}]", ex.GetType().ToString())
                    End If
                    sw.WriteLine("Message: [{0}]", ex.Message)
                End If

                sw.WriteLine("/ Eof")
                sw.Flush()
                stexception = sw.ToString()
            End Using

            'Escribir excepcion
            Using log As New LogAplicacion2020(Reflection.MethodBase.GetCurrentMethod().Module.Name)
                log.WriteEntryError(stexception)
            End Using

            ' The report becomes the new message and the original exception is kept as
            ' InnerException; it surfaces from the Initialized handler.
            Throw New InvalidOperationException(stexception, ex)

        End Try

    End Sub


    ''' <summary>
    ''' Guardamos los datos de posición de la ventana en el fichero INI
    ''' </summary>
    Private Sub GuardarDatosVentanaEnIni()
        Try
            Dim nombre As String
            Dim seccion As String

            nombre = Path.GetFileNameWithoutExtension(Reflection.MethodBase.GetCurrentMethod().Module.Name)
            seccion = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name

            Using f As IIniFile = New IniFileXml(nombre)
                ' In the Normal state the live bounds are saved; when maximized or minimized,
                ' RestoreBounds holds the normal-state rectangle, so restoring after reopening
                ' returns to the earlier size.
                If Me.WindowState = WindowState.Normal Then
                    f.WriteValue(seccion, CADENA_WIN_LEFT, Me.Left)
                    f.WriteValue(seccion, CADENA_WIN_TOP, Me.Top)
                    f.WriteValue(seccion, CADENA_WIN_WIDTH, Me.Width)
                    f.WriteValue(seccion, CADENA_WIN_HEIGHT, Me.Height)
                Else

                    ' RestoreBounds can hold infinite values (an empty rectangle has infinite
                    ' Left, Top, Width and Height), and these are replaced by the defaults so the
                    ' read method never gets an infinite position or size.
                    If (Double.IsPositiveInfinity(RestoreBounds.Left) OrElse Double.IsNegativeInfinity(RestoreBounds.Left)) Then
                        f.WriteValue(seccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        f.WriteValue(seccion, CADENA_WIN_LEFT, RestoreBounds.Left)
                    End If

                    If (Double.IsPositiveInfinity(RestoreBounds.Top) OrElse Double.IsNegativeInfinity(RestoreBounds.Top)) Then
                        f.WriteValue(seccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        f.WriteValue(seccion, CADENA_WIN_TOP, RestoreBounds.Top)
                    End If

                    If (Double.IsPositiveInfinity(RestoreBounds.Width) OrElse Double.IsNegativeInfinity(RestoreBounds.Width)) Then
                        f.WriteValue(seccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        f.WriteValue(seccion, CADENA_WIN_WIDTH, RestoreBounds.Width)
                    End If

                    If (Double.IsPositiveInfinity(RestoreBounds.Height) OrElse Double.IsNegativeInfinity(RestoreBounds.Height)) Then
                        f.WriteValue(seccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        f.WriteValue(seccion, CADENA_WIN_HEIGHT, RestoreBounds.Height)
                    End If

                End If

                ' Topmost, state, visibility and font size are saved in every state; a window
                ' closed while maximized reopens maximized.
                f.WriteValue(seccion, CADENA_WIN_TOP_MOST, Me.Topmost)

                Dim windowsstateval As Integer
                windowsstateval = CType(Me.WindowState, Integer)
                f.WriteValue(seccion, CADENA_WIN_WINDOW_STATE, windowsstateval)

                Dim windowsvisibilityval As Integer
                windowsvisibilityval = CType(Me.Visibility, Integer)
                f.WriteValue(seccion, CADENA_WIN_WINDOW_VISIBILITY, windowsvisibilityval)

                Dim tamañofuentesliderval As Integer
                ' The slider value is a Double and is rounded to the nearest integer with
                ' Math.Round's default to-even rule: 12.5 becomes 12 and 13.5 becomes 14.
                tamañofuentesliderval = CInt(Math.Round(sliderFontSize.Value, 0))
                f.WriteValue(seccion, CADENA_WIN_WINDOW_TAMAÑOFUENTE, tamañofuentesliderval)

                ' Flush is called explicitly before the Using block disposes the store.
                f.Flush()

            End Using

        Catch ex As Exception
            'Tratamiento de excepciones
            Dim stexception As String
            Using sw As New StringWriter(CultureInfo.CurrentCulture)
                sw.WriteLine("----")
                sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", CultureInfo.CurrentCulture))
                ' Here GetCurrentMethod names GuardarDatosVentanaEnIni, which tells this report
                ' apart from the one written on read.
                sw.WriteLine("ERROR {0} > {1} > {2}", Reflection.MethodBase.GetCurrentMethod().Module.Name, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name)
                sw.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")
                sw.WriteLine("----")
                sw.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sw.WriteLine("GetType: [{0}]", ex.GetType().ToString())
                    End If
                    sw.WriteLine("Message: [{0}]", ex.Message)
                End If

                sw.WriteLine("/ Eof")
                sw.Flush()
                stexception = sw.ToString()
            End Using

            'Escribir excepcion
            Using log As New LogAplicacion2020(Reflection.MethodBase.GetCurrentMethod().Module.Name)
                log.WriteEntryError(stexception)
            End Using

            ' Rethrown with the original as InnerException; because the caller is the Closing
            ' handler, the exception propagates from the close operation.
            Throw New InvalidOperationException(stexception, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Definicion del SuperCoamando para Cerrar la ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CloseCommandBinding_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        ' Closing through the command goes through Me.Close, so the Closing handler saves the
        ' placement.
        AccionCerrarVentana()
    End Sub

    ''' <summary>
    ''' Habilitacion del SuperCoamando para Cerrar la ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CloseCommandBinding_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        '------------------------------------------------
        'Para todas la ventanas supercomandos habilitados
        '------------------------------------------------
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Definicion del Procedimiento del SuperComando para cerrar esta ventana
    ''' </summary>
    Private Sub AccionCerrarVentana()
        ' Close raises Closing, which runs GuardarDatosVentanaEnIni; the command binding and the
        ' right-click handler both close through this method.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Para poder mover esta ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Window_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' DragMove requires the left button to be down, otherwise it throws
        ' InvalidOperationException; the check restricts dragging to left presses.
        If e.ChangedButton = MouseButton.Left Then
            Me.DragMove()
        End If
    End Sub

    ''' <summary>
    ''' Al hacer clic con el botón derecho del ratón se cierra la ventana
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Window_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs)
        ' A right click closes the window with no confirmation, and the placement is still saved
        ' through Closing.
        AccionCerrarVentana()
    End Sub


#End Region

#Region "4.0.- Propiedades de la clase"

    ''' <summary>
    ''' Texto con la descripción de las reglas de esta ventana
    ''' </summary>
    Protected Friend ReadOnly Property GenerarTextoContenidos As String
        Get
            ' The text is obtained again on every get rather than read back from the text box.
            Return Util.Menus.TextoDescripcionAplicacion.GetDescripcion()
        End Get
    End Property

#End Region

#Region "5.0.- Métodos de la clase"


#End Region

#Region "6.0.- Funciones de la clase"


#End Region

End Class
