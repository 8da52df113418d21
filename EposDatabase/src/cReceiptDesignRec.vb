Public Class cReceiptDesignRec
End Class
