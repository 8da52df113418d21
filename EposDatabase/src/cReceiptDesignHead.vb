Public Class cReceiptDesignHead
    Inherits cRecordset
End Class
