' Stand-in for the author's library Dll_Infraestructura2024 (Util.Command): opens a URL.
Imports System.Windows.Controls

Namespace Util.Command

    Public Class InternetProcessStartUrlCommnad
        Implements IDisposable

        ''' <summary>
        ''' Cómo ha ido el último Execute.
        ''' </summary>
        Public Property ResultadoOperacion As ValidationResult = New ValidationResult(False, "Proceso [Execute] no ejecutado")

        ''' <summary>
        ''' Abre la dirección con el programa que el shell le asocia (el navegador).
        ''' </summary>
        Public Sub Execute(paramUrl As String)
            Me.ResultadoOperacion = Lanzar.LanzadorProceso.TryLanzar(paramUrl)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
