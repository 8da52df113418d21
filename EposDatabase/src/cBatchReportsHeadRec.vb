Public Class cBatchReportsHeadRec

    Public m_bCashdec As Boolean
    Public m_bConsolidate As Boolean
    Public m_bNoTerminalSelection As Boolean
    Public m_bZClearLevel As Boolean
    Public m_iCashDrawer As Integer
    Public m_lLevelNo As Long
    Public m_lReportNo As Long
    Public m_lSelectLocation As Long

End Class
