' Stand-in for the author's control library Wpf_Dll_Libreria_2024: the folder picker.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' La carpeta elegida en un texto de sólo lectura, un botón que la elige y otro que la borra.
''' </summary>
Public Class UC_OpenFolder2024
    Inherits UserControl

    Private ReadOnly campoTexto As New TextBox With {.IsReadOnly = True, .VerticalContentAlignment = VerticalAlignment.Center}

    Public Shared ReadOnly ZValueChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZValueChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_OpenFolder2024))
    Public Shared ReadOnly ZBotonBorrarPulsadoEvent As RoutedEvent = EventManager.RegisterRoutedEvent("ZBotonBorrarPulsado", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(UC_OpenFolder2024))

    Public Sub New()
        Dim botonElegir As New Button With {.Content = "Directorio...", .Margin = New Thickness(4, 0, 0, 0), .Padding = New Thickness(6, 2, 6, 2)}
        Dim botonBorrar As New Button With {.Content = "X", .Margin = New Thickness(4, 0, 0, 0), .Padding = New Thickness(6, 2, 6, 2), .ToolTip = "Borrar"}
        AddHandler botonElegir.Click, AddressOf AuxElegirCarpeta
        AddHandler botonBorrar.Click, Sub() Me.RaiseEvent(New RoutedEventArgs(ZBotonBorrarPulsadoEvent, Me))
        AddHandler Me.campoTexto.TextChanged, Sub() Me.RaiseEvent(New RoutedEventArgs(ZValueChangedEvent, Me))
        Dim panel As New DockPanel
        DockPanel.SetDock(botonBorrar, Dock.Right)
        DockPanel.SetDock(botonElegir, Dock.Right)
        panel.Children.Add(botonBorrar)
        panel.Children.Add(botonElegir)
        panel.Children.Add(Me.campoTexto)
        Me.Content = panel
    End Sub

    Private Sub AuxElegirCarpeta(sender As Object, e As RoutedEventArgs)
        Dim dialogo As New Microsoft.Win32.OpenFolderDialog With {.Title = "Directorio"}
        If Not String.IsNullOrWhiteSpace(Me.ZText) Then dialogo.InitialDirectory = Me.ZText
        If dialogo.ShowDialog(Window.GetWindow(Me)) = True Then Me.ZText = dialogo.FolderName
    End Sub

#Region "Propiedades y eventos"
    Public Property ZText As String
        Get
            Return Me.campoTexto.Text
        End Get
        Set(value As String)
            Me.campoTexto.Text = value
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

    Public Custom Event ZBotonBorrarPulsado As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            Me.AddHandler(ZBotonBorrarPulsadoEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            Me.RemoveHandler(ZBotonBorrarPulsadoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event
#End Region

End Class
