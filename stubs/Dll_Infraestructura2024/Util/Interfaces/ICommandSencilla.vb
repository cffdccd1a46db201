' Stand-in for the author's library Dll_Infraestructura2024 (Util.Interfaces).
Namespace Util.Interfaces

    ''' <summary>
    ''' Orden sencilla al estilo CQS: se comprueba con CanExecute y se ejecuta con ExecuteTrabajo.
    ''' </summary>
    Public Interface ICommandSencilla
        Event CanExecuteChanged As EventHandler
        Function CanExecute() As Boolean
        Sub ExecuteTrabajo()
    End Interface

End Namespace
