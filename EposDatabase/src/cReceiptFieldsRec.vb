Public Class cReceiptFieldsRec
End Class
