' Stand-in for the author's library Dll_Infraestructura2024 (Util.Directorios): path helpers.
Imports System.IO
Imports System.Windows.Controls

Namespace Util.Directorios

    Public NotInheritable Class UtilDirectorios

        ''' <summary>
        ''' Mismo directorio: la misma ruta completa, sin distinguir mayúsculas ni el separador final.
        ''' Nothing nunca lanza una excepción.
        ''' </summary>
        Public Overloads Shared Function Equals(paramUno As DirectoryInfo, paramDos As DirectoryInfo) As Boolean
            If paramUno Is Nothing OrElse paramDos Is Nothing Then Return paramUno Is paramDos
            Return AuxMismaRuta(paramUno.FullName, paramDos.FullName)
        End Function

        ''' <summary>
        ''' Mismo fichero: la misma ruta completa, sin distinguir mayúsculas. Nothing nunca lanza.
        ''' </summary>
        Public Overloads Shared Function Equals(paramUno As FileInfo, paramDos As FileInfo) As Boolean
            If paramUno Is Nothing OrElse paramDos Is Nothing Then Return paramUno Is paramDos
            Return AuxMismaRuta(paramUno.FullName, paramDos.FullName)
        End Function

        Friend Shared Function AuxMismaRuta(paramUno As String, paramDos As String) As Boolean
            Return String.Equals(Path.TrimEndingDirectorySeparator(paramUno), Path.TrimEndingDirectorySeparator(paramDos), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function RutaAñadirAlFinalElCaracterDirectorySeparatorChar(paramRuta As String) As String
            If String.IsNullOrEmpty(paramRuta) OrElse paramRuta.EndsWith(Path.DirectorySeparatorChar) Then Return paramRuta
            Return paramRuta & Path.DirectorySeparatorChar
        End Function

        ''' <summary>
        ''' Propone una carpeta hermana, que aún no existe, para la copia de seguridad del directorio:
        ''' su nombre más la fecha y hora. ValidationResult(True, ruta) o (False, motivo).
        ''' </summary>
        Public Shared Function GeneraRutaNuevaParaCopiarElDirectorio(paramRuta As String) As ValidationResult
            If String.IsNullOrWhiteSpace(paramRuta) OrElse Not Directory.Exists(paramRuta) Then
                Return New ValidationResult(False, $"El directorio [{paramRuta}] no existe")
            End If
            Dim original As New DirectoryInfo(Path.TrimEndingDirectorySeparator(Path.GetFullPath(paramRuta)))
            If original.Parent Is Nothing Then
                Return New ValidationResult(False, $"El directorio [{original.FullName}] es la raíz de una unidad y no tiene carpeta hermana")
            End If
            Dim baseNombre As String = Path.Combine(original.Parent.FullName, $"{original.Name}_{DateTime.Now:yyyy-MM-dd_HH-mm-ss}")
            Dim propuesta As String = baseNombre
            Dim indice As Integer = 1
            Do While Directory.Exists(propuesta) OrElse File.Exists(propuesta)
                indice += 1
                propuesta = $"{baseNombre}_{indice}"
            Loop
            Return New ValidationResult(True, propuesta)
        End Function

    End Class

End Namespace
