Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Navigation
Imports Dll_Infraestructura2024.Util.Ini
Imports Dll_Infraestructura2024.Util.Log


''' <summary>
''' Create date:        2021.06.20
''' Last update date:   2021.10.13
''' Lest update date:   2022.01.29
''' Last update date:   2024.11.24
''' </summary>
Partial Public Class WindowMensajeNoHayPermisosDeEscritura
    Inherits Window

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub ButtonTerminar_Click(sender As Object, e As RoutedEventArgs)

        Me.Close()

    End Sub

    Private Sub HiperlinkMyGueb_Click(sender As Object, e As RoutedEventArgs)

        ExecuteHypeLink(sender)

    End Sub

    Private Sub ExecuteHypeLink(sender As Object)

        Try
            ' A sender that is not a Hyperlink throws here. That and any start failure fall into
            ' the empty Catch, so the click shows nothing.
            Dim hyperlink As Hyperlink = CType(sender, Hyperlink)

            If hyperlink IsNot Nothing Then
                ' Aquí, validamos la URL antes de navegar
                Dim fullUrl As String = hyperlink.NavigateUri.AbsoluteUri
                Dim uri = New Uri(fullUrl)

                ' An ill-formed address disables the link, so further clicks do nothing.
                If uri.IsWellFormedOriginalString() Then
                    ' Hypervínculo válido
                    Using proceso As New Process()
                        With proceso
                            .StartInfo.FileName = uri.AbsoluteUri
                            ' On .NET 8 a URL opens in the default browser only through the shell.
                            ' Using disposes the Process object, not the browser.
                            .StartInfo.UseShellExecute = True
                            .StartInfo.CreateNoWindow = True
                            .Start()
                        End With
                    End Using
                Else
                    ' Hypervínculo no válido
                    hyperlink.IsEnabled = False
                End If
            End If


        Catch ex As Exception

        End Try

    End Sub

    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)

        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri) With {.UseShellExecute = True})

    End Sub

End Class
