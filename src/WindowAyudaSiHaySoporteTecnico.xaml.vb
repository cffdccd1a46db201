Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls

Partial Public Class WindowAyudaSiHaySoporteTecnico

#Region "Campos de INI"
    ''' <summary>
    ''' These key names are shared by the read and the write below. Renaming one leaves the stored
    ''' value under the old key, so the next read falls back to its default.
    ''' </summary>
    Private Const CADENA_WIN_LEFT As String = "Left"
    Private Const CADENA_WIN_TOP As String = "Top"
    Private Const CADENA_WIN_WIDTH As String = "Width"
    Private Const CADENA_WIN_HEIGHT As String = "Height"
    Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
    Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
    Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"

    ''' <summary>
    ''' These defaults are used when no value is stored and when RestoreBounds is empty. Width and
    ''' Height match the XAML 300 x 150. Left and Top are above zero, so the restore test in
    ''' LeerDatosVentanaDeIni passes with them.
    ''' </summary>
    Private Const VALOR_WIN_LEFT As Integer = 20
    Private Const VALOR_WIN_TOP As Integer = 20
    Private Const VALOR_WIN_WIDTH As Integer = 300
    Private Const VALOR_WIN_HEIGHT As Integer = 150
#End Region

#Region "constructores"

    Public Sub New()

        ' InitializeComponent() es requerido por el Diseñador de Windows Presentation Foundation.
        InitializeComponent()

        ' Agregue su código de inicialización después de la llamada a InitializeComponent().

    End Sub

#End Region

#Region "Ventana Principal Eventos"
    ' ---------------------------------------------------------------
    ' Eventos Window
    ' Initialized, Load, Activated, Deactivated, ContentRendered, IsVisibleChanged, Closing, Closed
    ' ---------------------------------------------------------------

    ' ---------------------------------------------------------------
    ' Evento que gestiona la inicializacion del GUI
    ' ---------------------------------------------------------------
    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' ---------------------------------------------------------------
        ' leemos los datos de la ventana de un fichero INI
        '   Posición, tamaño y estado de la ventana
        ' ---------------------------------------------------------------

        InicializacionCamposFormulario()
        ' A failure while reading is logged and rethrown, so the exception leaves this Initialized
        ' handler.
        LeerDatosVentanaDeIni()
    End Sub

    ' ---------------------------------------------------------------
    ' Evento que gestiona el cierre de la ventana 
    ' ---------------------------------------------------------------
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' ------------------------------------------------------------
        ' guardamos los datos de la ventana
        '   Posición, tamaño y estado de la ventana
        ' ------------------------------------------------------------

        GuardarDatosVentanaEnIni()

    End Sub

    ' ---------------------------------------------------------------
    ' rellenamos todos los controles de la ventana
    ' ---------------------------------------------------------------
    Private Sub InicializacionCamposFormulario()


    End Sub
#End Region

#Region "leer datos ventana en ini"

    ''' <summary>
    ''' Restores the saved bounds, Topmost, WindowState and Visibility from the entry named after
    ''' this class. Position and size are applied only when the stored Left is above zero, so a
    ''' window saved at Left 0 or at a negative Left such as -1200 reopens at the XAML size. Left
    ''' and Top are skipped under CenterScreen, but Width and Height still apply.
    ''' </summary>
    Private Sub LeerDatosVentanaDeIni()

        ' -----------------------------------------------------------------------
        ' cargamos la configuracion de la ventana
        ' incluida la posicion y tamaño en el ultimo uso
        ' -----------------------------------------------------------------------

        Try
            ' This is the module file name without extension, for example "App.exe" gives "App".
            ' Both help dialogs pass the same name and are kept apart only by myClassName.
            Dim nombreFicheroSinExtension As String = Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
            ' The bare class name, without namespace, is the first argument of every read and
            ' write. Renaming the class orphans the stored values.
            Dim myClassName As String = MethodBase.GetCurrentMethod().DeclaringType.Name

            ' The store is disposed even when a read throws, before the Catch block runs.
            Using iniFile As IIniFile = New IniFileXml(nombreFicheroSinExtension)

                ' -----------------------------------------------------------------------
                ' Si quieren ( la pueden cargar en App.xaml a nivel de Aplication
                ' POSICION y TAMAÑO (NO deben tener un tamaño inferior al minimo permitido)
                ' -----------------------------------------------------------------------

                'Leemos las coordenada X,Y del fichero INI
                Dim ventIPos As Double = iniFile.GetDouble(myClassName, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                'Si el fichero INI no existe, el valor siempre será mayor que cero  
                If ventIPos > 0 Then
                    'Si la ventana tiene la propiedad .WindowStartupLocation = WindowStartupLocation.CenterScreen
                    '   No pueden restaurar la posicion de la ventana 
                    '   ya que si cambian la resolución, se perdería la ventana (quedaría fuera de la pantalla)
                    'Si NO tiene la propiedad WindowStartupLocation.CenterScreen, podemos restaurar
                    If Not (Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen) Then
                        'Restauramos la coordenada X,Y para que aparezca la ventana en el mismo sitio como la ultima vez
                        Me.Left = iniFile.GetDouble(myClassName, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                        Me.Top = iniFile.GetDouble(myClassName, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    End If
                    Me.Width = iniFile.GetDouble(myClassName, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Me.Height = iniFile.GetDouble(myClassName, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                End If

                '(ejemplo mostar ventana más arriba que el resto de ventanas
                Me.Topmost = iniFile.GetBoolean(myClassName, CADENA_WIN_TOP_MOST, False)
                'probando a cargar el tamaño de la ventana al inicio de la aplicacion en App.xaml
                Me.WindowState = CType(iniFile.GetInt32(myClassName, CADENA_WIN_WINDOW_STATE, WindowState.Normal), WindowState)
                ' Stored integers are cast straight to the enums: WindowState 0 Normal, 1
                ' Minimized, 2 Maximized; Visibility 0 Visible, 1 Hidden, 2 Collapsed. These two
                ' run even when the bounds were skipped.
                Me.Visibility = CType(iniFile.GetInt32(myClassName, CADENA_WIN_WINDOW_VISIBILITY, Visibility.Visible), Visibility)

            End Using

        Catch ex As Exception
            ' Builds one text report and writes it to the application log. It then rethrows it
            ' inside InvalidOperationException with the original as InnerException, so the failure
            ' still reaches the caller.
            Using sWriter As StringWriter = New StringWriter(CultureInfo.CurrentCulture)
                sWriter.WriteLine("----")
                ' The "F" pattern follows the current culture, so the date text in the log depends
                ' on regional settings.
                sWriter.WriteLine("{0,-16} [{1}]", "Fecha local ", (Date.Now.ToString("F", CultureInfo.CurrentCulture)))
                sWriter.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name)
                sWriter.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")
                sWriter.WriteLine("----")
                sWriter.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sWriter.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        sWriter.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sWriter.WriteLine("GetType: [{0}]", ex.GetType().ToString())
                    End If

                    sWriter.WriteLine("Message: [{0}]", ex.Message)
                End If

                sWriter.WriteLine("/ Eof")
                sWriter.Flush()
                Dim mensaje As String = sWriter.ToString()

                Using LogAplicacion As LogAplicacion2020 = New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
                    LogAplicacion.WriteEntryError(mensaje)
                End Using

                ' mensaje was copied out of the writer before this Throw, so disposing the writer
                ' on the way out does not touch it.
                Throw New InvalidOperationException(mensaje, ex)
            End Using


        End Try


    End Sub
#End Region

#Region "guardar ventana en ini"

    ''' <summary>
    ''' Saves bounds, Topmost, WindowState and Visibility under the same class entry that
    ''' LeerDatosVentanaDeIni reads. It runs from Closing, so the X button, the Close command and a
    ''' right click all pass through here.
    ''' </summary>
    Private Sub GuardarDatosVentanaEnIni()

        ' -----------------------------------------------------------------------
        ' guardamos los datos utilizados en la ventana
        ' incluida la posicion de la ventana
        ' -----------------------------------------------------------------------

        Try
            Dim nombreFicheroSinExtension As String = Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
            Dim myClassName As String = MethodBase.GetCurrentMethod().DeclaringType.Name

            Using iniFile As IIniFile = New IniFileXml(nombreFicheroSinExtension)

                'guardamos la posicion y tamaño de la ventana
                If Me.WindowState = WindowState.Normal Then
                    iniFile.WriteValue(myClassName, CADENA_WIN_LEFT, Me.Left)
                    iniFile.WriteValue(myClassName, CADENA_WIN_TOP, Me.Top)
                    iniFile.WriteValue(myClassName, CADENA_WIN_WIDTH, Me.Width)
                    iniFile.WriteValue(myClassName, CADENA_WIN_HEIGHT, Me.Height)
                Else


                    ' When minimized or maximized, RestoreBounds holds the normal bounds instead.
                    ' If it is Rect.Empty, Left and Top are positive infinity and Width and Height
                    ' negative infinity. Each infinite value is replaced by its default, for
                    ' example Width 300 instead of -Infinity.
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
                        iniFile.WriteValue(myClassName, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
                    Else
                        iniFile.WriteValue(myClassName, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
                        iniFile.WriteValue(myClassName, CADENA_WIN_TOP, VALOR_WIN_TOP)
                    Else
                        iniFile.WriteValue(myClassName, CADENA_WIN_TOP, Me.RestoreBounds.Top)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
                        iniFile.WriteValue(myClassName, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
                    Else
                        iniFile.WriteValue(myClassName, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
                    End If
                    If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
                        iniFile.WriteValue(myClassName, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
                    Else
                        iniFile.WriteValue(myClassName, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
                    End If
                End If

                'Guardamos si la ventana se muestra la primera (ejemplo)
                iniFile.WriteValue(myClassName, CADENA_WIN_TOP_MOST, Me.Topmost)
                ' Enums are stored as integers so that GetInt32 can read them back; Maximized is
                ' written as 2.
                Dim estadoVentana As Int32
                estadoVentana = Me.WindowState
                iniFile.WriteValue(myClassName, CADENA_WIN_WINDOW_STATE, estadoVentana)
                Dim visibilidadVentana As Int32
                visibilidadVentana = Me.Visibility
                iniFile.WriteValue(myClassName, CADENA_WIN_WINDOW_VISIBILITY, visibilidadVentana)

                iniFile.Flush()

            End Using

        Catch ex As Exception
            Using sWriter As StringWriter = New StringWriter(CultureInfo.CurrentCulture)
                sWriter.WriteLine("----")
                sWriter.WriteLine("{0,-16} [{1}]", "Fecha local ", (Date.Now.ToString("F", CultureInfo.CurrentCulture)))
                sWriter.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name)
                sWriter.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")
                sWriter.WriteLine("----")
                sWriter.WriteLine("Mensaje de error del sistema:")

                If ex Is Nothing Then
                    sWriter.WriteLine("Problema, el valor de la excepción recibida es Null")
                Else
                    If ex.GetType() Is Nothing Then
                        sWriter.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
                    Else
                        sWriter.WriteLine("GetType: [{0}]", ex.GetType().ToString())
                    End If

                    sWriter.WriteLine("Message: [{0}]", ex.Message)
                End If

                sWriter.WriteLine("/ Eof")
                sWriter.Flush()
                Dim mensaje As String = sWriter.ToString()

                Using LogAplicacion As LogAplicacion2020 = New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
                    LogAplicacion.WriteEntryError(mensaje)
                End Using

                ' As in the read, the exception leaves the Closing handler after being logged.
                Throw New InvalidOperationException(mensaje, ex)
            End Using

        End Try

    End Sub
#End Region

#Region "Otros Eventos"
    ' ---------------------------------------------------------------
    ' Eventos del Formulario
    ' ---------------------------------------------------------------

    ' ---------------------------------------------------------------
    ' Gestiona los eventos CloseCommandBinding
    ' ---------------------------------------------------------------

    Private Sub CloseCommandBinding_Executed(sender As Object, e As Input.ExecutedRoutedEventArgs)
        ' --------------------------------------------------------------------------------------
        '  hacemos las acciones de cerrar la ventana
        ' --------------------------------------------------------------------------------------
        AccionCerrarVentana()
    End Sub

    ''' <summary>
    ''' Always True, so the X button bound to ApplicationCommands.Close stays enabled.
    ''' </summary>
    Private Sub CloseCommandBinding_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        ' --------------------------------------------------------------------------------------
        '  comprobamos que podemos ejecutar la salida de la ventana
        ' --------------------------------------------------------------------------------------
        e.CanExecute = True
    End Sub
    ' ---------------------------------------------------------------
    ' Gestiona el Cerrar la ventana
    ' ---------------------------------------------------------------
    Private Sub AccionCerrarVentana()
        ' --------------------------------------------
        '  cerramos la ventana 
        '      pasara por el evento Closing
        ' --------------------------------------------
        Me.Close()
    End Sub
#End Region

#Region "eventos de la ventana y sus controles"
    ' ---------------------------------------------------------------
    ' Eventos de la ventana y sus controles para mover la misma
    ' ---------------------------------------------------------------
    Private Sub Window_MouseDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' Para poder arrastrar la app, sin tener Window_Style="None"
        '  arrastra la app con el ratón desplazando pulsando el boton izq del ratón
        If e.ChangedButton = Input.MouseButton.Left Then DragMove()
    End Sub

    ''' <summary>
    ''' Goes through Close, and therefore through Closing and GuardarDatosVentanaEnIni, the same as
    ''' the X button.
    ''' </summary>
    Private Sub Window_MouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' Para poder cerrar la app, sin tener Window_Style="None"
        ' Se cierra la app cliquando con el boton dch del ratón encima del GUI
        AccionCerrarVentana()
    End Sub
#End Region

End Class
