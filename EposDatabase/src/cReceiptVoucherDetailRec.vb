Public Class cReceiptVoucherDetailRec

    Public m_bBold As Boolean
    Public m_bDblHeight As Boolean
    Public m_bDblWidth As Boolean
    Public m_bUnderLine As Boolean

End Class
