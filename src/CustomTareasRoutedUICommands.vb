''' <summary>
''' Órdenes de los botones del control principal (Uc_BuscarReemplazarNombresFicheros).
''' </summary>
Public NotInheritable Class CustomTareasRoutedUICommands

#Region "Botones de las tareas"
    ''' <summary>
    ''' Same pattern as the menu commands: button text, a name that NameOf keeps equal to the field,
    ''' and one shared instance per command owned by CustomTareasRoutedUICommands.
    ''' </summary>
    Public Shared ReadOnly BotonRecargarFicherosOriginales As New RoutedUICommand("Recargar ficheros", NameOf(BotonRecargarFicherosOriginales), GetType(CustomTareasRoutedUICommands))
    Public Shared ReadOnly BotonBuscarCoincidencias As New RoutedUICommand("Buscar coincidencias", NameOf(BotonBuscarCoincidencias), GetType(CustomTareasRoutedUICommands))
    Public Shared ReadOnly BotonBuscarNombresRepetidos As New RoutedUICommand("Buscar nombres repetidos", NameOf(BotonBuscarNombresRepetidos), GetType(CustomTareasRoutedUICommands))
    Public Shared ReadOnly BotonAceptar As New RoutedUICommand("Aceptar", NameOf(BotonAceptar), GetType(CustomTareasRoutedUICommands))
    Public Shared ReadOnly BotonCancelar As New RoutedUICommand("Cancelar", NameOf(BotonCancelar), GetType(CustomTareasRoutedUICommands))
    ''' <summary>
    ''' BotonCancelar and BotonClose are distinct command objects, with the labels Cancelar and
    ''' Cerrar.
    ''' </summary>
    Public Shared ReadOnly BotonClose As New RoutedUICommand("Cerrar", NameOf(BotonClose), GetType(CustomTareasRoutedUICommands))
#End Region

End Class
