' Stand-in for the author's control library Wpf_Dll_Libreria_2024: a captioned one-line text box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Un título (ZTextoCabecera) sobre un cuadro de texto de una línea. Required es el aviso que se ve
''' mientras el cuadro está vacío; ZBorde dibuja un borde; ZinicializaraVacio lo vacía al cargarse.
''' </summary>
Public Class Uc_Wpf_TxtBoxUnaLinea2020
    Inherits UserControl

    Private ReadOnly campoCabecera As New TextBlock With {.FontWeight = FontWeights.Bold}
    Private ReadOnly campoTexto As New TextBox
    Private ReadOnly campoAviso As New TextBlock With {.Foreground = Brushes.Gray, .IsHitTestVisible = False, .Margin = New Thickness(4, 1, 0, 0)}
    Private ReadOnly campoMarco As New Border

    Public Shared ReadOnly ZValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZValueChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(Uc_Wpf_TxtBoxUnaLinea2020))

    Public Sub New()
        Dim celda As New Grid
        celda.Children.Add(Me.campoTexto)
        celda.Children.Add(Me.campoAviso)
        Dim panel As New DockPanel
        DockPanel.SetDock(Me.campoCabecera, Dock.Top)
        panel.Children.Add(Me.campoCabecera)
        panel.Children.Add(celda)
        Me.campoMarco.Child = panel
        Me.Content = Me.campoMarco
        AddHandler Me.campoTexto.TextChanged, Sub()
                                                  Me.campoAviso.Visibility = If(Me.campoTexto.Text.Length = 0, Visibility.Visible, Visibility.Collapsed)
                                                  Me.RaiseEvent(New RoutedEventArgs(ZValueChangedEvent, Me))
                                              End Sub
        AddHandler Me.Loaded, Sub()
                                  If Me.ZinicializaraVacio Then Me.ZClear()
                              End Sub
    End Sub

#Region "Propiedades que fija el XAML"
    Public Property ZTextoCabecera As String
        Get
            Return Me.campoCabecera.Text
        End Get
        Set(value As String)
            Me.campoCabecera.Text = value
        End Set
    End Property

    Public Property Required As String
        Get
            Return Me.campoAviso.Text
        End Get
        Set(value As String)
            Me.campoAviso.Text = value
        End Set
    End Property

    Public Property ZBorde As Boolean
        Get
            Return Me.campoMarco.BorderThickness.Left > 0
        End Get
        Set(value As Boolean)
            Me.campoMarco.BorderBrush = Brushes.Gray
            Me.campoMarco.BorderThickness = New Thickness(If(value, 1, 0))
            Me.campoMarco.Padding = New Thickness(If(value, 4, 0))
        End Set
    End Property

    Public Property ZinicializaraVacio As Boolean
#End Region

#Region "Texto"
    Public Property ZText As String
        Get
            Return Me.campoTexto.Text
        End Get
        Set(value As String)
            Me.campoTexto.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Sustituye el texto seleccionado (o lo inserta en el cursor).
    ''' </summary>
    Public Property ZSelectedText As String
        Get
            Return Me.campoTexto.SelectedText
        End Get
        Set(value As String)
            Me.campoTexto.SelectedText = value
        End Set
    End Property

    Public Sub ZClear()
        Me.campoTexto.Clear()
    End Sub

    Public Custom Event ZValueChanged As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            Me.AddHandler(ZValueChangedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            Me.RemoveHandler(ZValueChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
#End Region

End Class
