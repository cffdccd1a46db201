' Stand-in for the author's library Dll_Infraestructura2024 (Util.Numeros): progress event data and
' thread-safe named counters.
Imports System.Collections.Concurrent

Namespace Util.Numeros

    ''' <summary>
    ''' Avance de un proceso: ValorParcial de Valor100Por100, con un texto identificador.
    ''' </summary>
    Public Class PorcentajeRealizadoEventArgs
        Inherits EventArgs
        Implements IDisposable

        Public Property ValorParcial As Int64
        Public Property Valor100Por100 As Int64
        Public Property Identificador As String

        Public Sub New(paramRealizado As Int64, paramTotal As Int64, paramTexto As String)
            Me.ValorParcial = paramRealizado
            Me.Valor100Por100 = paramTotal
            Me.Identificador = paramTexto
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Identificador = Nothing
        End Sub

    End Class

    Public Interface IDiccionarioContadores
        Inherits IDisposable
        Property ValorEntradaNombreDeEsteContador As String
        Sub SumarUnoTotalTratados()
        Sub SumarUnoTotalAceptados()
        Sub SumarUnoTotalRechazados()
        Sub SumarUno(paramClave As String)
        Sub AddOrUpdate(paramClave As String, paramValor As Int64)
        Function GetValorTotalTratados() As Int64
        Function GetValorTotalRechazados() As Int64
        Function ToInforme() As String
        Function ToClone() As DiccionarioContadores
    End Interface

    ''' <summary>
    ''' Contadores con nombre; se pueden sumar desde varios hilos a la vez.
    ''' </summary>
    Public Class DiccionarioContadores
        Implements IDiccionarioContadores

        Private Const TOTAL_TRATADOS As String = "Total Tratados"
        Private Const TOTAL_ACEPTADOS As String = "Total Aceptados"
        Private Const TOTAL_RECHAZADOS As String = "Total Rechazados"

        Private ReadOnly campoContadores As New ConcurrentDictionary(Of String, Int64)

        Public Property ValorEntradaNombreDeEsteContador As String = String.Empty Implements IDiccionarioContadores.ValorEntradaNombreDeEsteContador

        Public Shared Function CreateNew() As DiccionarioContadores
            Return New DiccionarioContadores
        End Function

#Region "Contar"
        Public Sub SumarUno(paramClave As String) Implements IDiccionarioContadores.SumarUno
            Me.campoContadores.AddOrUpdate(paramClave, 1, Function(k, v) v + 1)
        End Sub

        Public Sub SumarUnoTotalTratados() Implements IDiccionarioContadores.SumarUnoTotalTratados
            Me.SumarUno(TOTAL_TRATADOS)
        End Sub

        Public Sub SumarUnoTotalAceptados() Implements IDiccionarioContadores.SumarUnoTotalAceptados
            Me.SumarUno(TOTAL_ACEPTADOS)
        End Sub

        Public Sub SumarUnoTotalRechazados() Implements IDiccionarioContadores.SumarUnoTotalRechazados
            Me.SumarUno(TOTAL_RECHAZADOS)
        End Sub

        Public Sub AddOrUpdate(paramClave As String, paramValor As Int64) Implements IDiccionarioContadores.AddOrUpdate
            Me.campoContadores(paramClave) = paramValor
        End Sub

        Public Function GetValorTotalTratados() As Int64 Implements IDiccionarioContadores.GetValorTotalTratados
            Return Me.campoContadores.GetValueOrDefault(TOTAL_TRATADOS)
        End Function

        Public Function GetValorTotalRechazados() As Int64 Implements IDiccionarioContadores.GetValorTotalRechazados
            Return Me.campoContadores.GetValueOrDefault(TOTAL_RECHAZADOS)
        End Function
#End Region

        ''' <summary>
        ''' Los contadores como texto, uno por línea y en orden de nombre.
        ''' </summary>
        Public Function ToInforme() As String Implements IDiccionarioContadores.ToInforme
            Using sw As New IO.StringWriter(Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("---- Contadores [{0}]", Me.ValorEntradaNombreDeEsteContador)
                For Each par In Me.campoContadores.OrderBy(Function(p) p.Key)
                    sw.WriteLine("{0,-40}: [{1}]", par.Key, par.Value)
                Next
                Return sw.ToString()
            End Using
        End Function

        Public Function ToClone() As DiccionarioContadores Implements IDiccionarioContadores.ToClone
            Dim copia As New DiccionarioContadores With {.ValorEntradaNombreDeEsteContador = Me.ValorEntradaNombreDeEsteContador}
            For Each par In Me.campoContadores
                copia.campoContadores(par.Key) = par.Value
            Next
            Return copia
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.campoContadores.Clear()
        End Sub

    End Class

End Namespace
