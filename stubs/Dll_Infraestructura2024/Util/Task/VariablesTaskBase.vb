' Stand-in for the author's library Dll_Infraestructura2024 (Util.Task): the base of the CQS tasks.
Imports System.Threading
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.Numeros

Namespace Util.Task

    ''' <summary>
    ''' Variables comunes de las tareas CQS: avance, cancelación, estado y resultado.
    ''' </summary>
    Public Class VariablesTaskBase
        Implements IDisposable

#Region "Seguimiento"
        Public Property Progress As IProgress(Of PorcentajeRealizadoEventArgs)
        Public Property TokenCancelacion As CancellationToken
        Public Property TaskStatus As System.Threading.Tasks.TaskStatus = System.Threading.Tasks.TaskStatus.Created
        Public Property IsBusy As Boolean
        Public Property ResultadoValidacion As ValidationResult = New ValidationResult(False, "Proceso [ExecuteTrabajo] no ejecutado")

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Me.ResultadoValidacion IsNot Nothing AndAlso Me.ResultadoValidacion.IsValid
            End Get
        End Property

        Protected campoPorcentajeTareaRealizada As Int64 = 0
        Protected campoPorcentajeValor100x100Trabajo As Int64 = 100
        ''' <summary>
        ''' Un único objeto de avance que la tarea rellena y comunica en cada Report.
        ''' </summary>
        Protected ProcentajeEvent As New PorcentajeRealizadoEventArgs(0, 100, String.Empty)
#End Region

#Region "IDisposable"
        Private campoDisposedValue As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.campoDisposedValue
            End Get
        End Property

        Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)
            If Not Me.campoDisposedValue AndAlso paramQuienMeLLama Then
                Me.campoDisposedValue = True
                Me.Progress = Nothing
                Me.ProcentajeEvent.Dispose()
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
