' Gathers display text about the entry assembly once, at construction: a file name, a window
' title, two- and four-part version strings and a date line. Both constructors funnel into
' CalculosNew, which fills the read-only properties through their backing fields. The two Get
' properties then join those values for a title or status line. The date defaults to the assembly
' file's creation time and is replaced by a compile date when the assembly carries
' FechaCompilacionAttribute, and disposing marks the instance and clears stored strings.
Option Explicit On
Option Strict On
Option Infer On

Imports System.IO
Imports System.Reflection

Namespace Util.Menus
<Serializable()> Public Class GetVersionInfo
    Implements IDisposable


#Region " PROPIEDADES PRIVADAS "

    Private _disposedValue As Boolean

#End Region

#Region " PROPIEDADES PUBLICAS "

    Public ReadOnly Property TituloVentana() As String = String.Empty

    Public ReadOnly Property NombreEnsamblado() As String = String.Empty

    Public ReadOnly Property VersionDosCifras() As String = String.Empty

    Public ReadOnly Property VersionCuatroCifras() As String = String.Empty

    Public ReadOnly Property FechaCompilacion() As String = String.Empty


#End Region

#Region " SUBs y FUNCTIONs "

    Public Sub New()
        MyBase.New()

        CalculosNew(tituloVentana:=String.Empty)

    End Sub

    Public Sub New(tituloVentana As String)

        CalculosNew(tituloVentana)

    End Sub

    Private Sub CalculosNew(tituloVentana As String)

        ' GetEntryAssembly is the startup executable of the process, not this library, so every
        ' value below describes the running application.
        Dim MyAssembly As Assembly = Assembly.GetEntryAssembly()
        Dim rutaEnsamblado As String = MyAssembly.Location
        ' Location is empty for assemblies loaded without a file on disk, so the display name is
        ' used to give FileInfo a string.
        If String.IsNullOrEmpty(rutaEnsamblado) Then
            rutaEnsamblado = MyAssembly.FullName
        End If
        Dim _InfoFromAssembly As FileInfo = New FileInfo(rutaEnsamblado)

        ' Keeps only the bare name; for example, a path ending in Tool.exe gives Tool.
        Me._NombreEnsamblado = System.IO.Path.GetFileNameWithoutExtension(path:=_InfoFromAssembly.Name)

        Dim version As Version = MyAssembly.GetName.Version

        ' A null, empty or whitespace-only title falls back to the assembly name just computed.
        If String.IsNullOrWhiteSpace(tituloVentana) Then

            Me._TituloVentana = Me.NombreEnsamblado
        Else
            Me._TituloVentana = tituloVentana
        End If

        ''Por defecto, pongo la fecha de instalacion, es decir la del fichero
        Dim _LastWriteTime As DateTime = DateTime.Now
        ' Reads the file's creation time in UTC; the local Now stays only when the path does not
        ' exist.
        If File.Exists(_InfoFromAssembly.FullName) Then
            _LastWriteTime = File.GetCreationTimeUtc(_InfoFromAssembly.FullName)
        End If

        ' Zero-padded year/month/day, then T and hour:minute, with a trailing space, prefixed by
        ' Instalada.
        Me._FechaCompilacion =
            String.Format(format:="Instalada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ",
                          {_LastWriteTime.Year, _LastWriteTime.Month, _LastWriteTime.Day,
                                 _LastWriteTime.Hour, _LastWriteTime.Minute})

        If System.Attribute.IsDefined(element:=MyAssembly, attributeType:=GetType(FechaCompilacionAttribute)) Then

            Dim MyAttribute As System.Attribute = System.Attribute.GetCustomAttribute(element:=MyAssembly, attributeType:=GetType(FechaCompilacionAttribute))

            If MyAttribute IsNot Nothing And TypeOf MyAttribute Is FechaCompilacionAttribute Then
                Dim _Attr As FechaCompilacionAttribute = CType(MyAttribute, FechaCompilacionAttribute)

                _LastWriteTime = _Attr.FechaDeCompilacion

                Me._FechaCompilacion =
                        String.Format(format:="Compilada: {0:0000}/{1:00}/{2:00} T {3:00}:{4:00} ",
                              {_LastWriteTime.Year, _LastWriteTime.Month, _LastWriteTime.Day,
                                     _LastWriteTime.Hour, _LastWriteTime.Minute})
            End If

        End If

        Me._VersionDosCifras =
            String.Format(format:="Versión: {0}.{1}",
                          {version.Major, version.Minor})

        Me._VersionCuatroCifras =
            String.Format(format:="Versión: {0}.{1}.{2}.{3}",
                          {version.Major, version.Minor, version.Build, version.MinorRevision})


    End Sub

    ''' <summary>
    ''' Example: title Tool and version 1.2 give "Tool - Versión: 1.2 - " followed by the date line.
    ''' </summary>
    Public ReadOnly Property GetNombreVersionFechaCompilacion As String
        Get

            Return String.Format(format:="{0} - {1} - {2}",
                                 {TituloVentana, VersionDosCifras, FechaCompilacion})

        End Get
    End Property

    Public ReadOnly Property GetVersionFechaCompilacion As String
        Get

            Return String.Format(format:="{0} - {1}",
                                 {VersionDosCifras, FechaCompilacion})

        End Get
    End Property


#End Region

#Region " IMPLEMENTACION DEL INTERFAZ IDisposable "

    ''' <summary>
    ''' Lanza el método dirigido Protegido sobrecargado Dispose(disposing as Boolean). 
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(disposing:=True)
        GC.SuppressFinalize(obj:=Me)
    End Sub

    ''' <summary>
    ''' Propiedad IsDisposed
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Implementacion del patron Dispose
    ''' </summary>
    ''' <param name="disposing">Pongo a Cierto si este dispose lo llama Dispose.
    ''' Pongo a Falso si lo llama el finalizador del recolector de basura</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag is set before clearing, so a second call finds it set and does nothing.
        If Not Me._disposedValue Then

            Me._disposedValue = True

            If disposing Then
            End If

            ' Clears the backing fields directly, so after disposal these properties return
            ' Nothing instead of text.
            Me._FechaCompilacion = Nothing
            Me._NombreEnsamblado = Nothing
            Me._TituloVentana = Nothing
            Me._VersionDosCifras = Nothing

        End If
    End Sub

#End Region

End Class 'GetVersionInfo 

End Namespace
