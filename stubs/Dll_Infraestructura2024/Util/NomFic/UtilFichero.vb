' Stand-in for the author's library Dll_Infraestructura2024 (Util.NomFic): file-name rules and the
' rename of one file.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls
Imports Dll_Infraestructura2024.Util.Interfaces
Imports Dll_Infraestructura2024.Util.Task

Namespace Util.NomFic

    Public NotInheritable Class UtilFichero

        ''' <summary>
        ''' Mismo fichero: la misma ruta completa, sin distinguir mayúsculas. Nothing nunca lanza.
        ''' </summary>
        Public Overloads Shared Function Equals(paramUno As FileInfo, paramDos As FileInfo) As Boolean
            Return Directorios.UtilDirectorios.Equals(paramUno, paramDos)
        End Function

    End Class

    ''' <summary>
    ''' Un nombre de fichero es válido si existe, no está en blanco, no tiene caracteres no válidos y
    ''' cabe en los límites de longitud de nombre (255) y de ruta (260).
    ''' </summary>
    Public Class NombreFicheroFileInfoValidationRule
        Inherits ValidationRule
        Implements IDisposable

        Private Const LONGITUD_MAXIMA_NOMBRE As Integer = 255
        Private Const LONGITUD_MAXIMA_RUTA As Integer = 260

        Public Property ResultadoValidacion As ValidationResult = New ValidationResult(False, "Proceso [Validate] no ejecutado")

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Me.ResultadoValidacion IsNot Nothing AndAlso Me.ResultadoValidacion.IsValid
            End Get
        End Property

        Public Overloads Function Validate(paramFichero As FileInfo) As ValidationResult
            Return Me.Validate(paramFichero, CultureInfo.CurrentCulture)
        End Function

        Public Overrides Function Validate(paramValue As Object, paramCultureInfo As CultureInfo) As ValidationResult
            Dim fichero As FileInfo = TryCast(paramValue, FileInfo)
            Dim problema As String = Nothing
            If fichero Is Nothing Then
                problema = "El fichero tiene un valor [NULL]"
            ElseIf String.IsNullOrWhiteSpace(fichero.Name) Then
                problema = $"El nombre del fichero [{fichero.FullName}] está en blanco"
            ElseIf fichero.Name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
                problema = $"El nombre del fichero [{fichero.Name}] tiene caracteres no válidos"
            ElseIf fichero.Name.Length > LONGITUD_MAXIMA_NOMBRE OrElse fichero.FullName.Length > LONGITUD_MAXIMA_RUTA Then
                problema = $"El nombre del fichero [{fichero.FullName}] es demasiado largo"
            End If
            If problema Is Nothing Then
                Me.ResultadoValidacion = New ValidationResult(True, $"Nombre válido [{fichero.FullName}]")
            Else
                Me.ResultadoValidacion = New ValidationResult(False, $"ERROR - Regla de negocio: {problema}")
            End If
            Return Me.ResultadoValidacion
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.ResultadoValidacion = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Cambia el nombre de un fichero (lo mueve al nombre nuevo, sin sobrescribir).
    ''' </summary>
    Public Class FileRename2024Cqs
        Inherits VariablesTaskBase
        Implements ICommandSencilla

        Public Property ValorEntradaNombreFicheroViejoFI As FileInfo
        Public Property ValorEntradaNombreFicheroNuevoFI As FileInfo

        Public Shared Function CreateNew() As FileRename2024Cqs
            Return New FileRename2024Cqs
        End Function

        Public Event CanExecuteChanged As EventHandler Implements ICommandSencilla.CanExecuteChanged

        Public Function CanExecute() As Boolean Implements ICommandSencilla.CanExecute
            Return Me.ValorEntradaNombreFicheroViejoFI IsNot Nothing AndAlso Me.ValorEntradaNombreFicheroNuevoFI IsNot Nothing
        End Function

        Public Sub ExecuteTrabajo() Implements ICommandSencilla.ExecuteTrabajo
            If Not Me.CanExecute() Then
                Me.ResultadoValidacion = New ValidationResult(False, "Proceso [FileRename] no ejecutado: falta el fichero viejo o el nuevo")
                Exit Sub
            End If
            Dim viejo As String = Me.ValorEntradaNombreFicheroViejoFI.FullName
            Dim nuevo As String = Me.ValorEntradaNombreFicheroNuevoFI.FullName
            Try
                File.Move(viejo, nuevo, overwrite:=False)
                Me.ResultadoValidacion = New ValidationResult(True, $"Proceso [FileRename] - Ok - [{viejo}] ahora es [{nuevo}]")
            Catch ex As Exception
                Me.ResultadoValidacion = New ValidationResult(False, $"Proceso [FileRename] - ERROR - [{viejo}] no se ha cambiado a [{nuevo}]: {ex.Message}")
            End Try
        End Sub

    End Class

End Namespace
