' Stands in for the name-checking window of the author's separate program H_FotosComprobarEstandarNombres2024.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows

''' <summary>Ventana que comprueba si los nombres de directorios y ficheros de una carpeta cumplen la norma.</summary>
Public Class MainWindowMenus

#Region "Propiedades"
    ''' <summary>Ruta de la carpeta a comprobar.</summary>
    Public Property ControlOpenFolderTexto As String
#End Region

#Region "Eventos"
    Private Sub MainWindowMenus_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AuxCargarFilas()
    End Sub

    Private Sub ButtonCerrar_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCerrar.Click
        Close()
    End Sub
#End Region

#Region "Normas de nombres"
    ''' <summary>Indica si el nombre de directorio sigue el patrón aaaa-mm-dd-Texto diverso.</summary>
    ''' <param name="paramNombre">Nombre del directorio.</param>
    Friend Shared Function CumpleNormaDirectorio(paramNombre As String) As Boolean
        Return paramNombre IsNot Nothing AndAlso Regex.IsMatch(paramNombre, "^[0-9]{4}-[0-9]{2}-[0-9]{2}-.+$")
    End Function

    ''' <summary>Indica si el nombre de fichero (sin extensión) sigue el patrón aaaa-mm-dd_001_Texto diverso.</summary>
    ''' <param name="paramNombre">Nombre del fichero sin extensión.</param>
    Friend Shared Function CumpleNormaFichero(paramNombre As String) As Boolean
        Return paramNombre IsNot Nothing AndAlso Regex.IsMatch(paramNombre, "^[0-9]{4}-[0-9]{2}-[0-9]{2}_[0-9]{3}_.+$")
    End Function
#End Region

#Region "Auxiliares"
    ''' <summary>Fila mostrada en la lista.</summary>
    Private NotInheritable Class AuxFila
        Public Property Tipo As String
        Public Property Nombre As String
        Public Property Cumple As String
    End Class

    ''' <summary>Rellena la lista con el primer nivel de la carpeta o muestra un mensaje.</summary>
    Private Sub AuxCargarFilas()
        TextBlockTitulo.Text = "Carpeta: " & ControlOpenFolderTexto
        Dim filas As New List(Of AuxFila)
        Try
            If String.IsNullOrWhiteSpace(ControlOpenFolderTexto) OrElse Not Directory.Exists(ControlOpenFolderTexto) Then
                AuxMostrarMensaje("La carpeta no existe o no se ha indicado.")
                Return
            End If
            For Each directorio In New DirectoryInfo(ControlOpenFolderTexto).GetDirectories()
                filas.Add(New AuxFila With {.Tipo = "Directorio", .Nombre = directorio.Name, .Cumple = AuxSiNo(CumpleNormaDirectorio(directorio.Name))})
            Next
            For Each fichero In New DirectoryInfo(ControlOpenFolderTexto).GetFiles()
                filas.Add(New AuxFila With {.Tipo = "Fichero", .Nombre = fichero.Name,
                               .Cumple = AuxSiNo(CumpleNormaFichero(Path.GetFileNameWithoutExtension(fichero.Name)))})
            Next
            If filas.Count = 0 Then AuxMostrarMensaje("La carpeta está vacía.")
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            AuxMostrarMensaje("No se ha podido leer la carpeta: " & ex.Message)
        End Try
        ListViewNombres.ItemsSource = filas
    End Sub

    ''' <summary>Muestra una línea de mensaje encima de la lista.</summary>
    Private Sub AuxMostrarMensaje(paramTexto As String)
        TextBlockMensaje.Text = paramTexto
        TextBlockMensaje.Visibility = Visibility.Visible
    End Sub

    ''' <summary>Convierte un booleano en "Sí" o "No".</summary>
    Private Shared Function AuxSiNo(paramValor As Boolean) As String
        Return If(paramValor, "Sí", "No")
    End Function
#End Region

End Class
