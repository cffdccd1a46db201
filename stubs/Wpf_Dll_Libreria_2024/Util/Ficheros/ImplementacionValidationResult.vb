' Stand-in for the author's control library Wpf_Dll_Libreria_2024 (Util.Ficheros): report lines.
Namespace Util.Ficheros

    Public NotInheritable Class ImplementacionValidationResult

        Private Shared campoNumerador As Long

        ''' <summary>
        ''' Una línea de informe con las partes que no estén vacías: título, contenido, nota e
        ''' información, numerada si se pide.
        ''' </summary>
        Public Shared Function ComponerMensajeParaErrorContent(paramConNumerador As Boolean, paramCaption As String, paramContent As String, paramNote As String, paramInfo As String) As String
            Dim partes = {paramCaption, paramContent, paramNote, paramInfo}.Where(Function(p) Not String.IsNullOrWhiteSpace(p))
            Dim linea As String = String.Join(" | ", partes)
            If paramConNumerador Then
                linea = String.Format("[{0:00000}] {1}", Threading.Interlocked.Increment(campoNumerador), linea)
            End If
            Return linea
        End Function

    End Class

End Namespace
