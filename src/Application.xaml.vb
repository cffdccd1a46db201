' Hooks the WPF application lifecycle to an event log named after the executable. Startup and exit
' each write a SuccessAudit entry tagged with the app name and its major.minor version. Three
' public helpers write Information, Error or Warning lines tagged with the calling source file.
' Each write builds a LineaLog2020 and creates and disposes its own LogAplicacion2020, so no log
' object is shared between calls. Unhandled dispatcher exceptions split two ways: an
' UnauthorizedAccessException opens a modal notice and shuts the app down, while any other
' exception is formatted into a report, shown in Notepad and then logged.
Imports System.Windows
Imports Dll_Infraestructura2024.Util
Imports Dll_Infraestructura2024.Util.Lanzar
Imports Dll_Infraestructura2024.Util.Log

Class Application

    ''' <summary>
    ''' Computed once from the name of the module holding this code, with the extension dropped (for
    ''' example "App.exe" becomes "App"). Every write opens the log under this name.
    ''' </summary>
    Private Shared ReadOnly campoNombreAplicacion As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.MethodInfo.GetCurrentMethod().Module.Name)
    Private Shared ReadOnly campoVersionInfo As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

    ''' <summary>
    ''' ShowDialog blocks until the user closes the notice, so the shutdown with exit code 8344 only
    ''' starts after that.
    ''' </summary>
    Private Sub VentanaNoHayPermisosDeEscritura()
        Dim ventana As New WindowMensajeNoHayPermisosDeEscritura
        ventana.ShowDialog()
        ventana.Close()
        ventana = Nothing
        System.Windows.Application.Current.Shutdown(8344)
    End Sub

    '''<summary>
    '''Inserta entradas de tipo Information en el event log de la app
    '''</summary>
    Public Sub WriteEntryInfo(ByVal paramTextoLog As String,
             <System.Runtime.CompilerServices.CallerFilePath>
             Optional ByVal paramRutaCompletaClaseLlamadora As String = Nothing)

        ' Null, empty or whitespace text writes nothing and skips the caller lookup.
        ' WriteEntryError and WriteEntryWarning repeat the same guard and flow; only the entry
        ' type differs.
        If String.IsNullOrWhiteSpace(paramTextoLog) Then
            Return
        End If
        ' The compiler fills the path with the caller's source file. For example,
        ' "C:\src\MainWindow.xaml.vb" yields "MainWindow.xaml", because only the last extension is
        ' removed.
        Dim auxNombreClaseLlamadora = AuxWriteSimpleLogLocalizarLLamador(paramRutaCompletaClaseLlamadora)

        Dim objetoLinea As New LineaLog2020(
            MyEventLogEntryType.Information,
            auxNombreClaseLlamadora, paramTextoLog
            )
        ' A new log object is created for each entry and disposed right after the write.
        Using registerLog As New LogAplicacion2020(campoNombreAplicacion)
            registerLog.WriteEntry(objetoLinea)
        End Using
    End Sub

    ''' <summary>
    ''' Función Auxiliar
    ''' Extrae de la ruta completa el nombre de la clase que origina el mensaje log
    ''' </summary>
    Private Function AuxWriteSimpleLogLocalizarLLamador(ByVal paramRutaCompletaClaseLlamadora As String) As String
        ' Starts empty, so a null or rejected path gives an empty caller name rather than an
        ' exception.
        Dim rtdo As String = String.Empty
        Try
            If paramRutaCompletaClaseLlamadora IsNot Nothing Then
                rtdo = System.IO.Path.GetFileNameWithoutExtension(paramRutaCompletaClaseLlamadora)
            End If

        Catch ex As ArgumentException
            ' On .NET Framework, GetFileNameWithoutExtension throws ArgumentException for invalid
            ' path characters. That case quietly falls back to an empty name.
            rtdo = String.Empty
        Catch ex As Exception
            Dim auxTextoError As String
            Using traceMessage As New IO.StringWriter
                traceMessage.WriteLine("Función AuxWriteSimpleLogLocalizarLLamador(paramRutaCompletaClaseLlamadora")
                traceMessage.WriteLine("{0,-30} - [{1}] ", "Valor Ruta Completa Clase Llamadora   ", paramRutaCompletaClaseLlamadora)
                traceMessage.WriteLine("---")
                traceMessage.WriteLine("Función Auxiliar")
                traceMessage.WriteLine("Extrae de la ruta completa el nombre de la clase que origina el mensaje log")
                traceMessage.WriteLine("Error indefinido del tipo [System.Exception]")
                traceMessage.Flush()
                auxTextoError = traceMessage.ToString
            End Using

            ' The second argument takes the place of the caller path. The error entry's caller
            ' name therefore becomes "Clase application", since that string has no extension to
            ' strip.
            WriteEntryError(auxTextoError, "Clase application")
        End Try
        Return rtdo
    End Function

    '''<summary>
    '''Inserta entradas de tipo Error en el event log de la app
    '''</summary>
    Public Sub WriteEntryError(ByVal paramTextoLog As String,
            <System.Runtime.CompilerServices.CallerFilePath>
             Optional ByVal paramRutaCompletaClaseLlamadora As String = Nothing)

        If String.IsNullOrWhiteSpace(paramTextoLog) Then
            Return
        End If
        ' Same flow as WriteEntryInfo but with the Error type. It is also the target of the
        ' lookup-failure report in AuxWriteSimpleLogLocalizarLLamador.
        Dim auxNombreClaseLlamadora = AuxWriteSimpleLogLocalizarLLamador(paramRutaCompletaClaseLlamadora)

        Dim objetoLinea As New LineaLog2020(
            MyEventLogEntryType.Error,
            auxNombreClaseLlamadora, paramTextoLog
            )
        Using registerLog As New LogAplicacion2020(campoNombreAplicacion)
            registerLog.WriteEntry(objetoLinea)
        End Using
    End Sub

    '''<summary>
    '''Inserta entradas de tipo Warning en el event log de la app
    '''</summary>
    Public Sub WriteEntryWarning(ByVal paramTextoLog As String,
            <System.Runtime.CompilerServices.CallerFilePath>
            Optional ByVal paramRutaCompletaClaseLlamadora As String = Nothing)

        If String.IsNullOrWhiteSpace(paramTextoLog) Then
            Return
        End If
        Dim auxNombreClaseLlamadora = AuxWriteSimpleLogLocalizarLLamador(paramRutaCompletaClaseLlamadora)

        Dim objetoLinea As New LineaLog2020(
            MyEventLogEntryType.Warning,
            auxNombreClaseLlamadora, paramTextoLog
            )
        Using registerLog As New LogAplicacion2020(campoNombreAplicacion)
            registerLog.WriteEntry(objetoLinea)
        End Using
    End Sub

    ''' <summary>
    ''' Inserta en log event referencia a Startup de app
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) _
        Handles Me.Startup
        ' The location reads like "App V1.2". Application_Exit builds the same tag, so the startup
        ' and exit entries share one location.
        Dim lineaLog As New LineaLog2020 With {
            .EntryType = MyEventLogEntryType.SuccessAudit,
            .LocalizacionDelEvento = String.Format(
                "{0} V{1}.{2}",
                campoNombreAplicacion, campoVersionInfo.Major, campoVersionInfo.Minor),
            .TextoDelEvento = "Application Startup"
            }

        Using log As New LogAplicacion2020(campoNombreAplicacion)
            log.WriteEntry(lineaLog)
        End Using
    End Sub

    ''' <summary>
    ''' Inserta en log event referencia a Exit de app
    ''' </summary>
    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) _
            Handles Me.Exit
        Dim lineaLog As New LineaLog2020 With {
            .EntryType = MyEventLogEntryType.SuccessAudit,
            .LocalizacionDelEvento = String.Format(
                    "{0} V{1}.{2}",
                    campoNombreAplicacion, campoVersionInfo.Major, campoVersionInfo.Minor),
            .TextoDelEvento = "Application Exit"
            }

        Using log As New LogAplicacion2020(campoNombreAplicacion)
            log.WriteEntry(lineaLog)
        End Using
    End Sub

    '''<summary>
    '''Manejador de errores no detectados
    '''</summary>
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As Windows.Threading.DispatcherUnhandledExceptionEventArgs) _
        Handles Me.DispatcherUnhandledException

        ' Exact type comparison: a type derived from UnauthorizedAccessException does not match
        ' and falls through to the general report below.
        If e.Exception.GetType() = GetType(UnauthorizedAccessException) Then
            'Lanzar ventana sin permisos
            'Esperar a que se cierre
            'y CERRAR APP
            VentanaNoHayPermisosDeEscritura()
            ' The exception is marked handled, so WPF does not rethrow it: Shutdown(8344) ends the
            ' app with that code and Application_Exit writes its entry. Nothing else is logged or
            ' shown in Notepad for this case.
            e.Handled = True
            Return
        End If

        ' For every other exception, e.Handled is left False, so WPF still treats it as unhandled
        ' once this handler returns.
        Dim lineaLog As New LineaLog2020 With {
            .EntryType = MyEventLogEntryType.Error,
            .LocalizacionDelEvento = String.Format(
                "{0} V{1}.{2}",
                campoNombreAplicacion, campoVersionInfo.Major, campoVersionInfo.Minor)}

        Using traceMessage As New IO.StringWriter(System.Globalization.CultureInfo.CurrentCulture)
            traceMessage.WriteLine("----")
            ' The "F" format gives the full date and long time pattern of the current culture, the
            ' same culture the writer uses.
            traceMessage.WriteLine("{0,-16} [{1}]", "Fecha local ", Date.Now.ToString("F"))
            ' Reflection here names this handler itself, producing a line such as "ERROR App.exe >
            ' Application > Application_DispatcherUnhandledException".
            traceMessage.WriteLine("ERROR {0} > {1} > {2}",
                               System.Reflection.MethodInfo.GetCurrentMethod().Module.Name,
                               System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name,
                               System.Reflection.MethodInfo.GetCurrentMethod().Name)
            traceMessage.WriteLine("Error no previsto.")
            traceMessage.WriteLine("Mensaje de error del sistema:")
            traceMessage.WriteLine("GetType: [{0}]", e.Exception.GetType().ToString())
            traceMessage.WriteLine("Message: [{0}]", e.Exception.Message)
            traceMessage.WriteLine("----")
            traceMessage.WriteLine("----")
            traceMessage.WriteLine("Message completo: ")
            traceMessage.WriteLine(e.Exception.ToString())
            traceMessage.WriteLine("/ Eof")
            traceMessage.Flush()

            lineaLog.TextoDelEvento = traceMessage.ToString()
        End Using

        ' Notepad receives the formatted line before the log write, so the report is visible even
        ' if logging then fails.
        WpfLanzarNotepad.MostarTextoToNotePad(lineaLog.WriteLineaLog())

        'Registrar el evento
        Try
            Using log As New LogAplicacion2020(campoNombreAplicacion)
                log.WriteEntry(lineaLog)
            End Using

        Catch ex As Exception
            ' If writing the log throws, the text of that failure is also shown in Notepad.
            WpfLanzarNotepad.MostarTextoToNotePad(ex.ToString())
        End Try

    End Sub

End Class
