Public Class cReceiptDesignRowRec
End Class
