Imports System.IO
Imports H_FotosFicherosRulesRenameRegEx2024
Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos
Imports Xunit

''' <summary>
''' Cada trabajo del programa, unido como lo une Uc_BuscarReemplazarNombresFicheros: se crea la
''' tarea, se fijan sus ValorEntrada*, ExecuteTrabajo y se leen ResultadoValidacion, TaskStatus y
''' ValorSalida*.
''' </summary>
Public Class TrabajosTests

#Region "Ayudas"
    ''' <summary>
    ''' Runs a load task on the temporary folder and returns it after ExecuteTrabajo has come back,
    ''' so callers read its output directly. The log is off by default, so no report file is added
    ''' to the folder the tests list.
    ''' </summary>
    Private Shared Function CargarCarpeta(paramCarpeta As CarpetaTemporal, Optional paramSeEscribeElLog As Boolean = False) As CargaFicherosDelDirectorioCQSTask
        Dim carga As New CargaFicherosDelDirectorioCQSTask
        carga.ValorEntradaDirectorioInicialDI = New DirectoryInfo(paramCarpeta.Ruta)
        carga.SeEscribeElLog = paramSeEscribeElLog
        carga.ExecuteTrabajo()
        Return carga
    End Function

    ''' <summary>
    ''' Chains two tasks: the files from a fresh load are wrapped by
    ''' ColeccionFicherosOriginalesCO.Create and become the search input. The task is returned even
    ''' when it ends Faulted, which the bad-pattern test relies on.
    ''' </summary>
    Private Shared Function Buscar(paramCarpeta As CarpetaTemporal, paramBuscar As String, paramReemplazarPor As String) As BuscarCoincidenciasFicherosCqsTask
        Dim buscarTarea = BuscarCoincidenciasFicherosCqsTask.CreateNew
        buscarTarea.ValorEntradaColeccionFicherosOriginales = ColeccionFicherosOriginalesCO.Create(CargarCarpeta(paramCarpeta).ValorSalidaColeccionObservableFicherosDelDirectorioFI)
        buscarTarea.ValorEntradaPatronRegExCadenaBuscada = paramBuscar
        buscarTarea.ValorEntradaPatronRegExReemplazarPor = paramReemplazarPor
        buscarTarea.SeEscribeElLog = False
        buscarTarea.ExecuteTrabajo()
        Return buscarTarea
    End Function

    ''' <summary>
    ''' Runs the name-clash check on the given collection. The tests below show that it also clears
    ''' the flag on the pairs themselves, so the collection passed in is changed in place.
    ''' </summary>
    Private Shared Function ComprobarColisiones(paramColeccion As ColeccionFicherosParaReemplazarNombreCO) As BuscarColisionesDeNombresFicherosCqsTask
        Dim colisiones = BuscarColisionesDeNombresFicherosCqsTask.CreateNew
        colisiones.ValorEntradaColeccionParaRenombrar = paramColeccion
        colisiones.SeEscribeElLog = False
        colisiones.ExecuteTrabajo()
        Return colisiones
    End Function

    ''' <summary>
    ''' Builds a pair from two names in the temporary folder; the file for the new name is not
    ''' created.
    ''' </summary>
    Private Shared Function Pareja(paramCarpeta As CarpetaTemporal, paramViejo As String, paramNuevo As String) As UnItemColeccionFicheros
        Return UnItemColeccionFicheros.Create(paramCarpeta.Fichero(paramViejo), paramCarpeta.Fichero(paramNuevo))
    End Function
#End Region

#Region "Cargar la carpeta"
    ''' <summary>
    ''' Every file is listed whatever its extension. Order is not assumed, so the names are sorted
    ''' before they are compared.
    ''' </summary>
    <Fact>
    Public Sub Cargar_UnaCarpetaDaSusFicheros_YUnaQueNoExisteSeRechaza()
        Using carpeta As New CarpetaTemporal("a.jpg", "b.jpg", "c.txt")
            Dim carga = CargarCarpeta(carpeta)
            Assert.True(carga.ResultadoValidacion.IsValid, CStr(carga.ResultadoValidacion.ErrorContent))
            Assert.Equal({"a.jpg", "b.jpg", "c.txt"}, carga.ValorSalidaColeccionObservableFicherosDelDirectorioFI.Select(Function(f) f.Name).OrderBy(Function(n) n))
        End Using

        Dim cargaSinCarpeta As New CargaFicherosDelDirectorioCQSTask With {.SeEscribeElLog = False}
        cargaSinCarpeta.ValorEntradaDirectorioInicialDI = New DirectoryInfo(Path.Combine(Path.GetTempPath(), "HFotosNoExiste_" & Guid.NewGuid().ToString("N")))
        ' A folder that does not exist makes ExecuteTrabajo throw ArgumentException instead of
        ' returning an invalid result.
        Assert.Throws(Of ArgumentException)(Sub() cargaSinCarpeta.ExecuteTrabajo())
    End Sub
#End Region

#Region "Buscar coincidencias"
    ''' <summary>
    ''' Of the three names, one has a number and text, one has only a number, and one has neither.
    ''' The number-and-text patterns take only the first: it keeps its folder, and the hyphens after
    ''' the date part and after the number become underscores. The number-only patterns take only
    ''' the second and report a count of 1. The third name matches neither pattern.
    ''' </summary>
    <Fact>
    Public Sub Buscar_LosPatronesDanLosNombresDeLaNorma_YLosDemasQuedanFuera()
        Using carpeta As New CarpetaTemporal("2024-05-01-001-Playa de Denia.jpg", "2024-05-01-002.jpg", "Vacaciones.jpg")
            Dim conTexto = Buscar(carpeta, GlobalCodigosRegEx.PatronRegExBuscarNomficMasNumeroGuiones, GlobalCodigosRegEx.PatronRegExReemplazarPorNomficMasNumero)
            Assert.Equal(TaskStatus.RanToCompletion, conTexto.TaskStatus)
            Dim pareja = Assert.Single(conTexto.ValorSalidaColeccionParaRenombrar)
            Assert.Equal("2024-05-01-001-Playa de Denia.jpg", pareja.FicheroViejoFI.Name)
            Assert.Equal(carpeta.Fichero("2024-05-01_001_Playa de Denia.jpg").FullName, pareja.FicheroNuevoFI.FullName)

            Dim soloNumero = Buscar(carpeta, GlobalCodigosRegEx.PatronRegExBuscarNomficSoloNumero, GlobalCodigosRegEx.PatronRegExReemplazarPorNomficSoloNumero)
            Assert.Equal("2024-05-01_002.jpg", Assert.Single(soloNumero.ValorSalidaColeccionParaRenombrar).FicheroNuevoFI.Name)
            Assert.Contains("Ficheros que cumplen [1]", CStr(soloNumero.ResultadoValidacion.ErrorContent))
        End Using
    End Sub

    ''' <summary>
    ''' "(sin cerrar" leaves a group open, so it is not a valid regular expression. ExecuteTrabajo
    ''' does not throw here: the task records Faulted and an invalid result that contains ERROR.
    ''' </summary>
    <Fact>
    Public Sub Buscar_UnPatronQueNoEsUnaExpresionRegular_AcabaFaultedConElMotivo()
        Using carpeta As New CarpetaTemporal("a.jpg")
            Dim tarea = Buscar(carpeta, "(sin cerrar", "x")
            Assert.Equal(TaskStatus.Faulted, tarea.TaskStatus)
            Assert.False(tarea.ResultadoValidacion.IsValid)
            Assert.Contains("ERROR", CStr(tarea.ResultadoValidacion.ErrorContent))
        End Using
    End Sub
#End Region

#Region "Buscar colisiones de nombres"
    ''' <summary>
    ''' Two different new names give a valid check, and afterwards every pair has its flag set to
    ''' allow the rename.
    ''' </summary>
    <Fact>
    Public Sub Colisiones_ParejasLimpiasSonValidasYSePuedenRenombrar()
        Using carpeta As New CarpetaTemporal("2024-05-01-001-A.jpg", "2024-05-01-002-B.jpg")
            Dim busqueda = Buscar(carpeta, GlobalCodigosRegEx.PatronRegExBuscarNomficMasNumeroGuiones, GlobalCodigosRegEx.PatronRegExReemplazarPorNomficMasNumero)
            Dim colisiones = ComprobarColisiones(busqueda.ValorSalidaColeccionParaRenombrar)
            Assert.True(colisiones.ResultadoValidacion.IsValid, CStr(colisiones.ResultadoValidacion.ErrorContent))
            Assert.Equal(2, busqueda.ValorSalidaColeccionParaRenombrar.Count)
            Assert.All(busqueda.ValorSalidaColeccionParaRenombrar, Sub(p) Assert.True(p.SemaforoPuedoCambiarElNombre))
        End Using
    End Sub

    ''' <summary>
    ''' Two old files are mapped to c.jpg. The check fails with DUPLICADO in the report, and both
    ''' pairs lose the flag, not only the second one.
    ''' </summary>
    <Fact>
    Public Sub Colisiones_DosParejasConElMismoNombreNuevo_SonInvalidasYPierdenElSemaforo()
        Using carpeta As New CarpetaTemporal("a.jpg", "b.jpg")
            Dim coleccion As New ColeccionFicherosParaReemplazarNombreCO
            coleccion.Add(Pareja(carpeta, "a.jpg", "c.jpg"))
            coleccion.Add(Pareja(carpeta, "b.jpg", "c.jpg"))
            Dim colisiones = ComprobarColisiones(coleccion)
            Assert.False(colisiones.ResultadoValidacion.IsValid)
            Assert.Contains("DUPLICADO", CStr(colisiones.ResultadoValidacion.ErrorContent))
            Assert.All(coleccion, Sub(p) Assert.False(p.SemaforoPuedoCambiarElNombre))
        End Using
    End Sub

    <Fact>
    Public Sub Colisiones_MasDeVeinteParejasConElMismoNombreNuevo_ListanTodosLosDuplicados()
        ' Creates f001.jpg through f200.jpg, all mapped to the same new name below.
        Dim nombres = Enumerable.Range(1, 200).Select(Function(i) $"f{i:000}.jpg").ToArray()
        Using carpeta As New CarpetaTemporal(nombres)
            Dim coleccion As New ColeccionFicherosParaReemplazarNombreCO
            For Each nombre In nombres
                coleccion.Add(Pareja(carpeta, nombre, "igual.jpg"))
            Next
            Dim colisiones = ComprobarColisiones(coleccion)
            Assert.False(colisiones.ResultadoValidacion.IsValid)
            ' Cada pareja ordenada (200 x 199) deja su línea DUPLICADO, sin perder ninguna entre hilos.
            Dim informe = CStr(colisiones.ResultadoValidacion.ErrorContent)
            ' With 200 pairs each compared to the other 199 in both orders, the report must hold
            ' 200 × 199 = 39800 DUPLICADO lines. Counting them by splitting on Environment.NewLine
            ' requires each entry to be on its own line.
            Assert.Equal(200 * 199, informe.Split(Environment.NewLine).Count(Function(l) l.Contains("DUPLICADO")))
        End Using
    End Sub

    ''' <summary>
    ''' The target is a different file that already exists, so the clash is with the disk rather
    ''' than with another pair.
    ''' </summary>
    <Fact>
    Public Sub Colisiones_UnNombreNuevoQueYaExisteEnElDisco_EsInvalido()
        Using carpeta As New CarpetaTemporal("a.jpg", "ya-existe.jpg")
            Dim coleccion As New ColeccionFicherosParaReemplazarNombreCO
            coleccion.Add(Pareja(carpeta, "a.jpg", "ya-existe.jpg"))
            Dim colisiones = ComprobarColisiones(coleccion)
            Assert.False(colisiones.ResultadoValidacion.IsValid)
            Assert.Contains("NO PUEDE existir en el disco", CStr(colisiones.ResultadoValidacion.ErrorContent))
        End Using
    End Sub

    ''' <summary>
    ''' An empty collection makes ExecuteTrabajo throw ArgumentException, unlike the rename task,
    ''' which ends Faulted without throwing.
    ''' </summary>
    <Fact>
    Public Sub Colisiones_UnaColeccionVaciaSeRechaza()
        Dim colisiones = BuscarColisionesDeNombresFicherosCqsTask.CreateNew
        colisiones.ValorEntradaColeccionParaRenombrar = New ColeccionFicherosParaReemplazarNombreCO
        Assert.Throws(Of ArgumentException)(Sub() colisiones.ExecuteTrabajo())
    End Sub
#End Region

#Region "Renombrar"
    ''' <summary>
    ''' Only the pair that went through Validate, and so carries the flag, is renamed. The pair that
    ''' was added without validation is left untouched. The task still ends RanToCompletion, but its
    ''' result is invalid and names the files that were not renamed.
    ''' </summary>
    <Fact>
    Public Sub Renombrar_CambiaLasParejasConSemaforo_YDejaLaOtraAvisando()
        Using carpeta As New CarpetaTemporal("a.jpg", "b.jpg")
            Dim coleccion As New ColeccionFicherosParaReemplazarNombreCO
            Dim conSemaforo = Pareja(carpeta, "a.jpg", "a-nuevo.jpg")
            conSemaforo.Validate()
            coleccion.Add(conSemaforo)
            coleccion.Add(Pareja(carpeta, "b.jpg", "b-nuevo.jpg"))

            Dim rename = RenameFicherosSeleccionadosCqsTask.CreateNew
            rename.ValorEntradaColeccionFicherosParaReemplazarNombre = coleccion
            rename.SeEscribeElLog = False
            ' ExecuteTrabajo vuelve con el trabajo acabado: el resultado se lee sin esperar.
            rename.ExecuteTrabajo()

            Assert.Equal(TaskStatus.RanToCompletion, rename.TaskStatus)
            Assert.True(carpeta.Fichero("a-nuevo.jpg").Exists)
            Assert.False(carpeta.Fichero("a.jpg").Exists)
            Assert.True(carpeta.Fichero("b.jpg").Exists)
            Assert.False(carpeta.Fichero("b-nuevo.jpg").Exists)
            Assert.False(rename.ResultadoValidacion.IsValid)
            Assert.Contains("no se cambiaron de nombre", CStr(rename.ResultadoValidacion.ErrorContent))
        End Using
    End Sub

    ''' <summary>
    ''' An empty batch does not throw: it ends Faulted, with EMPTY in the message.
    ''' </summary>
    <Fact>
    Public Sub Renombrar_UnLoteVacioTerminaFaultedConElMotivo()
        Dim rename = RenameFicherosSeleccionadosCqsTask.CreateNew
        rename.ValorEntradaColeccionFicherosParaReemplazarNombre = New ColeccionFicherosParaReemplazarNombreCO
        rename.SeEscribeElLog = False
        rename.ExecuteTrabajo()
        Assert.Equal(TaskStatus.Faulted, rename.TaskStatus)
        Assert.False(rename.ResultadoValidacion.IsValid)
        Assert.Contains("EMPTY", CStr(rename.ResultadoValidacion.ErrorContent))
    End Sub
#End Region

#Region "Log de las tareas"
    ''' <summary>
    ''' With the switch on, the load writes its report file inside the folder it lists; with the
    ''' switch off, no such file appears.
    ''' </summary>
    <Fact>
    Public Sub Log_ConElInterruptorSeEscribeElInformeEnLaCarpeta_YSinElNo()
        Dim informe As String = "InformeProceso_CargaFicherosDelDirectorioCQSTask.LandavelLog"
        Using carpeta As New CarpetaTemporal("a.jpg")
            CargarCarpeta(carpeta, paramSeEscribeElLog:=False)
            Assert.False(carpeta.Fichero(informe).Exists)
            Dim carga = CargarCarpeta(carpeta, paramSeEscribeElLog:=True)
            ' The second load runs after its own report exists, yet it lists only a.jpg, so the
            ' report file is kept out of the results.
            Assert.True(carpeta.Fichero(informe).Exists)
            ' El informe propio de la carga no aparece entre los ficheros encontrados.
            Assert.Equal("a.jpg", Assert.Single(carga.ValorSalidaColeccionObservableFicherosDelDirectorioFI).Name)
        End Using
    End Sub
#End Region

End Class
