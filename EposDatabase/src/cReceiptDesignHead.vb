Public Class cReceiptDesignHead
End Class
