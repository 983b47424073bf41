Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>One discharge-summary template or report section, as the page hands it to DischargeSummaryBLL.</summary>
    Public Class DischargeSummaryDto
        Public Property SlNo As Integer
        Public Property DpCode As String
        Public Property Description As String
        Public Property ColumnName As String
        Public Property DisplayDesc As String
        Public Property SortOrder As Integer
        Public Property DisplayDescRpt As String
        ''' <summary>
        ''' Kept as text. DischargeSummaryBLL converts it with Val and CInt, so blank or non-numeric
        ''' text is stored as 0.
        ''' </summary>
        Public Property SortOrderRpt As String
        Public Property Type As String
        Public Property SourceType As String
        Public Property TemplateReqd As String
        ''' <summary>
        ''' Defaults to "N", so a Dto whose caller never sets it writes N to dtc_deathsum.
        ''' </summary>
        Public Property DeathSumSel As String = "N"
        ''' <summary>
        ''' SaveDischargeRpt puts the template into the report only when this is 1.
        ''' </summary>
        Public Property Selected As Integer
        Public Property Status As String
        Public Property USCode As String
        ''' <summary>
        ''' Converted with CDate when saving, so it must parse as a date.
        ''' </summary>
        Public Property EDate As String
    End Class
End Namespace
