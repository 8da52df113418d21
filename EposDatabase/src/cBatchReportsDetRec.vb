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
    Public m_szReportDesc As String

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum eCustomOperator
        None
    End Enum

End Class
