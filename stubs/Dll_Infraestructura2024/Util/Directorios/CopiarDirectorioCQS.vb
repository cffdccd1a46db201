' Stand-in for the author's library Dll_Infraestructura2024 (Util.Directorios): the backup copy of a
' folder, as a CQS task.
Imports System.IO
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.Interfaces
Imports Dll_Infraestructura2024.Util.Log
Imports Dll_Infraestructura2024.Util.Task

Namespace Util.Directorios

    ''' <summary>
    ''' Copia los ficheros y subdirectorios de un directorio en otro nuevo. Termina siempre en
    ''' RanToCompletion, Faulted o Canceled.
    ''' </summary>
    Public Class CopiarDirectorioCQS
        Inherits VariablesTaskBase
        Implements ICommandSencilla

        Public Property ValorEntradaDirectorioOriginalDI As DirectoryInfo
        Public Property ValorEntradaDirectorioDestinoDI As DirectoryInfo
        ''' <summary>
        ''' 0: copia completa, ficheros y subdirectorios.
        ''' </summary>
        Public Property ValorEntradaFormaDeHacerlaCopiaE As Integer
        Public Property SeEscribeElLog As Boolean

        Public Shared Function CreateNew() As CopiarDirectorioCQS
            Return New CopiarDirectorioCQS
        End Function

#Region "ICommandSencilla"
        Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

        Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
            Return Me.ValorEntradaDirectorioOriginalDI IsNot Nothing AndAlso Me.ValorEntradaDirectorioOriginalDI.Exists AndAlso
                   Me.ValorEntradaDirectorioDestinoDI IsNot Nothing AndAlso
                   Not UtilDirectorios.Equals(Me.ValorEntradaDirectorioOriginalDI, Me.ValorEntradaDirectorioDestinoDI)
        End Function

        ''' <summary>
        ''' This stub never reads ValorEntradaFormaDeHacerlaCopiaE, so every value gives the same
        ''' copy of all files and subfolders.
        ''' </summary>
        Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
            If Not Me.CanExecute() Then
                Me.ResultadoValidacion = New ValidationResult(False, "Proceso [CopiarDirectorio] no ejecutado: el directorio original no existe o el destino falta o es el mismo")
                Me.TaskStatus = Threading.Tasks.TaskStatus.Faulted
                Exit Sub
            End If
            Dim log As ILogSencillo2020 = New LogSencillo2020Null
            Me.TaskStatus = Threading.Tasks.TaskStatus.Running
            Me.IsBusy = True
            Try
                Dim origen As String = Me.ValorEntradaDirectorioOriginalDI.FullName
                Dim destino As String = Me.ValorEntradaDirectorioDestinoDI.FullName
                Dim ficheros As String() = Directory.GetFiles(origen, "*", SearchOption.AllDirectories)
                Directory.CreateDirectory(destino)
                If Me.SeEscribeElLog Then log = New LogSencillo2020(New FileInfo(Path.Combine(destino, "InformeProceso_CopiarDirectorioCQS.LandavelLog")))
                log.WriteEntry("Copia del directorio [{0}] en [{1}]", origen, destino)
                For Each subdirectorio As String In Directory.GetDirectories(origen, "*", SearchOption.AllDirectories)
                    Directory.CreateDirectory(Path.Combine(destino, Path.GetRelativePath(origen, subdirectorio)))
                Next
                Me.campoPorcentajeTareaRealizada = 0
                Me.campoPorcentajeValor100x100Trabajo = ficheros.Length
                For Each fichero As String In ficheros
                    Me.TokenCancelacion.ThrowIfCancellationRequested()
                    File.Copy(fichero, Path.Combine(destino, Path.GetRelativePath(origen, fichero)), overwrite:=False)
                    log.WriteEntry(fichero)
                    Me.campoPorcentajeTareaRealizada += 1
                    If Me.Progress IsNot Nothing Then
                        Me.ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                        Me.ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                        Me.ProcentajeEvent.Identificador = fichero
                        Me.Progress.Report(Me.ProcentajeEvent)
                    End If
                Next
                Me.ResultadoValidacion = New ValidationResult(True, $"Proceso [CopiarDirectorio] Ok: copiados [{ficheros.Length}] ficheros de [{origen}] en [{destino}]")
                Me.TaskStatus = Threading.Tasks.TaskStatus.RanToCompletion
            Catch ex As OperationCanceledException
                Me.ResultadoValidacion = New ValidationResult(False, "Proceso [CopiarDirectorio] cancelado por el usuario")
                Me.TaskStatus = Threading.Tasks.TaskStatus.Canceled
            Catch ex As Exception
                Me.ResultadoValidacion = New ValidationResult(False, ex.Message)
                Me.TaskStatus = Threading.Tasks.TaskStatus.Faulted
            Finally
                log.WriteEntry("TaskStatus..: [{0}] {1}", Me.TaskStatus, Me.ResultadoValidacion.ErrorContent)
                log.Close()
                Me.IsBusy = False
            End Try
        End Sub
#End Region

    End Class

End Namespace
