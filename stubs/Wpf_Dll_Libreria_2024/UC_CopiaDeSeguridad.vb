' Stand-in for the author's control library Wpf_Dll_Libreria_2024: the backup-copy switch and folder.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Una casilla para hacer la copia de seguridad y la ruta del directorio donde se hace.
''' </summary>
Public Class UC_CopiaDeSeguridad
    Inherits UserControl

    Private ReadOnly campoCasilla As New CheckBox With {.Content = "Hacer copia de seguridad en", .IsChecked = True, .VerticalAlignment = VerticalAlignment.Center}
    Private ReadOnly campoRuta As New TextBox With {.IsReadOnly = True, .Margin = New Thickness(6, 0, 0, 0)}

    Public Sub New()
        Dim panel As New DockPanel
        DockPanel.SetDock(Me.campoCasilla, Dock.Left)
        panel.Children.Add(Me.campoCasilla)
        panel.Children.Add(Me.campoRuta)
        Me.Content = panel
    End Sub

    Public Property ZCheckBoxHacerCopiasDeSeguridad As Boolean
        Get
            Return Me.campoCasilla.IsChecked = True
        End Get
        Set(value As Boolean)
            Me.campoCasilla.IsChecked = value
        End Set
    End Property

    Public Property ZDirectorioDondeSeHaceLaCopia As String
        Get
            Return Me.campoRuta.Text
        End Get
        Set(value As String)
            Me.campoRuta.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Vacía la ruta y deja la copia activada, como empieza el programa.
    ''' </summary>
    Public Sub ZClear()
        Me.campoRuta.Clear()
        Me.campoCasilla.IsChecked = True
    End Sub

End Class
