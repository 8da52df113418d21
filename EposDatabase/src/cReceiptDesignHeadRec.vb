Public Class cReceiptDesignHeadRec

    Public m_lRows As Long

End Class
