''' <summary>
''' Patrones de expresión regular que llevan los nombres de fichero a la norma del programa,
''' aaaa-mm-dd_001_Texto diverso.
''' </summary>
Public NotInheritable Class GlobalCodigosRegEx

#Region "Fecha, número y texto separados por guiones"
    ''' <summary>
    ''' aaaa-mm-dd-001-Texto diverso.ext
    ''' </summary>
    Public Const PatronRegExBuscarNomficMasNumeroGuiones As String = "^(\d{4}-\d{2}-\d{2})-(\d{3})-(.+)$"
    ''' <summary>
    ''' aaaa-mm-dd_001_Texto diverso.ext
    ''' </summary>
    Public Const PatronRegExReemplazarPorNomficMasNumero As String = "$1_$2_$3"
#End Region

#Region "Sólo fecha y número"
    ''' <summary>
    ''' aaaa-mm-dd-001.ext
    ''' </summary>
    Public Const PatronRegExBuscarNomficSoloNumero As String = "^(\d{4}-\d{2}-\d{2})-(\d{3})(\.[^.]+)$"
    ''' <summary>
    ''' aaaa-mm-dd_001.ext
    ''' </summary>
    Public Const PatronRegExReemplazarPorNomficSoloNumero As String = "$1_$2$3"
#End Region

End Class
