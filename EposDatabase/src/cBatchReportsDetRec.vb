''' <summary>
''' One line of a batch report as BatchReportsDet holds it: the report to run (its type and up to
''' three offsets), how it is shown, and an optional custom totalizer with its operator.
''' InitFromDatabase fills every field from the recordset's current row. TotalizerText then builds
''' display text for the totalizer from the operator's EnumText and the totalizer's name in the
''' global options.
''' </summary>
Public Class cBatchReportsDetRec

    Public m_bHideQty As Boolean
    Public m_bHideSection As Boolean
    Public m_bMultiSelectOffset1 As Boolean
    Public m_bMultiSelectOffset2 As Boolean
    Public m_bMultiSelectOffset3 As Boolean
    Public m_bShowPercent As Boolean
    Public m_bShowTotal As Boolean
    Public m_lCustomTotalizer As Long
    Public m_lReportOffset As Long
    Public m_lReportSubOffset As Long
    Public m_lReportSubOffset2 As Long
    Public m_szReportDesc As String = String.Empty
    Public m_eReportType As cReportTotals.eNumReports
    Public m_eCustomOperator As eCustomOperator

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eCustomOperator
        None
    End Enum

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_szReportDesc = objRs.StringValue("ReportDesc")
        ' ReportType is read as a Long and cast onto cReportTotals.eNumReports, so any stored
        ' number is kept even if no member names it.
        m_eReportType = CType(objRs.LongValue("ReportType"), cReportTotals.eNumReports)
        m_lReportOffset = objRs.LongValue("ReportOffset")
        m_lReportSubOffset = objRs.LongValue("ReportSubOffset")
        m_lReportSubOffset2 = objRs.LongValue("ReportSubOffset2")
        m_bShowTotal = objRs.BoolValue("ShowTotal")
        m_bShowPercent = objRs.BoolValue("ShowPercent")
        m_eCustomOperator = CType(objRs.IntValue("CustomOperator"), eCustomOperator)
        m_lCustomTotalizer = objRs.LongValue("CustomTotalizer")
        m_bHideSection = objRs.BoolValue("HideSection")
        m_bMultiSelectOffset1 = objRs.BoolValue("MultiSelectOffset1")
        m_bMultiSelectOffset2 = objRs.BoolValue("MultiSelectOffset2")
        m_bMultiSelectOffset3 = objRs.BoolValue("MultiSelectOffset3")
        m_bHideQty = objRs.BoolValue("HideQty")
    End Sub

    ''' <summary>The custom totalizer the report adds to, by its name in the global options; empty when none.</summary>
    Public ReadOnly Property TotalizerText() As String
        Get
            ' Only totalizers 1 to 5 are named; 0, negative or larger numbers give an empty
            ' string. The number itself indexes m_szTotalizerText. Trim drops the space when the
            ' operator text or the name is empty.
            If m_lCustomTotalizer < 1 OrElse m_lCustomTotalizer > 5 Then Return String.Empty
            Return (EnumText(m_eCustomOperator) & " " & cGlobalOptions.GetOption().m_szTotalizerText(CInt(m_lCustomTotalizer))).Trim()
        End Get
    End Property

End Class
