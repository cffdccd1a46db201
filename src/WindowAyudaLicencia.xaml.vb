' A help window that shows a license text and a Creative Commons image, and keeps its position,
' size, topmost flag, state, visibility and font slider value between runs. When the window is
' initialized it fills the text box, loads the image, and then reads the saved values from an
' IniFileXml store. The store's file is named after the running module and the section after this
' class. When the window closes, the same keys are written back, so read and write must keep using
' identical key names. Closing is reached through a command binding or a right click, and every
' path runs the save. Hyperlink clicks open the link's URI through a command object and only log a
' failure. Both ini methods log a formatted error report and rethrow it as
' InvalidOperationException.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Dll_Infraestructura2024.Util.Command
Imports Dll_Infraestructura2024.Util.Converter
Imports Dll_Infraestructura2024.Util.Ensamblado
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log

Public Class WindowAyudaLicencia


#Region "constantes Iniciales para la ventana"

    ' Variables generales que se utilizan para los valores iniciales de la ventana
    Const CADENA_WIN_LEFT As String = "Left"
    ''' <summary>
    ''' Key names inside the class's ini section, shared by LeerDatosVentanaDeIni and
    ''' GuardarDatosVentanaEnIni; renaming one makes any value already saved under the old key
    ''' unreachable, so the default is used instead.
    ''' </summary>
    Const CADENA_WIN_TOP As String = "Top"
    Const CADENA_WIN_WIDTH As String = "Width"
    Const CADENA_WIN_HEIGHT As String = "Height"
    Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"

    ''' <summary>
    ''' The slider value is stored as a whole number, because the save rounds it before writing it.
    ''' </summary>
    Const CADENA_WIN_WINDOW_TAMAÑOFUENTE As String = "SliderFontSize"


    ''' <summary>
    ''' These defaults are used when a key is missing on read, and on save when RestoreBounds holds
    ''' infinities; 20/20 is the position and 460x460 the size.
    ''' </summary>
    Const VALOR_WIN_LEFT As Integer = 20
    Const VALOR_WIN_TOP As Integer = 20
    Const VALOR_WIN_WIDTH As Integer = 460
    Const VALOR_WIN_HEIGHT As Integer = 460
#End Region


#Region "Interaccion con la Ventana y los elementos graficos"

    ''' <summary>
    ''' The order matters: the controls are filled first and the ini values are applied afterwards,
    ''' so saved size, state and slider value replace whatever XAML or
    ''' InicializacionCamposFormulario set. An exception rethrown by the ini read leaves this
    ''' handler unhandled.
    ''' </summary>
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' esta suscripcion a la necesidad de realizarla a mano, es debido a que el constructor no permite la suscripcion a traves del xaml
        ' porque el generador de codigo lo hace en el constructor de la ventana después de las llamadas
        ' a los InitializeComponents 

        '  los controles graficos están Cargados
        ' asignado los valores iniciales a los controles graficos

        ' Inicializamos los campos del Formulario- Controles Graficos- Datos, etc
        InicializacionCamposFormulario()

        LeerDatosVentanaDeIni()
    End Sub

    ''' <summary>
    ''' A failure while saving is rethrown from here, so it surfaces during closing rather than
    ''' being swallowed.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' controles han sido cerrados y no son accesibles

        GuardarDatosVentanaEnIni()
    End Sub


    Private Sub InicializacionCamposFormulario()

        ' The text box receives the long license text; the shorter GetCopyRightsSencilla text is
        ' not used in this window.
        textBoxLicencia.Text = GetCopyRightsCompleto()

        ' The image is only replaced when the resource file exists, otherwise the control keeps
        ' its XAML source.
        AccionCargaImagen()

    End Sub

#End Region

#Region "ini  Leer Grabar"


    ''' <summary>
    ''' Zona de Lectura / Escritura de valores INI
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LeerDatosVentanaDeIni()

        Try
            ' The file name comes from the running module, e.g. a module "Ayuda.exe" gives
            ' "Ayuda", so every window of the same module shares one store.
            Dim nombreFicheroSinExtension As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
            ' GetCurrentMethod runs inside this class, so the section is always
            ' "WindowAyudaLicencia".
            Dim nombreSeccion As String = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name
            Using GestorIni As IIniFile = New IniFileXml(nombreFicheroSinExtension)

                ' Position is restored only when the stored Left is above zero and the window does
                ' not start centered; a saved Left of 0 or less (e.g. -1200 on a monitor to the
                ' left) skips both Left and Top.
                If GestorIni.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
                    ' en la inicializacion de la ventana si esta estableciendo posicion directamente - posiblemente no habra que tocarlo
                    If Me.WindowStartupLocation <> WindowStartupLocation.CenterScreen Then
                        Left = GestorIni.GetDouble(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Top = GestorIni.GetDouble(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If


                End If

                ' Size is applied unconditionally, falling back to 460x460 when the keys are
                ' absent.
                Width = GestorIni.GetDouble(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                Height = GestorIni.GetDouble(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                Topmost = GestorIni.GetBoolean(nombreSeccion, CADENA_WIN_TOP_MOST, False)
                ' The integer is implicitly converted to the WindowState enum, using the values
                ' written on save (Normal 0, Minimized 1, Maximized 2).
                Me.WindowState = GestorIni.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_STATE, WindowState.Normal)

                ' Visibility is stored as its enum integer (Visible 0, Hidden 1, Collapsed 2) and
                ' restored the same way.
                Me.Visibility = GestorIni.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, Visibility.Visible)

                ' When no value has been saved, the slider starts at 10.
                sliderFontSize.Value = GestorIni.GetInt32(nombreSeccion, CADENA_WIN_WINDOW_TAMAÑOFUENTE, 10)

            End Using

        Catch ex As Exception

            ' The error text is built in memory: separators, the local time in the culture's full
            ' "F" pattern, module > class > method, then the exception type and message, ending
            ' with "/ Eof".
            Dim salida As String
            Using Sw As New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                Sw.WriteLine("----")
                Sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                Sw.WriteLine("ERROR {0} > {1} > {2}", System.Reflection.MethodBase.GetCurrentMethod.Module.Name, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Sw.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")
                Sw.WriteLine("----")
                Sw.WriteLine("Mensaje de error del sistema:")
                If ex Is Nothing Then
                    Sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType Is Nothing Then
                        Sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        Sw.WriteLine("GetType: [{0}]", ex.GetType.ToString)
                    End If

                    Sw.WriteLine("Message: [{0}]", ex.Message)

                End If
                Sw.WriteLine("/ Eof")
                Sw.Flush()
                salida = Sw.ToString()
            End Using

            ' The report is written to the application log before rethrowing, so it is recorded
            ' even if no caller catches the exception.
            Using _log As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
                _log.WriteEntryError(salida)
            End Using
            ' The report becomes the message and the original exception stays as InnerException.
            Throw New InvalidOperationException(salida, ex)
        End Try


    End Sub


    ''' <summary>
    ''' Responsable de grabar los valores al salir de la ventana, en el fichero de configuracion, en la seccion correspondiente
    ''' </summary>
    Private Sub GuardarDatosVentanaEnIni()
        Try
            Dim nombreFicheroSinExtension As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
            Dim nombreSeccion As String = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name
            Using GestorIni As IIniFile = New IniFileXml(nombreFicheroSinExtension)
                ' Only in the Normal state do Left/Top/Width/Height describe the real window;
                ' minimized or maximized values would save absurd or full-screen numbers.
                If Me.WindowState = Windows.WindowState.Normal Then
                    ' grabamos la posicion y el tamaño solo cuando esta en Normal
                    GestorIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Left)
                    GestorIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, Top)
                    GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Width)
                    GestorIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Height)
                Else
                    ' cuando esta minimizada valores negativos absurdos o maximizada dimensiones maximas
                    ' mantenemos los antiguos.
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse
                    Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
                        ' RestoreBounds is Rect.Empty when there are no restore bounds; its X and
                        ' Y are +∞ and its Width and Height are -∞, so each coordinate falls back
                        ' to its own default (20 or 460) instead of writing an infinity.
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
                    End If

                    If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse
                    Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_TOP, Me.RestoreBounds.Top)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse
                    Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse
                    Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        GestorIni.WriteValue(nombreSeccion, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
                    End If
                End If

                ' Topmost, state, visibility and font size are saved whatever the window state is.
                GestorIni.WriteValue(nombreSeccion, CADENA_WIN_TOP_MOST, Topmost)

                ' Convertimos a Entero la posicion de windowState
                Dim estadoVentana As Integer = Me.WindowState
                GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_STATE, estadoVentana)

                Dim visibilidadVentana As Integer = Me.Visibility
                GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, visibilidadVentana)

                ' Math.Round uses banker's rounding for midpoints: 12.5 is saved as 12 and 13.5 as
                ' 14.
                Dim valorWinTamañoFuente As Integer = CInt(Math.Round(sliderFontSize.Value, 0))
                GestorIni.WriteValue(nombreSeccion, CADENA_WIN_WINDOW_TAMAÑOFUENTE, valorWinTamañoFuente)

                ' The written values are flushed explicitly before the Using block disposes the
                ' store.
                GestorIni.Flush()
            End Using
        Catch ex As Exception

            ' This is the same report format as in the read method, with a message that names
            ' writing instead of reading.
            Dim salida As String
            Using Sw As New StringWriter(System.Globalization.CultureInfo.CurrentCulture)
                Sw.WriteLine("----")
                Sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", System.Globalization.CultureInfo.CurrentCulture))
                Sw.WriteLine("ERROR {0} > {1} > {2}", System.Reflection.MethodBase.GetCurrentMethod.Module.Name, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Sw.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")
                Sw.WriteLine("----")
                Sw.WriteLine("Mensaje de error del sistema:")
                If ex Is Nothing Then
                    Sw.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType Is Nothing Then
                        Sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        Sw.WriteLine("GetType: [{0}]", ex.GetType.ToString)
                    End If

                    Sw.WriteLine("Message: [{0}]", ex.Message)

                End If
                Sw.WriteLine("/ Eof")
                Sw.Flush()
                salida = Sw.ToString()
            End Using

            Using _log As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
                _log.WriteEntryError(salida)
            End Using
            Throw New InvalidOperationException(salida, ex)
        End Try

    End Sub


#End Region

#Region "Zona Window private Manaejadores de Eventos"

    ' en la barra del titulo no hay botones para cerrar por tanto lo tenemos qeu manejar a través de comandos.
    Private Sub CloseCommandBinding_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' The command route uses the same close path as the right click, so the Closing handler
        ' saves the settings either way.
        AccionCerrarVentana()
    End Sub

    ''' <summary>
    ''' The close command is never disabled, so any bound button or key gesture always stays active.
    ''' </summary>
    Private Sub CloseCommandBinding_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        ' si se puede ejecutar ... always true ;-)
        e.CanExecute = True
    End Sub

    ''' <summary>
    ''' Closing raises the Closing event, which persists the settings through
    ''' GuardarDatosVentanaEnIni.
    ''' </summary>
    Private Sub AccionCerrarVentana()
        Me.Close()
    End Sub

    ' Evento que requiere que ponga uno en windows_MouseDown
    ' Para que permita arrastrar la ventana
    Private Sub Window_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' WindowStyle None leaves no title bar, so a left-button press that reaches the window
        ' starts a drag. DragMove throws unless the left button is held.
        If e.ChangedButton = Input.MouseButton.Left Then Me.DragMove()

    End Sub

    ''' <summary>
    ''' A right button press anywhere this handler is attached closes the window immediately, with
    ''' no confirmation.
    ''' </summary>
    Private Sub Window_MouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        AccionCerrarVentana()
    End Sub

    ''' <summary>
    ''' The function is shared, so it can be called without a window instance; each WriteLine
    ''' appends Environment.NewLine, giving a multi-line block that the text box shows as is.
    ''' </summary>
    Public Shared Function GetCopyRightsCompleto() As String
        Using _Sw As New StringWriter
            _Sw.WriteLine(".")
            _Sw.WriteLine("======================================================.")
            _Sw.WriteLine("CopyRights.")
            _Sw.WriteLine("======================================================.")
            _Sw.WriteLine(".")
            _Sw.WriteLine("Yo, que soy el titular de los derechos de autor de esta obra, la publico en los términos de la siguiente licencia:")
            _Sw.WriteLine("A pesar de las ¿ Exhaustivas ? , ¿ Intensas ?, y ¿ cuidadosas ? -ja, ja, ja.- pruebas a que he sometido este código, ")
            _Sw.WriteLine("el principio de Murphy siempre esta trabajando y dice que si algo puede ir mal seguro que va mal. ")
            _Sw.WriteLine("Por esa razón, Este código se proporciona  *Como esta* sin ninguna garantía de ninguna clase.")
            _Sw.WriteLine("Este código es BirraWare, es decir, si lo emplea, esta obligado de forma ineludible a:.")
            _Sw.WriteLine("- Indicar claramente el autor -o sea mi nombre- y el sitio Web de donde se lo ha copiado -o sea mi web-. ")
            _Sw.WriteLine("- invitar a una birrita fresquita al creador del mismo. -o sea soy yo el que tiene que beberse la cerveza-.")
            _Sw.WriteLine("- Si no me localiza, me conformo con que me envíe un *Emilio* contándome para que lo ha empleado, tengo curiosidad por saber por donde circula.")
            _Sw.WriteLine("- Si hace algo interesante, por favor, envíeme una copia, me gustaría verlo.")
            _Sw.WriteLine(".")
            _Sw.WriteLine("======================================================.")
            _Sw.WriteLine("Esta obra está bajo una Licencia Creative Commons Atribución-NoComercial-SinDerivar 4.0 Internacional.")
            _Sw.WriteLine("Se puede consultar una copia  de la licencia http://creativecommons.org/licenses/by-nc-nd/4.0/.")
            _Sw.WriteLine(".")
            _Sw.WriteLine("This work is licensed under the Creative Commons Attribution-NonCommercial-NoDerivatives 4.0 International License.")
            _Sw.WriteLine("To view a copy of this license, visit http://creativecommons.org/licenses/by-nc-nd/4.0/ or ")
            _Sw.WriteLine("send a letter to Creative Commons, PO Box 1866, Mountain View, CA 94042, USA.")
            _Sw.WriteLine(".")
            _Sw.WriteLine("En definitiva: usted es libre de:.")
            _Sw.WriteLine("- Compartir - copiar y redistribuir el material en cualquier medio o formato. ")
            _Sw.WriteLine("Bajo las siguientes condiciones:. ")
            _Sw.WriteLine("Atribución — debe dar crédito apropiado, proporcionar un enlace hacia la licencia y el indicar si se realizaron cambios.")
            _Sw.WriteLine("- - Puede hacerlo de cualquier manera razonable, pero no de una manera que sugiera que tiene el apoyo del licenciador o lo recibe por el uso que hace. ")
            _Sw.WriteLine("- No Comercial - No puede utilizar el material para una finalidad comercial. ")
            _Sw.WriteLine("- Sin Modificaciones – En caso de alterar, transformar o ampliar este trabajo, usted no puede distribuir el material modificado.")
            _Sw.WriteLine("")
            _Sw.WriteLine("- No hay restricciones adicionales.")
            _Sw.WriteLine("- - No puede aplicar términos legales o medidas tecnológicas que legalmente restrinjan realizar aquello que la licencia permite. ")
            ' Flush runs before ToString reads the buffer, and the writer is disposed only after
            ' the string has been returned.
            _Sw.Flush()
            Return _Sw.ToString()

        End Using

    End Function

    ''' <summary>
    ''' This is the two-line short form of the license notice; it needs no Flush because ToString
    ''' reads the StringWriter's buffer directly.
    ''' </summary>
    Public Shared Function GetCopyRightsSencilla() As String
        Using _Sw As New StringWriter
            _Sw.WriteLine("Esta obra está bajo una Licencia Creative Commons Atribución-NoComercial-SinDerivar 4.0 Internacional.")
            _Sw.WriteLine("Se puede consultar una copia  de la licencia http://creativecommons.org/licenses/by-nc-nd/4.0/.")
            Return _Sw.ToString()
        End Using

    End Function

    ''' <summary>
    ''' The image file name is resolved to a full path by
    ''' GeneradorNombreCompletoEnCarpetaRecursos2024; the path is only available in
    ''' ValorSalidaNombreCompletoFicheroString after ExecuteTrabajo has run.
    ''' </summary>
    Private Sub AccionCargaImagen()

        Dim ImageEntrada As String = "LicenciaCreativeCommon.png"
        Using CreadorFichero As New GeneradorNombreCompletoEnCarpetaRecursos2024(ImageEntrada)
            CreadorFichero.ExecuteTrabajo()
            ' The existence check keeps the converter from being handed a missing file.
            If File.Exists(CreadorFichero.ValorSalidaNombreCompletoFicheroString) Then imageLicenciaCreative.Source = FileInfoToBitmapImageConverter.ConvertFileInfoToBitmapImage(CreadorFichero.ValorSalidaNombreCompletoFicheroString)
        End Using

    End Sub

    ''' <summary>
    ''' The sender is the Hyperlink element whose Click was raised, and it is passed on unchanged.
    ''' </summary>
    Private Sub HiperlinkVerLicencia_Click(sender As Object, e As RoutedEventArgs)
        ExecuteHypeLink(sender)
    End Sub

    Private Sub ExecuteHypeLink(sender As Object)
        ' CType throws InvalidCastException when the sender is not a Hyperlink, so the handler
        ' must only be attached to Hyperlink elements.
        Dim hyperlink As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        If hyperlink IsNot Nothing Then
            ' AbsoluteUri requires NavigateUri to be absolute; a relative URI throws
            ' InvalidOperationException here, before the command runs.
            Dim uri As Uri = New Uri(hyperlink.NavigateUri.AbsoluteUri)

            Using _myCommand As New InternetProcessStartUrlCommnad
                ' The command reports failure through ResultadoOperacion rather than by throwing;
                ' an invalid result is only logged, and the window stays open.
                _myCommand.Execute(uri.AbsoluteUri)
                If Not _myCommand.ResultadoOperacion.IsValid Then
                    Using _log As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod.Module.Name)
                        _log.WriteEntryError(_myCommand.ResultadoOperacion.ErrorContent.ToString)
                    End Using
                End If
            End Using
        Else
            hyperlink.IsEnabled = False
        End If
    End Sub


#End Region

End Class
