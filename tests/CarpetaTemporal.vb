Imports System.IO

''' <summary>
''' Carpeta temporal de una prueba, con los ficheros que la prueba pide; se borra al terminar.
''' </summary>
Public NotInheritable Class CarpetaTemporal
    Implements IDisposable

    Public ReadOnly Property Ruta As String = Path.Combine(Path.GetTempPath(), "HFotosPruebas_" & Guid.NewGuid().ToString("N"))

    Public Sub New(ParamArray paramNombresFicheros() As String)
        Directory.CreateDirectory(Me.Ruta)
        For Each nombre As String In paramNombresFicheros
            File.WriteAllText(Me.Fichero(nombre).FullName, nombre)
        Next
    End Sub

    Public Function Fichero(paramNombre As String) As FileInfo
        Return New FileInfo(Path.Combine(Me.Ruta, paramNombre))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Me.Ruta, recursive:=True)
    End Sub

End Class
