' Stand-in for the author's library Dll_Infraestructura2024 (Util.Ensamblado): the full name of a file
' in the program's resources folder.
Imports System.IO

Namespace Util.Ensamblado

    ''' <summary>
    ''' Nombre completo de un fichero dentro de la carpeta Recursos que está junto al ejecutable.
    ''' </summary>
    Public Class GeneradorNombreCompletoEnCarpetaRecursos2024
        Implements IDisposable

        Private Const CARPETA_RECURSOS As String = "Recursos"
        Private ReadOnly campoNombreFichero As String

        Public Property ValorSalidaNombreCompletoFicheroString As String = String.Empty

        Public Sub New(paramNombreFichero As String)
            Me.campoNombreFichero = paramNombreFichero
        End Sub

        Public Sub ExecuteTrabajo()
            Me.ValorSalidaNombreCompletoFicheroString = Path.Combine(AppContext.BaseDirectory, CARPETA_RECURSOS, Me.campoNombreFichero)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
