' Stand-in for the author's library Dll_Infraestructura2024 (Util.Lanzar): launchers of the Windows
' tools that the help menu offers, and the bug-report mail.
Imports System.Windows.Controls

Namespace Util.Lanzar

    Public NotInheritable Class WpfLanzarAyudaHerramientaInformacionDelSistema
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("msinfo32.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrDiagnosticoDirectX
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("dxdiag.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAyudaHerramientaMonitorDeRecursos
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("resmon.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAyudaHerramientaMonitorDeRendimiento
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("perfmon.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrPanelDeControl
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("control.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAyudaHerramientaSimboloDelSistema
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("cmd.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAyudaHerramientaVersionWindows
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("winver.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrAdministraciónDeEquipos
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("compmgmt.msc")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrAdministradorDeDiscos
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("diskmgmt.msc")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrVisorDeEventos
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("eventvwr.msc")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarAydaHerrWindowsPowerShell
        Public Shared Function TryLanzarAyudaHerramienta() As ValidationResult
            Return LanzadorProceso.TryLanzar("powershell.exe")
        End Function
    End Class

    Public NotInheritable Class WpfLanzarCorreoInformarDeUnBug

        ''' <summary>
        ''' Abre un mensaje nuevo (mailto:, sin destinatario) sobre el programa en curso. Si no se puede
        ''' abrir, lo anota en el log de la aplicación.
        ''' </summary>
        Public Shared Sub InformarDeUnBug()
            Dim programa As String = Reflection.Assembly.GetEntryAssembly()?.GetName().Name
            Dim asunto As String = Uri.EscapeDataString($"Informe de un error en [{programa}]")
            LanzadorProceso.LanzarOAnotar(NameOf(WpfLanzarCorreoInformarDeUnBug), $"mailto:?subject={asunto}")
        End Sub

    End Class

End Namespace
