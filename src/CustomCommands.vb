''' <summary>
''' Órdenes de los menús de la ventana principal (MainWindowMenus). Su texto es el que muestra
''' cada opción del menú.
''' </summary>
Public NotInheritable Class CustomCommands

#Region "Menú Ventana"
    ''' <summary>
    ''' Each RoutedUICommand gets its display text, a name that NameOf takes from the field itself
    ''' (so renaming the field renames the command), and CustomCommands as owner type.
    ''' </summary>
    Public Shared ReadOnly MenuVentanaSiempreVisibleCmd As New RoutedUICommand("Siempre visible", NameOf(MenuVentanaSiempreVisibleCmd), GetType(CustomCommands))
#End Region

#Region "Menú Herramientas"
    ''' <summary>
    ''' Shared ReadOnly, so the program holds one instance of each command, and every menu item and
    ''' handler bound to it refers to that same object.
    ''' </summary>
    Public Shared ReadOnly MenuHerramientasCalculadoraCmd As New RoutedUICommand("Calculadora", NameOf(MenuHerramientasCalculadoraCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuHerramientasNotepadCmd As New RoutedUICommand("Bloc de notas", NameOf(MenuHerramientasNotepadCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuHerramientasNavegadorCmd As New RoutedUICommand("Navegador", NameOf(MenuHerramientasNavegadorCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuHerramientasOpcionesCmd As New RoutedUICommand("Opciones", NameOf(MenuHerramientasOpcionesCmd), GetType(CustomCommands))
    ''' <summary>
    ''' Unlike its neighbours, this field has no Cmd suffix, and the command name produced by NameOf
    ''' lacks it as well.
    ''' </summary>
    Public Shared ReadOnly MenuHerramientasEscribirLog As New RoutedUICommand("Escribir los ficheros de log", NameOf(MenuHerramientasEscribirLog), GetType(CustomCommands))
    ''' <summary>
    ''' The command name is the field name exactly as written, RC prefix included.
    ''' </summary>
    Public Shared ReadOnly RCMenuHerramientasComprobarNombresDIFICmd As New RoutedUICommand("Comprobar nombres de directorios y ficheros", NameOf(RCMenuHerramientasComprobarNombresDIFICmd), GetType(CustomCommands))
#End Region

#Region "Menú Ayuda"
    ''' <summary>
    ''' Text is what a WPF MenuItem shows as its header when the item sets no Header of its own, so
    ''' the visible label is changed here.
    ''' </summary>
    Public Shared ReadOnly MenuAyudaContenidosCmd As New RoutedUICommand("Contenidos", NameOf(MenuAyudaContenidosCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaWikipediaPaginaInicioCmd As New RoutedUICommand("Página de inicio", NameOf(MenuAyudaWikipediaPaginaInicioCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaLicenciaCmd As New RoutedUICommand("Licencia", NameOf(MenuAyudaLicenciaCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaSoporteTecnicoCmd As New RoutedUICommand("Soporte técnico", NameOf(MenuAyudaSoporteTecnicoCmd), GetType(CustomCommands))
    ''' <summary>
    ''' The labels of this command, MenuAyudaInformacionDeWindowsCmd and MenuAyudaVersionWindowsCmd
    ''' are close, but each field is a separate command object, so a binding must name the exact
    ''' field.
    ''' </summary>
    Public Shared ReadOnly MenuAyudaInformacionSistemaWinInstaladoCmd As New RoutedUICommand("Información del sistema instalado", NameOf(MenuAyudaInformacionSistemaWinInstaladoCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaInformarErrorCmd As New RoutedUICommand("Informar de un error", NameOf(MenuAyudaInformarErrorCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaProporcionarSugerenciaCmd As New RoutedUICommand("Proporcionar una sugerencia", NameOf(MenuAyudaProporcionarSugerenciaCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaAcercaDeCmd As New RoutedUICommand("Acerca de", NameOf(MenuAyudaAcercaDeCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaInformacionDeWindowsCmd As New RoutedUICommand("Información de Windows", NameOf(MenuAyudaInformacionDeWindowsCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaInformacionSistemaDxDiagCmd As New RoutedUICommand("Diagnóstico de DirectX", NameOf(MenuAyudaInformacionSistemaDxDiagCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaAdministracionDeEquiposCmd As New RoutedUICommand("Administración de equipos", NameOf(MenuAyudaAdministracionDeEquiposCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaAdministracionDeDiscosCmd As New RoutedUICommand("Administración de discos", NameOf(MenuAyudaAdministracionDeDiscosCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaMonitorDeRecursosCmd As New RoutedUICommand("Monitor de recursos", NameOf(MenuAyudaMonitorDeRecursosCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaMonitorDeRendimientoCmd As New RoutedUICommand("Monitor de rendimiento", NameOf(MenuAyudaMonitorDeRendimientoCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaPanelDeControlCmd As New RoutedUICommand("Panel de control", NameOf(MenuAyudaPanelDeControlCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaSimboloDelSistemaCmd As New RoutedUICommand("Símbolo del sistema", NameOf(MenuAyudaSimboloDelSistemaCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaVersionWindowsCmd As New RoutedUICommand("Versión de Windows", NameOf(MenuAyudaVersionWindowsCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaVisorDeEventosCmd As New RoutedUICommand("Visor de eventos", NameOf(MenuAyudaVisorDeEventosCmd), GetType(CustomCommands))
    Public Shared ReadOnly MenuAyudaWindowsPowerShellCmd As New RoutedUICommand("Windows PowerShell", NameOf(MenuAyudaWindowsPowerShellCmd), GetType(CustomCommands))
#End Region

End Class
