' Handles the Help menu actions of a WPF window. Instance methods open help dialogs as modal
' children of the window passed to the constructor. Shared methods open a web page, start a bug
' report or launch operating-system tools. Every dialog goes through AccionLanzaVentana, which
' attaches the owner when there is one and shows the dialog modally. Each tool launcher calls a
' Try method that returns a ValidationResult, and sends a failed result to AuxiliarMensajeBox.
' Disposing only drops the owner reference.
Imports System.Windows
Imports System.Windows.Controls

Imports Dll_Infraestructura2024.Util.Command
Imports Dll_Infraestructura2024.Util.Log
Imports Dll_Infraestructura2024.Util.Lanzar


''' <summary>
''' Each instance holds one owner window, and the shared members work without an instance.
''' </summary>
Friend NotInheritable Class WpfMenuAyuda
    Implements IDisposable

    ''' <summary>
    ''' May be Nothing, and then the dialogs open without an owner.
    ''' </summary>
    Private Property Owner As Window
    Private _disposedValue As Boolean
    ''' <summary>
    ''' Shared across all instances, so once any instance opens the contents help the flag stays
    ''' False for the rest of the process.
    ''' </summary>
    Private Shared SEMAFORO_SUENA_HELP As Boolean = True

    Public Sub New(paramVentanaPadre As Window)
        Me.Owner = Nothing
        Me.Owner = paramVentanaPadre
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the user closes the dialog, so Close runs afterwards and each dialog
    ''' instance is used once. A Nothing window is ignored.
    ''' </summary>
    Private Sub AccionLanzaVentana(paramVentanaQueSeMuestra As Window)
        If paramVentanaQueSeMuestra IsNot Nothing Then
            With paramVentanaQueSeMuestra
                If Me.Owner IsNot Nothing Then .Owner = Me.Owner
                .ShowDialog()
                .Close()
            End With
        End If
    End Sub

    Friend Sub AccionMenuAyudaContenidos()
        ' Cleared the first time the contents help is opened, and later calls leave it False.
        If SEMAFORO_SUENA_HELP Then SEMAFORO_SUENA_HELP = False
        Dim ventana As New WindowAyudaContenidos()
        AccionLanzaVentana(ventana)
    End Sub

    ''' <summary>
    ''' Needs no owner window. It opens the page through a command object, and on any exception it
    ''' writes the message to the application log instead of showing it to the user.
    ''' </summary>
    Friend Shared Sub AccionMenuAyudaWikypedia()
        Try
            Using comando As New InternetProcessStartUrlCommnad()
                comando.Execute("https://es.wikipedia.org/")
            End Using
        Catch ex As Exception
            ' The log is named after the module that contains this method.
            Using logAplicacion As New LogAplicacion2020(System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
                logAplicacion.WriteEntryError(ex.Message)
            End Using
        End Try
    End Sub

    Friend Sub AccionMenuAyudaLicencia()
        AccionLanzaVentana(New WindowAyudaLicencia())
    End Sub

    Friend Sub AccionMenuAyudaSoporteTecnico()
        AccionLanzaVentana(New WindowAyudaSiHaySoporteTecnico())
    End Sub

    Friend Sub AccionMenuAyudaAcercaDe()
        AccionLanzaVentana(New WindowAyudaAcercaDe())
    End Sub

    Friend Shared Sub AccionMenuAyudaInformarError()
        WpfLanzarCorreoInformarDeUnBug.InformarDeUnBug()
    End Sub

    ''' <summary>
    ''' Each tool launcher below follows the same pattern: it tries to start the tool and shows the
    ''' error text only when the returned result is invalid. Nothing is shown on success.
    ''' </summary>
    Public Shared Sub WpfLanzarAyudaHerramientaInformacionDelSistema()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAyudaHerramientaInformacionDelSistema.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaMonitorDeRecursos()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAyudaHerramientaMonitorDeRecursos.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaMonitorDeRendimiento()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAyudaHerramientaMonitorDeRendimiento.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaPanelDeControl()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrPanelDeControl.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaSimboloDelSistema()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAyudaHerramientaSimboloDelSistema.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaVersionWindows()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAyudaHerramientaVersionWindows.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfLanzarAyudaHerramientaDiagnosticoDirectX()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrDiagnosticoDirectX.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfAyudaAdministracionDeEquipos()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrAdministraciónDeEquipos.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfAyudaAdministracionDeDiscos()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrAdministradorDeDiscos.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfAyudaVisorDeEventos()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrVisorDeEventos.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    Public Shared Sub WpfAyudaWindowsPowerShell()
        Dim resultado As ValidationResult = Dll_Infraestructura2024.Util.Lanzar.WpfLanzarAydaHerrWindowsPowerShell.TryLanzarAyudaHerramienta()
        If Not resultado.IsValid Then AuxiliarMensajeBox(resultado.ErrorContent.ToString())
    End Sub

    ''' <summary>
    ''' Puts the text between a description header and an /Eof trailer, so "x" becomes three lines.
    ''' It then shows that as a modal error box with a single OK button, and the button result is
    ''' not used.
    ''' </summary>
    Private Shared Sub AuxiliarMensajeBox(paramMensaje As String)
        Dim titulo As String = "Problema"
        Dim mensaje As String
        Dim botones As MessageBoxButton
        Dim icono As MessageBoxImage
        Dim resultadoPorDefecto As MessageBoxResult
        Dim opciones As MessageBoxOptions
        Dim resultado As MessageBoxResult

        Using w As New IO.StringWriter()
            w.WriteLine("Descripción  : ")
            w.WriteLine(paramMensaje)
            w.WriteLine("/Eof")
            w.Flush()
            mensaje = w.ToString()
        End Using

        botones = MessageBoxButton.OK
        icono = MessageBoxImage.Error
        resultadoPorDefecto = MessageBoxResult.OK
        opciones = MessageBoxOptions.None
        resultado = MessageBox.Show(mensaje, titulo, botones, icono, resultadoPorDefecto, opciones)
    End Sub

#Region "IDisposable"

    ''' <summary>
    ''' True after the first Dispose call.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The flag is set before anything is released, so a second call does nothing. The owner
    ''' reference is dropped only when called through Dispose(), not when the argument is False.
    ''' </summary>
    Protected Sub Dispose(quienMeLLama As Boolean)
        If Not _disposedValue Then
            _disposedValue = True
            If quienMeLLama Then
                If Me.Owner IsNot Nothing Then Me.Owner = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releases through Dispose(True), then tells the GC not to run a finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
