Public Class cReceiptHistory
End Class
