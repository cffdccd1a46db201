' Stand-in for the author's library Dll_Infraestructura2024 (Util.Log): the report log of a task,
' written line by line into a file that the task chooses.
Imports System.IO

Namespace Util.Log

    ''' <summary>
    ''' Log de informe de un proceso.
    ''' </summary>
    Public Interface ILogSencillo2020
        Sub WriteEntry(paramTexto As String)
        Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object)
        Sub WriteEntryInfo(paramTexto As String)
        Sub WriteEntryWarning(paramTexto As String)
        Sub WriteEntryError(paramTexto As String)
        Sub Close()
    End Interface

    ''' <summary>
    ''' Escribe cada entrada como una línea del fichero que recibe; las entradas se añaden al final.
    ''' </summary>
    Public Class LogSencillo2020
        Implements ILogSencillo2020

        Private ReadOnly campoBloqueo As New Object
        Private campoEscritor As StreamWriter

        Public Sub New(paramFichero As FileInfo)
            Me.campoEscritor = New StreamWriter(paramFichero.FullName, append:=True) With {.AutoFlush = True}
        End Sub

#Region "Escritura"
        Public Sub WriteEntry(paramTexto As String) Implements ILogSencillo2020.WriteEntry
            SyncLock Me.campoBloqueo
                If Me.campoEscritor IsNot Nothing Then Me.campoEscritor.WriteLine(paramTexto)
            End SyncLock
        End Sub

        Public Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry
            Me.WriteEntry(String.Format(paramFormato, paramArgumentos))
        End Sub

        Public Sub WriteEntryInfo(paramTexto As String) Implements ILogSencillo2020.WriteEntryInfo
            Me.WriteEntry("[Info] " & paramTexto)
        End Sub

        Public Sub WriteEntryWarning(paramTexto As String) Implements ILogSencillo2020.WriteEntryWarning
            Me.WriteEntry("[Warning] " & paramTexto)
        End Sub

        Public Sub WriteEntryError(paramTexto As String) Implements ILogSencillo2020.WriteEntryError
            Me.WriteEntry("[Error] " & paramTexto)
        End Sub

        Public Sub Close() Implements ILogSencillo2020.Close
            SyncLock Me.campoBloqueo
                If Me.campoEscritor IsNot Nothing Then
                    Me.campoEscritor.Dispose()
                    Me.campoEscritor = Nothing
                End If
            End SyncLock
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Log que no escribe nada: se usa cuando el informe está desactivado.
    ''' </summary>
    Public Class LogSencillo2020Null
        Implements ILogSencillo2020

        Public Sub WriteEntry(paramTexto As String) Implements ILogSencillo2020.WriteEntry
        End Sub
        Public Sub WriteEntry(paramFormato As String, ParamArray paramArgumentos() As Object) Implements ILogSencillo2020.WriteEntry
        End Sub
        Public Sub WriteEntryInfo(paramTexto As String) Implements ILogSencillo2020.WriteEntryInfo
        End Sub
        Public Sub WriteEntryWarning(paramTexto As String) Implements ILogSencillo2020.WriteEntryWarning
        End Sub
        Public Sub WriteEntryError(paramTexto As String) Implements ILogSencillo2020.WriteEntryError
        End Sub
        Public Sub Close() Implements ILogSencillo2020.Close
        End Sub

    End Class

End Namespace
