Option Explicit On
Option Strict On
Option Infer On

Imports Dll_Infraestructura2024.Util.Interfaces

Namespace Util.Menus
Public Class StatusBarTextoCopyrightCQS
    Implements ICommandSencilla
    Implements System.IDisposable

    ''' <summary>
    ''' First year of the range: up to and including this year only the current year is printed, and
    ''' afterwards the text shows this year followed by the current year.
    ''' </summary>
    Private Const AÑO_INICIO As Integer = 2024

#Region " PROPIEDADES "

    Public ReadOnly Property GetTextoCopyright As String = String.Empty

#End Region

#Region " CONSTRUCTOR "

    Public Shared Function CreateNew() As StatusBarTextoCopyrightCQS
        Return New StatusBarTextoCopyrightCQS()
    End Function

#End Region

#Region " FUNCIONES/SUBRUTINAS "

    Private Function GenerarTextoCopyright() As String

        Dim vTexto As String = String.Empty

        ' Years before AÑO_INICIO and AÑO_INICIO itself give the same single-year text; in 2024 it
        ' ends in just 2024.
        If DateTime.Now.Year < AÑO_INICIO Then

            vTexto = String.Format(format:=" Copyright © Desde [1997] - Quadedex ('evsatix') RalraRia - {0:0000}",
                         arg0:=DateTime.Now.Year)

        End If

        If DateTime.Now.Year = AÑO_INICIO Then

            vTexto = String.Format(format:=" Copyright © Desde [1997] - Quadedex ('evsatix') RalraRia - {0:0000}",
                         arg0:=DateTime.Now.Year)

        End If

        ' Example: in 2026 the text ends in "2024 - 2026".
        If DateTime.Now.Year > AÑO_INICIO Then

            vTexto = String.Format(format:=" Copyright © Desde [1997] - Quadedex ('evsatix') RalraRia - {0:0000} - {1:0000}",
                         arg0:=AÑO_INICIO,
                         arg1:=DateTime.Now.Year)

        End If

        ' Stored in the property's backing field because ExecuteTrabajo discards the return value,
        ' so the property is the only way the text reaches callers.
        _GetTextoCopyright = vTexto

        Return vTexto

    End Function

#End Region

#Region " EVENTOS DE LA INTERFAZ ICommand "

    Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

    Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
        Return True
    End Function

    Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo

        GenerarTextoCopyright()

    End Sub

#End Region

#Region " IMPLEMENTACION DEL INTERFAZ DISPOSABLE "

    Private campoDisposedValue As Boolean

    Public Sub New()
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)

        If campoDisposedValue Then
            Return
        End If

        ' Only an explicit Dispose clears the text and marks the instance; the finalizer branch
        ' does nothing.
        If paramQuienMeLLama Then
            campoDisposedValue = True
            '============================
            '=== Libera los recursos Administrados
            '============================

            _GetTextoCopyright = Nothing

        Else
            '=== Codigo para liberar los recuros no administrados al ser llamado por el finalizador.
            '=== Ojo. No tocar ningún objeto gestionado. Solo se pueden usar los tipos primitivos de .net
        End If


    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(paramQuienMeLLama:=True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


End Class
End Namespace
