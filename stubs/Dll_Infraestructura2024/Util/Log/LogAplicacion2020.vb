' Stand-in for the author's library Dll_Infraestructura2024 (Util.Log): the application log, a
' text file in the user's local application-data folder in place of the Windows event log.
Imports System.IO

Namespace Util.Log

    ''' <summary>
    ''' Tipos de entrada del log de la aplicación.
    ''' </summary>
    Public Enum MyEventLogEntryType
        [Error] = 1
        Warning = 2
        Information = 4
        SuccessAudit = 8
    End Enum

    ''' <summary>
    ''' Una entrada del log de la aplicación: tipo, localización y texto.
    ''' </summary>
    Public Class LineaLog2020

#Region "Propiedades"
        Public Property EntryType As MyEventLogEntryType = MyEventLogEntryType.Information
        Public Property LocalizacionDelEvento As String = String.Empty
        Public Property TextoDelEvento As String = String.Empty
#End Region

#Region "Constructores"
        Public Sub New()
        End Sub

        Public Sub New(paramTipo As MyEventLogEntryType, paramLocalizacion As String, paramTexto As String)
            Me.EntryType = paramTipo
            Me.LocalizacionDelEvento = paramLocalizacion
            Me.TextoDelEvento = paramTexto
        End Sub
#End Region

        ''' <summary>
        ''' La entrada como texto: fecha local, tipo, localización y texto.
        ''' </summary>
        Public Function WriteLineaLog() As String
            Return String.Format("{0:yyyy-MM-dd HH:mm:ss} [{1}] [{2}] {3}",
                                 DateTime.Now, Me.EntryType, Me.LocalizacionDelEvento, Me.TextoDelEvento)
        End Function

    End Class

    ''' <summary>
    ''' Log que sólo admite entradas de error.
    ''' </summary>
    Public Interface ILogSencillo
        Inherits IDisposable
        Sub WriteEntryError(paramTexto As String, <System.Runtime.CompilerServices.CallerFilePath> Optional paramRutaCompletaClaseLlamadora As String = Nothing)
    End Interface

    ''' <summary>
    ''' Log de la aplicación: añade cada entrada al fichero [nombreAplicacion].log de la carpeta de
    ''' datos locales del usuario.
    ''' </summary>
    Public Class LogAplicacion2020
        Implements ILogSencillo

        Private Shared ReadOnly campoBloqueo As New Object
        Private ReadOnly campoNombreAplicacion As String

        Public Sub New(paramNombreAplicacion As String)
            Me.campoNombreAplicacion = Path.GetFileNameWithoutExtension(paramNombreAplicacion)
        End Sub

        ''' <summary>
        ''' Ruta del fichero de log de esta aplicación.
        ''' </summary>
        Public ReadOnly Property RutaFicheroLog As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Me.campoNombreAplicacion & ".log")
            End Get
        End Property

        Public Sub WriteEntry(paramLinea As LineaLog2020)
            If paramLinea Is Nothing Then Exit Sub
            SyncLock campoBloqueo
                Directory.CreateDirectory(Path.GetDirectoryName(Me.RutaFicheroLog))
                File.AppendAllText(Me.RutaFicheroLog, paramLinea.WriteLineaLog() & Environment.NewLine)
            End SyncLock
        End Sub

        Public Sub WriteEntryError(paramTexto As String, <System.Runtime.CompilerServices.CallerFilePath> Optional paramRutaCompletaClaseLlamadora As String = Nothing) Implements ILogSencillo.WriteEntryError
            Dim localizacion As String = String.Empty
            If Not String.IsNullOrWhiteSpace(paramRutaCompletaClaseLlamadora) Then
                localizacion = Path.GetFileNameWithoutExtension(paramRutaCompletaClaseLlamadora.Replace("\"c, "/"c))
            End If
            Me.WriteEntry(New LineaLog2020(MyEventLogEntryType.Error, localizacion, paramTexto))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
