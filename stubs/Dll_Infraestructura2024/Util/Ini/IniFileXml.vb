' Stand-in for the author's library Dll_Infraestructura2024 (Util.Ini): settings by section and key,
' kept in an XML file in the user's local application-data folder.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

Namespace Util.Ini

    Public Interface IIniFile
        Inherits IDisposable
        Function GetDouble(paramSeccion As String, paramClave As String, paramPorDefecto As Double) As Double
        Function GetBoolean(paramSeccion As String, paramClave As String, paramPorDefecto As Boolean) As Boolean
        Function GetInt32(paramSeccion As String, paramClave As String, paramPorDefecto As Int32) As Int32
        Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Double)
        Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Boolean)
        Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Int32)
        Sub Flush()
    End Interface

    ''' <summary>
    ''' Valores en el fichero [nombre].xml: &lt;Ini&gt;&lt;Seccion Nombre=".."&gt;&lt;Clave Nombre=".."&gt;valor.
    ''' Un fichero o una clave que no existen dan el valor por defecto.
    ''' </summary>
    Public Class IniFileXml
        Implements IIniFile

        Private ReadOnly campoRutaFichero As String
        Private ReadOnly campoDocumento As XDocument
        Private campoHayCambios As Boolean

        Public Sub New(paramNombre As String)
            Me.campoRutaFichero = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), paramNombre & ".xml")
            Try
                If File.Exists(Me.campoRutaFichero) Then Me.campoDocumento = XDocument.Load(Me.campoRutaFichero)
            Catch ex As Exception
                Me.campoDocumento = Nothing
            End Try
            If Me.campoDocumento Is Nothing OrElse Me.campoDocumento.Root Is Nothing Then
                Me.campoDocumento = New XDocument(New XElement("Ini"))
            End If
        End Sub

#Region "Lectura"
        Private Function AuxLeer(paramSeccion As String, paramClave As String) As String
            Dim clave = AuxBuscar(paramSeccion, paramClave, False)
            Return If(clave Is Nothing, Nothing, clave.Value)
        End Function

        Public Function GetDouble(paramSeccion As String, paramClave As String, paramPorDefecto As Double) As Double Implements IIniFile.GetDouble
            Dim valor As Double
            If Double.TryParse(AuxLeer(paramSeccion, paramClave), NumberStyles.Float, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetBoolean(paramSeccion As String, paramClave As String, paramPorDefecto As Boolean) As Boolean Implements IIniFile.GetBoolean
            Dim valor As Boolean
            If Boolean.TryParse(AuxLeer(paramSeccion, paramClave), valor) Then Return valor
            Return paramPorDefecto
        End Function

        Public Function GetInt32(paramSeccion As String, paramClave As String, paramPorDefecto As Int32) As Int32 Implements IIniFile.GetInt32
            Dim valor As Int32
            If Int32.TryParse(AuxLeer(paramSeccion, paramClave), NumberStyles.Integer, CultureInfo.InvariantCulture, valor) Then Return valor
            Return paramPorDefecto
        End Function
#End Region

#Region "Escritura"
        Private Function AuxBuscar(paramSeccion As String, paramClave As String, paramCrear As Boolean) As XElement
            Dim seccion = Me.campoDocumento.Root.Elements("Seccion").FirstOrDefault(Function(s) CStr(s.Attribute("Nombre")) = paramSeccion)
            If seccion Is Nothing Then
                If Not paramCrear Then Return Nothing
                seccion = New XElement("Seccion", New XAttribute("Nombre", paramSeccion))
                Me.campoDocumento.Root.Add(seccion)
            End If
            Dim clave = seccion.Elements("Clave").FirstOrDefault(Function(c) CStr(c.Attribute("Nombre")) = paramClave)
            If clave Is Nothing AndAlso paramCrear Then
                clave = New XElement("Clave", New XAttribute("Nombre", paramClave))
                seccion.Add(clave)
            End If
            Return clave
        End Function

        Private Sub AuxEscribir(paramSeccion As String, paramClave As String, paramValor As String)
            AuxBuscar(paramSeccion, paramClave, True).Value = paramValor
            Me.campoHayCambios = True
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Double) Implements IIniFile.WriteValue
            AuxEscribir(paramSeccion, paramClave, paramValor.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Boolean) Implements IIniFile.WriteValue
            AuxEscribir(paramSeccion, paramClave, paramValor.ToString())
        End Sub

        Public Sub WriteValue(paramSeccion As String, paramClave As String, paramValor As Int32) Implements IIniFile.WriteValue
            AuxEscribir(paramSeccion, paramClave, paramValor.ToString(CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>
        ''' Guarda en el disco los valores escritos.
        ''' </summary>
        Public Sub Flush() Implements IIniFile.Flush
            If Not Me.campoHayCambios Then Exit Sub
            Directory.CreateDirectory(Path.GetDirectoryName(Me.campoRutaFichero))
            Me.campoDocumento.Save(Me.campoRutaFichero)
            Me.campoHayCambios = False
        End Sub
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Flush()
        End Sub

    End Class

End Namespace
