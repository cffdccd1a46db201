' Stand-in for the author's library Dll_Infraestructura2024 (Util.Lanzar): shows a text in Notepad.
Imports System.IO

Namespace Util.Lanzar

    Public NotInheritable Class WpfLanzarNotepad

        ''' <summary>
        ''' Escribe el texto en un fichero .txt temporal y lo abre con el Bloc de notas. Si no se puede
        ''' abrir, lo anota en el log de la aplicación; nunca lanza una excepción.
        ''' </summary>
        Public Shared Sub MostarTextoToNotePad(paramTexto As String)
            Dim fichero As String = Path.Combine(Path.GetTempPath(), $"Texto_{DateTime.Now:yyyyMMdd_HHmmss_fff}.txt")
            Try
                File.WriteAllText(fichero, paramTexto)
            Catch ex As Exception
                LanzadorProceso.AnotarError(NameOf(WpfLanzarNotepad), ex.Message)
                Exit Sub
            End Try
            LanzadorProceso.LanzarOAnotar(NameOf(WpfLanzarNotepad), "notepad.exe", fichero)
        End Sub

    End Class

    ''' <summary>
    ''' Arranca un programa, documento, consola .msc o URL a través del shell.
    ''' </summary>
    Friend Module LanzadorProceso

        Friend Function TryLanzar(paramPrograma As String, Optional paramArgumentos As String = Nothing) As System.Windows.Controls.ValidationResult
            Try
                Dim info As New ProcessStartInfo(paramPrograma) With {.UseShellExecute = True}
                If Not String.IsNullOrEmpty(paramArgumentos) Then info.Arguments = paramArgumentos
                Using proceso As Process = Process.Start(info)
                End Using
                Return New System.Windows.Controls.ValidationResult(True, $"Iniciado [{paramPrograma}]")
            Catch ex As Exception
                Return New System.Windows.Controls.ValidationResult(False, $"No se ha podido iniciar [{paramPrograma}]: {ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Arranca el programa; si no puede, lo anota en el log de la aplicación.
        ''' </summary>
        Friend Sub LanzarOAnotar(paramNombreLanzador As String, paramPrograma As String, Optional paramArgumentos As String = Nothing)
            Dim resultado = TryLanzar(paramPrograma, paramArgumentos)
            If Not resultado.IsValid Then AnotarError(paramNombreLanzador, resultado.ErrorContent.ToString())
        End Sub

        ''' <summary>
        ''' Anota el error en el log del programa en curso, con el lanzador como localización.
        ''' </summary>
        Friend Sub AnotarError(paramNombreLanzador As String, paramTexto As String)
            Using log As New Log.LogAplicacion2020(If(Reflection.Assembly.GetEntryAssembly()?.GetName().Name, "Dll_Infraestructura2024"))
                log.WriteEntryError(paramTexto, paramNombreLanzador)
            End Using
        End Sub

    End Module

End Namespace
