Public Class cReceiptHistory
    Inherits cRecordset
End Class
