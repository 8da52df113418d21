Public Class cReceiptDesignHeadRec
End Class
