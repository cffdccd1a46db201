' Remembers this window's position, size, topmost flag, window state and visibility between runs.
' It reads them from an XML-backed INI store when the window is initialized and writes them back
' when it closes. Both routines name the store after the running module and use the class name as
' the section, so they share the keys defined in the constants. A failure in either routine
' becomes a text report that is written to the application log and rethrown as
' InvalidOperationException. A left-button press drags the window, while a right-click or the
' close command closes it, and each close runs the save.
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log

#End Region

#Region "Class MainWindow"

Partial Public Class WindowAyudaEsperaUnMomento

#Region "Constant"

	''' <summary>
	''' Key names inside the window's section; reading and saving must use the same strings or saved
	''' values will not be found again.
	''' </summary>
	Private Const CADENA_WIN_LEFT As String = "Left"
	Private Const CADENA_WIN_TOP As String = "Top"
	Private Const CADENA_WIN_WIDTH As String = "Width"
	Private Const CADENA_WIN_HEIGHT As String = "Height"
	Private Const CADENA_WIN_TOP_MOST As String = "TopMost"
	Private Const CADENA_WIN_WINDOW_STATE As String = "WindowState"
	Private Const CADENA_WIN_WINDOW_VISIBILITY As String = "WindowsVisibility"

	''' <summary>
	''' Fallback geometry passed alongside each key on read, and written on save in place of
	''' infinite RestoreBounds values.
	''' </summary>
	Private Const VALOR_WIN_LEFT As Integer = 20
	Private Const VALOR_WIN_TOP As Integer = 20
	Private Const VALOR_WIN_WIDTH As Integer = 460
	Private Const VALOR_WIN_HEIGHT As Integer = 460

#End Region

#Region "EventHandler MainWindow_Initialized"

	''' <summary>
	''' Runs before the window is first shown, so the stored geometry is applied before the first
	''' render.
	''' </summary>
	Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
		InicializacionCamposFormulario()
		LeerDatosVentanaDeIni()
	End Sub

#End Region

#Region "EventHandler MainWindow_Closing"

	''' <summary>
	''' Saving here covers every way the window closes, because Close() and the system close both
	''' raise Closing.
	''' </summary>
	Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		GuardarDatosVentanaEnIni()
	End Sub

#End Region

#Region "Inicialización de GUI generadas desde la capa de BLL"
	Private Sub InicializacionCamposFormulario()

	End Sub
#End Region

#Region "Gestión de INI"

#Region "LeerINI"
	Private Sub LeerDatosVentanaDeIni()
		Try

			' For a module named "App.exe" the store is named "App"; the section is always
			' "WindowAyudaEsperaUnMomento".
			Dim NombreFichero As String = System.IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
			Dim MiNombreSeccion As String = MethodBase.GetCurrentMethod().DeclaringType.Name


			Using Fichero_INI As IIniFile = New IniFileXml(NombreFichero)


				' Position is restored only when the stored Left is greater than zero and the
				' window is not set to centre itself; a stored Left of 0 or less keeps the XAML
				' position for both Left and Top.
				If Fichero_INI.GetDouble(MiNombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT) > 0 Then
					If Not Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen Then
						Me.Left = Fichero_INI.GetDouble(MiNombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
						Me.Top = Fichero_INI.GetDouble(MiNombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
					End If

				End If

				Me.Width = Fichero_INI.GetDouble(MiNombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
				Me.Height = Fichero_INI.GetDouble(MiNombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
				Me.Topmost = Fichero_INI.GetBoolean(MiNombreSeccion, CADENA_WIN_TOP_MOST, False)
				' Nothing here is the Integer 0, which converts to WindowState.Normal and
				' Visibility.Visible; the stored numbers are the enum values written by the save
				' routine.
				Me.WindowState = Fichero_INI.GetInt32(MiNombreSeccion, CADENA_WIN_WINDOW_STATE, Nothing)
				Me.Visibility = Fichero_INI.GetInt32(MiNombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, Nothing)

			End Using

		Catch ex As Exception

			Dim LogErrores As String

			' The report is built in memory first so that the same text goes both to the log and
			' into the rethrown exception's message.
			Using Sw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
				Sw.WriteLine("----")
				Sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", Globalization.CultureInfo.CurrentCulture))
				Sw.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name)
				Sw.WriteLine("Problemas durante el proceso de Lectura de datos de 'INI' ")

				Sw.WriteLine("----")
				Sw.WriteLine("Mensaje de error del sistema:")
				If ex Is Nothing Then
					Sw.WriteLine("Problema, el valor de la excepción recibida es Null")
				Else
					If ex.GetType() Is Nothing Then
						Sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
					Else
						Sw.WriteLine("GetType: [{0}]", ex.GetType().ToString)
					End If
					Sw.WriteLine("Message: [{0}]", ex.Message)
				End If
				Sw.WriteLine("/ Eof")
				Sw.Flush()

				LogErrores = Sw.ToString()
			End Using

			Using Log As LogAplicacion2020 = New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
				Log.WriteEntryError(LogErrores)
			End Using

			' The original exception is kept as InnerException; the throw leaves the Initialized
			' handler, so the caller raising that event receives it.
			Throw New InvalidOperationException(LogErrores, ex)
		End Try
	End Sub
#End Region

#Region "Guardar INI"
	Private Sub GuardarDatosVentanaEnIni()
		Try

			Dim NombreFichero As String = System.IO.Path.GetFileNameWithoutExtension(MethodBase.GetCurrentMethod().Module.Name)
			Dim MiNombreSeccion As String = MethodBase.GetCurrentMethod().DeclaringType.Name
			' Valores por defecto de IniFileXml
			Using Fichero_INI As IIniFile = New IniFileXml(NombreFichero)

				' In Normal state the live bounds are the ones to restore. When the window is
				' minimized or maximized, RestoreBounds holds the normal-state rectangle instead.
				If Me.WindowState = WindowState.Normal Then
					Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_LEFT, Me.Left)
					Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_TOP, Me.Top)
					Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_WIDTH, Me.Width)
					Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_HEIGHT, Me.Height)
				Else
					' La Ventana no está en Normal, escribir RestoreBounds
					If Double.IsPositiveInfinity(Me.RestoreBounds.Left) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Left) Then
						' RestoreBounds is Rect.Empty when the window was never shown; Left and
						' Top are then +Infinity and Width and Height are -Infinity, so each value
						' falls back to its constant (20, 20, 460, 460).
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_LEFT, VALOR_WIN_LEFT)
					Else
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_LEFT, Me.RestoreBounds.Left)
					End If

					If Double.IsPositiveInfinity(Me.RestoreBounds.Top) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Top) Then
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_TOP, VALOR_WIN_TOP)
					Else
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_TOP, Me.RestoreBounds.Top)
					End If

					If Double.IsPositiveInfinity(Me.RestoreBounds.Width) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Width) Then
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_WIDTH, VALOR_WIN_WIDTH)
					Else
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_WIDTH, Me.RestoreBounds.Width)
					End If

					If Double.IsPositiveInfinity(Me.RestoreBounds.Height) OrElse Double.IsNegativeInfinity(Me.RestoreBounds.Height) Then
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_HEIGHT, VALOR_WIN_HEIGHT)
					Else
						Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_HEIGHT, Me.RestoreBounds.Height)
					End If

				End If

				Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_TOP_MOST, Me.Topmost)
				' The enums are stored as plain integers so the reader can get them back with
				' GetInt32; for example, Maximized is stored as 2.
				Dim _Estado As Int32
				_Estado = Me.WindowState
				Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_WINDOW_STATE, _Estado)
				Dim _Visible As Int32
				_Visible = Me.Visibility
				Fichero_INI.WriteValue(MiNombreSeccion, CADENA_WIN_WINDOW_VISIBILITY, _Visible)


				' Flushes explicitly before the Using block ends, so the values reach the store
				' before it is disposed.
				Fichero_INI.Flush()

			End Using
		Catch ex As Exception
			Dim LogErrores As String

			Using Sw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
				Sw.WriteLine("----")
				Sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F", Globalization.CultureInfo.CurrentCulture))
				Sw.WriteLine("ERROR {0} > {1} > {2}", MethodBase.GetCurrentMethod().Module.Name, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name)
				Sw.WriteLine("Problemas durante el proceso de escritura de datos de 'INI' ")

				Sw.WriteLine("----")
				Sw.WriteLine("Mensaje de error del sistema:")
				If ex Is Nothing Then
					Sw.WriteLine("Problema, el valor de la excepción recibida es Null")
				Else
					If ex.GetType() Is Nothing Then
						Sw.WriteLine("Problema, el valor de la excepción [ex.GetType] recibida es Null")
					Else
						Sw.WriteLine("GetType: [{0}]", ex.GetType().ToString)
					End If
					Sw.WriteLine("Message: [{0}]", ex.Message)
				End If
				Sw.WriteLine("/ Eof")
				Sw.Flush()

				LogErrores = Sw.ToString()
			End Using

			Using Log As LogAplicacion2020 = New LogAplicacion2020(MethodBase.GetCurrentMethod().Module.Name)
				Log.WriteEntryError(LogErrores)
			End Using

			' Any error during saving leaves the Closing handler as this exception.
			Throw New InvalidOperationException(LogErrores, ex)
		End Try
	End Sub
#End Region

#End Region

#Region "CanExecuteJuntoConFLechas"

	Private Sub CloseCommandBinding_Executed(sender As System.Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
		AccionCerrarVentana()
	End Sub

	Private Sub CloseCommandBinding_CanExecute(sender As System.Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
		' The close command is always enabled.
		e.CanExecute = True
	End Sub

	Private Sub AccionCerrarVentana()
		Me.Close()
	End Sub

#End Region

#Region "Property ZIsClosed"
	Friend ReadOnly Property ZIsClosed As Boolean = False

#End Region


#Region "Gestión del ratón en la Ventana de sin SO debajo"

	''' <summary>
	''' DragMove needs the left button to be held down, which is why other buttons are filtered out.
	''' </summary>
	Private Sub Window_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
		If e.ChangedButton = MouseButton.Left Then
			Me.DragMove()
		End If
	End Sub

	''' <summary>
	''' Right-click closes the window through the same path as the command, so the Closing handler
	''' still saves its geometry.
	''' </summary>
	Private Sub Window_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
		Me.AccionCerrarVentana()
	End Sub

#End Region


End Class

#End Region
