''' <summary>
''' Records a build date on the assembly, parsed from the text given when the attribute is applied.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public Class FechaCompilacionAttribute
    Inherits Attribute

    Public Property FechaDeCompilacion As DateTime

    Public Sub New(paramFechaCompilacion As String)
        Me.FechaDeCompilacion = DateTime.Parse(paramFechaCompilacion)
    End Sub

End Class
