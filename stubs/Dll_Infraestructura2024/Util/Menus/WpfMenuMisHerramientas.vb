' Stand-in for the author's library Dll_Infraestructura2024 (Util.Menus): the Herramientas menu's
' launchers.
Namespace Util.Menus

    Public NotInheritable Class WpfMenuMisHerramientas

        Public Shared Sub AccionMenuHerramientasCalculadora()
            AuxLanzar("calc.exe")
        End Sub

        Public Shared Sub AccionMenuHerramientasBlokDeNotas()
            AuxLanzar("notepad.exe")
        End Sub

        ''' <summary>
        ''' Abre el navegador por defecto.
        ''' </summary>
        Public Shared Sub AccionMenuHerramientasNavegador()
            AuxLanzar("https://www.google.com/")
        End Sub

        Private Shared Sub AuxLanzar(paramPrograma As String)
            Lanzar.LanzadorProceso.LanzarOAnotar(NameOf(WpfMenuMisHerramientas), paramPrograma)
        End Sub

    End Class

End Namespace
