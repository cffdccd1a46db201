Imports System.IO
Imports System.Text.RegularExpressions
Imports Dll_Infraestructura2024.Util.Log
Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos

''' <summary>
''' Busca los ficheros cuyo nombre completo (con la extensión) cumple el patrón [Buscar] y genera,
''' para cada uno, la pareja del fichero viejo y el nuevo, en la misma carpeta, con el nombre
''' Regex.Replace(nombre, buscar, reemplazar). Los que no lo cumplen se quedan fuera.
''' </summary>
Public Class BuscarCoincidenciasFicherosCqsTask
    Inherits Dll_Infraestructura2024.Util.Task.VariablesTaskBase
    Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla

#Region "Valores de entrada y salida"
    ''' <summary>
    ''' Input list, walked in order and used item by item as FileInfo; Nothing makes CanExecute
    ''' return False.
    ''' </summary>
    Public Property ValorEntradaColeccionFicherosOriginales As ColeccionFicherosOriginalesCO
    ''' <summary>
    ''' Search pattern, tested against each file's Name (name and extension, not the folder).
    ''' Nothing or empty fails CanExecute, and a pattern that does not compile ends the run as
    ''' Faulted with the Regex error text.
    ''' </summary>
    Public Property ValorEntradaPatronRegExCadenaBuscada As String
    ''' <summary>
    ''' Replacement for Regex.Replace, where $1, $2 refer to the pattern's groups. Only Nothing is
    ''' rejected, so an empty string deletes the matched text. Example:
    ''' ^(\d{4}-\d{2}-\d{2})-(\d{3})-(.+)$ with $1_$2_$3 turns 2024-05-01-001-Playa.jpg into
    ''' 2024-05-01_001_Playa.jpg.
    ''' </summary>
    Public Property ValorEntradaPatronRegExReemplazarPor As String

    ''' <summary>
    ''' Each run replaces this with a new empty collection only after the pattern compiles, so a run
    ''' with an invalid pattern leaves the previous run's pairs here.
    ''' </summary>
    Public Property ValorSalidaColeccionParaRenombrar As ColeccionFicherosParaReemplazarNombreCO = ColeccionFicherosParaReemplazarNombreCO.CreateNew

    Const ESCRIBO_EL_INFORME_LOG As Boolean = True
    ''' <summary>
    ''' Set at the start of each run to a file log or to LogSencillo2020Null, so later writes need
    ''' no check of whether logging is on.
    ''' </summary>
    Dim Log As ILogSencillo2020
    Public Property SeEscribeElLog As Boolean = ESCRIBO_EL_INFORME_LOG
#End Region

#Region "Constructor"
    Protected Sub New()
        MyBase.New()
    End Sub

    Public Shared Function CreateNew() As BuscarCoincidenciasFicherosCqsTask
        Return New BuscarCoincidenciasFicherosCqsTask
    End Function
#End Region

#Region "Implementacion interface ICommandSencilla"
    Public Event CanExecuteChanged As EventHandler Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.CanExecuteChanged

    ''' <summary>
    ''' Starts True, so CanExecuteChanged fires the first time CanExecute returns False, but not
    ''' when it first returns True.
    ''' </summary>
    Private campoCanExecuteAnterior As Boolean = True

    Public Function CanExecute() As Boolean Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.CanExecute
        Dim resultado As Boolean = Me.ValorEntradaColeccionFicherosOriginales IsNot Nothing AndAlso
                                   Not String.IsNullOrEmpty(Me.ValorEntradaPatronRegExCadenaBuscada) AndAlso
                                   Me.ValorEntradaPatronRegExReemplazarPor IsNot Nothing
        ' Object.Equals compares the boxed Booleans by value. False after True raises the event
        ' once, and a repeated False raises nothing.
        If Not Object.Equals(Me.campoCanExecuteAnterior, resultado) Then
            Me.campoCanExecuteAnterior = resultado
            RaiseEvent CanExecuteChanged(Me, New EventArgs)
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Sin datos de entrada la tarea acaba en Faulted con el motivo, sin lanzar excepción, porque el
    ''' control espera siempre un estado final.
    ''' </summary>
    Public Sub ExecuteTrabajo() Implements Dll_Infraestructura2024.Util.Interfaces.ICommandSencilla.ExecuteTrabajo
        If Me.CanExecute = False Then
            MyBase.ResultadoValidacion = New ValidationResult(False, "Faltan los ficheros originales (NULL) o el patrón [Buscar] o [Reemplazar por]")
            Me.TaskStatus = TaskStatus.Faulted
        Else
            ' Runs on the calling thread, so ExecuteTrabajo returns only once the search has
            ' finished, been cancelled or failed.
            Me.BusquedaDeCoincidencias()
        End If
    End Sub
#End Region

#Region "Tarea"
    Private Sub BusquedaDeCoincidencias()
        Dim buscar As String = Me.ValorEntradaPatronRegExCadenaBuscada
        Dim reemplazar As String = Me.ValorEntradaPatronRegExReemplazarPor

        ' The report log goes in the folder of the first file; with no files there is no folder.
        If SeEscribeElLog AndAlso Me.ValorEntradaColeccionFicherosOriginales.Count > 0 Then
            ' The separator is appended so the file name can be concatenated below. C:\Fotos gives
            ' C:\Fotos\InformeProceso_BuscarCoincidenciasFicherosCqsTask.LandavelLog.
            Dim rutaDirectorioLog As String = Dll_Infraestructura2024.Util.Directorios.UtilDirectorios.RutaAñadirAlFinalElCaracterDirectorySeparatorChar(Me.ValorEntradaColeccionFicherosOriginales.Item(0).DirectoryName)
            Log = New LogSencillo2020(New FileInfo(String.Format("{0}InformeProceso_{1}.LandavelLog", rutaDirectorioLog, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name)))
        Else
            Log = New LogSencillo2020Null()
        End If

        Log.WriteEntry("----")
        Log.WriteEntry("Inicio del proceso  Buscar coincidencias")
        Log.WriteEntry("Buscar........ [{0}]", buscar)
        Log.WriteEntry("Reemplazar por [{0}]", reemplazar)
        Log.WriteEntry("----")

        Dim ContadorResultados As Dll_Infraestructura2024.Util.Numeros.DiccionarioContadores = Dll_Infraestructura2024.Util.Numeros.DiccionarioContadores.CreateNew
        ContadorResultados.ValorEntradaNombreDeEsteContador = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
        Dim resultadoFinal As New ValidationResult(False, "Tarea no iniciada")
        ' Only completion or cancellation change this. The general Catch leaves it as it is, so
        ' any other exception ends as Faulted.
        Dim estadoFinal As TaskStatus = TaskStatus.Faulted

        Me.TaskStatus = TaskStatus.Running
        MyBase.IsBusy = True
        Log.WriteEntry(String.Format("TaskStatus..: [{0}] ", Me.TaskStatus.ToString))

        Try
            ' An invalid pattern throws ArgumentException here, before any file is read.
            Dim expresion As New Regex(buscar)
            Me.ValorSalidaColeccionParaRenombrar = ColeccionFicherosParaReemplazarNombreCO.CreateNew

            Me.campoPorcentajeTareaRealizada = 0
            ' The progress total counts every input file, matched or not.
            Me.campoPorcentajeValor100x100Trabajo = Me.ValorEntradaColeccionFicherosOriginales.Count

            For Each ficheroViejo As FileInfo In Me.ValorEntradaColeccionFicherosOriginales
                ' Checked before each file, so a cancel stops ahead of the next file, and pairs
                ' already added stay in the output.
                MyBase.TokenCancelacion.ThrowIfCancellationRequested()
                ' Each file is counted as treated and then as accepted or rejected, so accepted
                ' plus rejected equals treated.
                ContadorResultados.SumarUnoTotalTratados()

                If expresion.IsMatch(ficheroViejo.Name) Then
                    ContadorResultados.SumarUnoTotalAceptados()
                    ' Replace rewrites every match in the name, not only the first, and the new
                    ' path keeps the old folder; no file on disk is touched here. A match whose
                    ' replacement leaves the name unchanged still adds a pair.
                    Dim ficheroNuevo As New FileInfo(Path.Combine(ficheroViejo.DirectoryName, expresion.Replace(ficheroViejo.Name, reemplazar)))
                    Me.ValorSalidaColeccionParaRenombrar.Add(UnItemColeccionFicheros.Create(ficheroViejo, ficheroNuevo))
                    Log.WriteEntry("[{0}] -> [{1}]", ficheroViejo.Name, ficheroNuevo.Name)
                Else
                    ContadorResultados.SumarUnoTotalRechazados()
                End If

                ' Reported once per file, matched or not. With 4 files the reports carry 1/4
                ' through 4/4, each with that file's name.
                Me.campoPorcentajeTareaRealizada += 1
                If MyBase.Progress IsNot Nothing Then
                    ProcentajeEvent.Valor100Por100 = Me.campoPorcentajeValor100x100Trabajo
                    ProcentajeEvent.ValorParcial = Me.campoPorcentajeTareaRealizada
                    ProcentajeEvent.Identificador = ficheroViejo.Name
                    MyBase.Progress.Report(ProcentajeEvent)
                End If
            Next

            ' This text becomes the success message. The second count is the output size, which
            ' equals the accepted count.
            Using sw As New StringWriter(Globalization.CultureInfo.CurrentCulture)
                sw.WriteLine("Buscar........ [{0}]", buscar)
                sw.WriteLine("Reemplazar por [{0}]", reemplazar)
                sw.WriteLine("Ficheros leídos      [{0}]", Me.ValorEntradaColeccionFicherosOriginales.Count)
                sw.WriteLine("Ficheros que cumplen [{0}]", Me.ValorSalidaColeccionParaRenombrar.Count)
                resultadoFinal = New ValidationResult(True, sw.ToString)
            End Using
            estadoFinal = TaskStatus.RanToCompletion

        Catch ex As OperationCanceledException
            resultadoFinal = New ValidationResult(False, "Proceso [Buscar Coincidencias] cancelado por el usuario")
            estadoFinal = TaskStatus.Canceled
        Catch ex As Exception
            ' Any other exception, such as the ArgumentException from an invalid pattern, puts its
            ' message in the result and leaves estadoFinal at Faulted.
            resultadoFinal = New ValidationResult(False, String.Format("Proceso [Buscar Coincidencias] - ERROR - {0}", ex.Message))
        Finally
            Log.WriteEntry(resultadoFinal.ErrorContent.ToString)
            Log.WriteEntry(String.Format("TaskStatus..: [{0}] ", estadoFinal.ToString))
            Log.WriteEntry("/Eof - proceso")
            ' The counter report is written before the counter is disposed below.
            Log.WriteEntry(ContadorResultados.ToInforme)
            Log.Close()
            ContadorResultados.Dispose()
            MyBase.IsBusy = False
            ' The result is in place before the final status, which is what the control waits for.
            MyBase.ResultadoValidacion = resultadoFinal
            Me.TaskStatus = estadoFinal
        End Try
    End Sub
#End Region

End Class
