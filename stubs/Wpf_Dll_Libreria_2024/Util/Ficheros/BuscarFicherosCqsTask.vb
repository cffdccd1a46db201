' Stand-in for the author's control library Wpf_Dll_Libreria_2024 (Util.Ficheros.Busquedas): the
' search of a folder's files, honouring the search options.
Imports System.IO
Imports System.Threading
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.Log
Imports Dll_Infraestructura2024.Util.Numeros
Imports Dll_Infraestructura2024.Util.Task

Namespace Util.Ficheros.Busquedas

    ''' <summary>
    ''' Qué directorios y ficheros acepta una búsqueda.
    ''' </summary>
    Public Class OpcionesDeBusquedaVO
        Implements IDisposable

        Public Property PermitirBusquedasRecursivasEnSubdirectorios As Boolean
        Public Property PermitirDirectoriosOcultos As Boolean
        Public Property PermitirDirectoriosQueNoExistenEnDisco As Boolean
        Public Property PermitirDirectoriosRaizDeUnidades As Boolean
        Public Property PermitirDirectoriosReadOnly As Boolean
        Public Property PermitirDirectoriosVacios As Boolean
        Public Property PermitirFicherosOcultos As Boolean
        Public Property PermitirFicherosQueNoExistenEnDisco As Boolean
        Public Property PermitirFicherosReadOnly As Boolean
        Public Property PermitirFicherosVacios As Boolean

        ''' <summary>
        ''' Valores por defecto: sin subdirectorios, sólo lo visible, existente y no vacío; se
        ''' admiten las raíces de unidad y lo de sólo lectura.
        ''' </summary>
        Public Sub Reset()
            Me.PermitirBusquedasRecursivasEnSubdirectorios = False
            Me.PermitirDirectoriosOcultos = False
            Me.PermitirDirectoriosQueNoExistenEnDisco = False
            Me.PermitirDirectoriosRaizDeUnidades = True
            Me.PermitirDirectoriosReadOnly = True
            Me.PermitirDirectoriosVacios = False
            Me.PermitirFicherosOcultos = False
            Me.PermitirFicherosQueNoExistenEnDisco = False
            Me.PermitirFicherosReadOnly = True
            Me.PermitirFicherosVacios = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>
    ''' Lista los ficheros de un directorio (y de sus subdirectorios si se permite) que cumplen las
    ''' opciones. Su log, si se escribe, va a la carpeta temporal, nunca a la carpeta que lista.
    ''' </summary>
    Public Class BuscarFicherosCqsTask
        Inherits VariablesTaskBase

        Private ReadOnly campoOpciones As OpcionesDeBusquedaVO
        Private ReadOnly campoDirectorio As DirectoryInfo
        Private campoLog As ILogSencillo2020 = New LogSencillo2020Null

        Public Property SeEscribeElLog As Boolean
        Public ReadOnly Property ListaFicherosOfFileInfo As New List(Of FileInfo)
        Public ReadOnly Property Contadores As DiccionarioContadores = DiccionarioContadores.CreateNew

        Public Sub New(paramOpciones As OpcionesDeBusquedaVO, paramDirectorio As DirectoryInfo, paramProgress As IProgress(Of PorcentajeRealizadoEventArgs), paramTokenCancelacion As CancellationToken)
            Me.campoOpciones = paramOpciones
            Me.campoDirectorio = paramDirectorio
            Me.Progress = paramProgress
            Me.TokenCancelacion = paramTokenCancelacion
            Me.Contadores.ValorEntradaNombreDeEsteContador = NameOf(BuscarFicherosCqsTask)
        End Sub

        Public Sub ExecuteTrabajo()
            Me.ListaFicherosOfFileInfo.Clear()
            If Me.SeEscribeElLog Then Me.campoLog = New LogSencillo2020(New FileInfo(Path.Combine(Path.GetTempPath(), "InformeProceso_BuscarFicherosCqsTask.LandavelLog")))
            Me.TaskStatus = Threading.Tasks.TaskStatus.Running
            Try
                AuxBuscarEn(Me.campoDirectorio)
                Me.ResultadoValidacion = New ValidationResult(True, $"Encontrados [{Me.ListaFicherosOfFileInfo.Count}] ficheros en [{Me.campoDirectorio.FullName}]")
                Me.TaskStatus = Threading.Tasks.TaskStatus.RanToCompletion
            Catch ex As OperationCanceledException
                Me.ResultadoValidacion = New ValidationResult(False, "Búsqueda cancelada por el usuario")
                Me.TaskStatus = Threading.Tasks.TaskStatus.Canceled
                Throw
            Finally
                Me.campoLog.WriteEntry(CStr(Me.ResultadoValidacion.ErrorContent))
                Me.campoLog.WriteEntry(Me.Contadores.ToInforme())
                Me.campoLog.Close()
            End Try
        End Sub

#Region "Reglas"
        Private Function AuxRechazo(paramRuta As String, paramMotivo As String) As Boolean
            Me.Contadores.SumarUnoTotalRechazados()
            Me.campoLog.WriteEntry("Rechazado [{0}]: {1}", paramRuta, paramMotivo)
            Return False
        End Function

        Private Function AuxDirectorioAceptado(paramDirectorio As DirectoryInfo) As Boolean
            Dim opciones = Me.campoOpciones
            paramDirectorio.Refresh()
            If Not paramDirectorio.Exists Then Return opciones.PermitirDirectoriosQueNoExistenEnDisco OrElse AuxRechazo(paramDirectorio.FullName, "el directorio no existe")
            Dim esRaiz As Boolean = paramDirectorio.Parent Is Nothing
            If esRaiz AndAlso Not opciones.PermitirDirectoriosRaizDeUnidades Then Return AuxRechazo(paramDirectorio.FullName, "es la raíz de una unidad")
            If Not esRaiz AndAlso paramDirectorio.Attributes.HasFlag(FileAttributes.Hidden) AndAlso Not opciones.PermitirDirectoriosOcultos Then Return AuxRechazo(paramDirectorio.FullName, "directorio oculto")
            If paramDirectorio.Attributes.HasFlag(FileAttributes.ReadOnly) AndAlso Not opciones.PermitirDirectoriosReadOnly Then Return AuxRechazo(paramDirectorio.FullName, "directorio de sólo lectura")
            If Not paramDirectorio.EnumerateFileSystemInfos().Any() AndAlso Not opciones.PermitirDirectoriosVacios Then Return AuxRechazo(paramDirectorio.FullName, "directorio vacío")
            Return True
        End Function

        Private Function AuxFicheroAceptado(paramFichero As FileInfo) As Boolean
            Dim opciones = Me.campoOpciones
            paramFichero.Refresh()
            If Not paramFichero.Exists Then Return opciones.PermitirFicherosQueNoExistenEnDisco OrElse AuxRechazo(paramFichero.FullName, "el fichero no existe")
            If paramFichero.Attributes.HasFlag(FileAttributes.Hidden) AndAlso Not opciones.PermitirFicherosOcultos Then Return AuxRechazo(paramFichero.FullName, "fichero oculto")
            If paramFichero.IsReadOnly AndAlso Not opciones.PermitirFicherosReadOnly Then Return AuxRechazo(paramFichero.FullName, "fichero de sólo lectura")
            If paramFichero.Length = 0 AndAlso Not opciones.PermitirFicherosVacios Then Return AuxRechazo(paramFichero.FullName, "fichero vacío")
            Return True
        End Function

        Private Sub AuxBuscarEn(paramDirectorio As DirectoryInfo)
            If Not AuxDirectorioAceptado(paramDirectorio) OrElse Not paramDirectorio.Exists Then Exit Sub
            Dim ficheros As FileInfo() = paramDirectorio.GetFiles()
            Me.campoPorcentajeTareaRealizada = 0
            Me.campoPorcentajeValor100x100Trabajo = ficheros.Length
            For Each fichero As FileInfo In ficheros
                Me.TokenCancelacion.ThrowIfCancellationRequested()
                Me.Contadores.SumarUnoTotalTratados()
                If AuxFicheroAceptado(fichero) Then
                    Me.Contadores.SumarUnoTotalAceptados()
                    Me.ListaFicherosOfFileInfo.Add(fichero)
                End If
                Me.campoPorcentajeTareaRealizada += 1
                If Me.Progress IsNot Nothing Then
                    Me.ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                    Me.ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                    Me.ProcentajeEvent.Identificador = fichero.Name
                    Me.Progress.Report(Me.ProcentajeEvent)
                End If
            Next
            If Me.campoOpciones.PermitirBusquedasRecursivasEnSubdirectorios Then
                For Each subdirectorio As DirectoryInfo In paramDirectorio.GetDirectories()
                    AuxBuscarEn(subdirectorio)
                Next
            End If
        End Sub
#End Region

    End Class

End Namespace
