' A button click opens MainWindowMenus, shows it, and then closes this window.
Imports System.Windows
Imports System.Windows.Controls.Primitives

Class MainWindow

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        LanzarVentanaMain()
    End Sub

    Private Sub LanzarVentanaMain()
        Dim ventanaMain = New MainWindowMenus()
        ventanaMain.Show()
        Me.Close()
    End Sub
End Class
