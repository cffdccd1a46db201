Imports System.IO
Imports H_FotosFicherosRulesRenameRegEx2024.LayerAccesoDatos
Imports H_FotosFicherosRulesRenameRegEx2024.Util.Menus
Imports Xunit

''' <summary>
''' Las reglas en que se apoyan los trabajos, y los textos de la ventana Acerca de.
''' </summary>
Public Class ReglasTests

    ''' <summary>
    ''' The collection keys pairs by the original file's path without regard to letter case. Adding
    ''' a pair whose old path differs from a member's only in case replaces that member, so one pair
    ''' remains and it is the later one. Remove does not match by paths: a fresh pair built from the
    ''' member's own two FileInfo objects is not found, while the stored instance is removed.
    ''' </summary>
    <Fact>
    Public Sub Coleccion_UnaParejaPorRutaOriginalSinMayusculas_YRemoveSoloQuitaUnMiembro()
        ' None of these files are created, so the test depends on Create, Add and Remove working
        ' on paths that are not on disk.
        Dim carpeta As String = Path.GetTempPath()
        Dim primera = UnItemColeccionFicheros.Create(New FileInfo(Path.Combine(carpeta, "Foto.jpg")), New FileInfo(Path.Combine(carpeta, "uno.jpg")))
        Dim mismaRuta = UnItemColeccionFicheros.Create(New FileInfo(Path.Combine(carpeta, "FOTO.JPG")), New FileInfo(Path.Combine(carpeta, "dos.jpg")))
        Dim coleccion As New ColeccionFicherosParaReemplazarNombreCO
        coleccion.Add(primera)
        coleccion.Add(mismaRuta)
        Assert.Same(mismaRuta, Assert.Single(coleccion))

        Dim copiaNoMiembro = UnItemColeccionFicheros.Create(mismaRuta.FicheroViejoFI, mismaRuta.FicheroNuevoFI)
        Assert.False(coleccion.Remove(copiaNoMiembro))
        Assert.True(coleccion.Remove(mismaRuta))
        Assert.Empty(coleccion)
    End Sub

    ''' <summary>
    ''' Validate both returns a result and sets SemaforoPuedoCambiarElNombre to match it. The flag
    ''' is recomputed on each call: it goes from true to false once the target name exists on disk.
    ''' </summary>
    <Fact>
    Public Sub Pareja_ValidateFijaElSemaforoSegunElResultado()
        Using carpeta As New CarpetaTemporal("a.jpg")
            Dim pareja = UnItemColeccionFicheros.Create(carpeta.Fichero("a.jpg"), carpeta.Fichero("b.jpg"))
            Assert.True(pareja.Validate().IsValid)
            Assert.True(pareja.SemaforoPuedoCambiarElNombre)

            ' A new FileInfo is assigned after the file is written, so the second Validate does
            ' not depend on state held by the earlier object.
            File.WriteAllText(carpeta.Fichero("b.jpg").FullName, "ocupado")
            pareja.FicheroNuevoFI = carpeta.Fichero("b.jpg")
            Assert.False(pareja.Validate().IsValid)
            Assert.False(pareja.SemaforoPuedoCambiarElNombre)

            ' Sólo cambian las mayúsculas: es el mismo fichero.
            Dim mismoFichero = UnItemColeccionFicheros.Create(carpeta.Fichero("a.jpg"), carpeta.Fichero("A.jpg"))
            Dim resultado = mismoFichero.Validate()
            Assert.False(resultado.IsValid)
            ' A case-only rename is rejected with "SON IGUALES" in the message, which reports old
            ' and new as the same file rather than as a taken name.
            Assert.Contains("SON IGUALES", CStr(resultado.ErrorContent))
        End Using
    End Sub

    ''' <summary>
    ''' One rule instance validates two collections in turn. The first has two pairs aimed at c.jpg
    ''' and fails; the second is clean and must pass, so rejections from one Validate call may not
    ''' carry into the next.
    ''' </summary>
    <Fact>
    Public Sub ReglaColeccion_OtraValidacionNoArrastraLosRechazosDeLaAnterior()
        Using carpeta As New CarpetaTemporal("a.jpg", "b.jpg")
            Dim conChoque As New ColeccionFicherosParaReemplazarNombreCO
            conChoque.Add(UnItemColeccionFicheros.Create(carpeta.Fichero("a.jpg"), carpeta.Fichero("c.jpg")))
            conChoque.Add(UnItemColeccionFicheros.Create(carpeta.Fichero("b.jpg"), carpeta.Fichero("c.jpg")))
            Dim limpia As New ColeccionFicherosParaReemplazarNombreCO
            limpia.Add(UnItemColeccionFicheros.Create(carpeta.Fichero("a.jpg"), carpeta.Fichero("d.jpg")))

            Using regla = H_FotosFicherosRulesRenameRegEx2024.ColeccionObsevableParaCambioDeNombreValidationRule.CreateNew()
                Assert.False(regla.Validate(conChoque, Nothing).IsValid)
                Dim resultado = regla.Validate(limpia, Nothing)
                ' The rule's ErrorContent is passed as the assertion message so that a failure
                ' shows the rule's own report.
                Assert.True(resultado.IsValid, CStr(resultado.ErrorContent))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AcercaDe_CopyrightConLosAnnosYVersionConFecha()
        Using copyright = StatusBarTextoCopyrightCQS.CreateNew()
            copyright.ExecuteTrabajo()
            Assert.Contains($"2024 - {DateTime.Now.Year:0000}", copyright.GetTextoCopyright)
        End Using

        Using version As New GetVersionInfo("Titulo")
            Assert.Matches("^Versión: \d+\.\d+$", version.VersionDosCifras)
            ' La versión, como el nombre y la fecha, es la del programa que arranca.
            Dim versionEntrada = Reflection.Assembly.GetEntryAssembly().GetName().Version
            Assert.Equal($"Versión: {versionEntrada.Major}.{versionEntrada.Minor}", version.VersionDosCifras)
            ' The date text starts with either Instalada or Compilada, then a year/month/day T
            ' hour:minute stamp, and ends with a space.
            Assert.Matches("^(Instalada|Compilada): \d{4}/\d{2}/\d{2} T \d{2}:\d{2} $", version.FechaCompilacion)
            ' The combined line joins the title, the version text and the date text with " - ".
            Assert.Equal($"Titulo - {version.VersionDosCifras} - {version.FechaCompilacion}", version.GetNombreVersionFechaCompilacion)
        End Using
    End Sub

End Class
