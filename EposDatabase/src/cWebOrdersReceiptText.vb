Public Class cWebOrdersReceiptText
End Class
