' Inverts a Boolean for WPF bindings in both directions. The shared overloads do the plain
' negation. The IValueConverter methods check the binding arguments, coerce the value with
' System.Convert.ToBoolean and pass it to the shared Convert. A value that cannot be coerced
' yields DependencyProperty.UnsetValue instead of an exception, while a null value or a target
' type other than Boolean throws.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Namespace Util.Converter
<ValueConversion(GetType(Boolean), GetType(Boolean))>
Public Class BooleanToNotBooleanConverter
    Implements IValueConverter, IDisposable

#Region "IMPLEMENTACION DEL INTERFAZ DISPOSABLE "
    Private campoDisposedValue As Boolean
#End Region

    Public Sub New()
    End Sub

    Public Shared Function Convert(paramValorBoolean As Boolean) As Boolean
        Return Not paramValorBoolean
    End Function

    ''' <summary>
    ''' Negation is its own inverse, so converting back is the same operation: True maps to False in
    ''' either direction.
    ''' </summary>
    Public Shared Function ConvertBack(paramValorBoolean As Boolean) As Boolean
        Return Convert(paramValorBoolean)
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        If value Is Nothing Then
            Throw New ArgumentNullException("value", "El valor de entrada no debe de ser nulo")
        End If

        ' Only an exact Boolean target passes; a Nullable(Of Boolean) target is a different type
        ' and is rejected here.
        If targetType IsNot GetType(Boolean) Then
            Throw New ArgumentException("El tipo convertido tiene que ser exactamente [System.Boolean] ", "targetType")
        End If

        Try
            ' ToBoolean accepts Booleans, numbers (zero is False) and the strings "True" or
            ' "False" in any case; for example, 0 becomes False and is returned as True.
            Return Convert(System.Convert.ToBoolean(value))

        Catch ex As Exception
            ' Any coercion failure, such as the string "yes", ends here instead of propagating to
            ' the binding.
            Return DependencyProperty.UnsetValue
        End Try

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        If value Is Nothing Then
            Throw New ArgumentNullException("value", "El valor de entrada no debe de ser nulo")
        End If

        If targetType IsNot GetType(Boolean) Then
            Throw New ArgumentException("El tipo convertido tiene que ser exactamente [System.Boolean] ", "targetType")
        End If

        Try
            ' Calls the shared Convert on purpose, because the reverse of a negation is another
            ' negation.
            Return Convert(System.Convert.ToBoolean(value))

        Catch ex As Exception
            Return DependencyProperty.UnsetValue
        End Try

    End Function

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return campoDisposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(paramQuienMeLLama As Boolean)

        ' Repeated calls return early, so the disposal steps run at most once.
        If campoDisposedValue Then
            Return
        End If

        If paramQuienMeLLama Then
            campoDisposedValue = True
            MyBase.Finalize()
        End If

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(paramQuienMeLLama:=True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
