Public Class cReceiptDesignRec

    Public m_bDblHeight As Boolean
    Public m_bDblWidth As Boolean
    Public m_lCol As Long
    Public m_lRow As Long
    Public m_lWidth As Long

End Class
