' Stand-in for the author's library Dll_Infraestructura2024 (Util.Converter): loads an image file.
Imports System.Windows.Media.Imaging

Namespace Util.Converter

    Public NotInheritable Class FileInfoToBitmapImageConverter

        ''' <summary>
        ''' La imagen del fichero, cargada entera en memoria para no dejar el fichero abierto.
        ''' </summary>
        Public Shared Function ConvertFileInfoToBitmapImage(paramRuta As String) As BitmapImage
            Dim imagen As New BitmapImage()
            imagen.BeginInit()
            imagen.CacheOption = BitmapCacheOption.OnLoad
            imagen.UriSource = New Uri(IO.Path.GetFullPath(paramRuta))
            imagen.EndInit()
            imagen.Freeze()
            Return imagen
        End Function

    End Class

End Namespace
