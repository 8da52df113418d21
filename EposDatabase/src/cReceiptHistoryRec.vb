Public Class cReceiptHistoryRec
End Class
