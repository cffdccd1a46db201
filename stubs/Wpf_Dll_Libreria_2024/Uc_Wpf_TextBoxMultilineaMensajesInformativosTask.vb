' Stand-in for the author's control library Wpf_Dll_Libreria_2024: the process report box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Dll_Infraestructura2024.Util.Numeros

''' <summary>
''' Informe de sólo lectura de varias líneas, con una barra de avance y un título debajo
''' (ZTextUnderText). Sus miembros pueden llamarse desde otros hilos: pasan el trabajo al Dispatcher.
''' </summary>
Public Class Uc_Wpf_TextBoxMultilineaMensajesInformativosTask
    Inherits UserControl

    Private ReadOnly campoTexto As New TextBox With {.IsReadOnly = True, .TextWrapping = TextWrapping.Wrap, .AcceptsReturn = True, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
    Private ReadOnly campoBarra As New ProgressBar With {.Height = 14, .Minimum = 0, .Maximum = 100}
    Private ReadOnly campoIdentificador As New TextBlock With {.TextTrimming = TextTrimming.CharacterEllipsis}
    Private ReadOnly campoTitulo As New TextBlock With {.Foreground = Brushes.Gray}
    Private ReadOnly campoMarco As New Border

    Public Sub New()
        Dim panel As New DockPanel
        For Each abajo As UIElement In {Me.campoTitulo, Me.campoIdentificador, Me.campoBarra}
            DockPanel.SetDock(abajo, Dock.Bottom)
            panel.Children.Add(abajo)
        Next
        panel.Children.Add(Me.campoTexto)
        Me.campoMarco.Child = panel
        Me.Content = Me.campoMarco
        AddHandler Me.Loaded, Sub()
                                  If Me.ZAutoFocus Then Me.campoTexto.Focus()
                              End Sub
    End Sub

    ''' <summary>
    ''' Ejecuta la acción en el hilo del control.
    ''' </summary>
    Private Sub AuxEnHiloDelControl(paramAccion As Action)
        If Me.Dispatcher.CheckAccess() Then
            paramAccion()
        Else
            Me.Dispatcher.Invoke(paramAccion)
        End If
    End Sub

#Region "Propiedades que fija el XAML"
    Public Property ZAutoFocus As Boolean

    Public Property ZBorde As Boolean
        Get
            Return Me.campoMarco.BorderThickness.Left > 0
        End Get
        Set(value As Boolean)
            Me.campoMarco.BorderBrush = Brushes.Gray
            Me.campoMarco.BorderThickness = New Thickness(If(value, 1, 0))
        End Set
    End Property

    Public Property ZTextUnderText As String
        Get
            Return Me.campoTitulo.Text
        End Get
        Set(value As String)
            Me.campoTitulo.Text = value
        End Set
    End Property
#End Region

#Region "Informe"
    ''' <summary>
    ''' Sustituye todo el texto del informe.
    ''' </summary>
    Public Property ZText As String
        Get
            Dim texto As String = Nothing
            AuxEnHiloDelControl(Sub() texto = Me.campoTexto.Text)
            Return texto
        End Get
        Set(value As String)
            AuxEnHiloDelControl(Sub() Me.campoTexto.Text = value)
        End Set
    End Property

    ''' <summary>
    ''' Añade una línea al informe.
    ''' </summary>
    Public Property ZTextoInformes As String
        Get
            Return Me.ZText
        End Get
        Set(value As String)
            AuxEnHiloDelControl(Sub()
                                    If Me.campoTexto.Text.Length > 0 Then Me.campoTexto.AppendText(Environment.NewLine)
                                    Me.campoTexto.AppendText(value)
                                    Me.campoTexto.ScrollToEnd()
                                End Sub)
        End Set
    End Property

    Public Sub ZClear()
        AuxEnHiloDelControl(Sub()
                                Me.campoTexto.Clear()
                                Me.campoBarra.Value = 0
                                Me.campoIdentificador.Text = String.Empty
                            End Sub)
    End Sub

    ''' <summary>
    ''' Mueve la barra a ValorParcial de Valor100Por100 y muestra el identificador.
    ''' </summary>
    Public Sub ZActualizaDatos(paramPorcentaje As PorcentajeRealizadoEventArgs)
        If paramPorcentaje Is Nothing Then Exit Sub
        Dim parcial As Long = paramPorcentaje.ValorParcial
        Dim total As Long = paramPorcentaje.Valor100Por100
        Dim identificador As String = paramPorcentaje.Identificador
        AuxEnHiloDelControl(Sub()
                                Me.campoBarra.Maximum = Math.Max(1, total)
                                Me.campoBarra.Value = Math.Min(parcial, Me.campoBarra.Maximum)
                                Me.campoIdentificador.Text = identificador
                            End Sub)
    End Sub

    ''' <summary>
    ''' Lleva la barra al final; el argumento puede ser Nothing.
    ''' </summary>
    Public Sub ZActualizaDatosProcesoTerminado(paramPorcentaje As PorcentajeRealizadoEventArgs)
        AuxEnHiloDelControl(Sub()
                                Me.campoBarra.Value = Me.campoBarra.Maximum
                                If paramPorcentaje IsNot Nothing Then Me.campoIdentificador.Text = paramPorcentaje.Identificador
                            End Sub)
    End Sub
#End Region

End Class
