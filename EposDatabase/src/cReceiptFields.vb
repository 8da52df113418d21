Public Class cReceiptFields
End Class
