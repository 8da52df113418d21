Public Class cPrintGroupRec

    Public m_bPrintBold As Boolean
    Public m_bPrintDblHeight As Boolean
    Public m_bPrintDblWidth As Boolean
    Public m_bPrintRed As Boolean
    Public m_lPrintGroupNo As Long

End Class
