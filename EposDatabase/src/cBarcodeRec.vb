Public Class cBarcodeRec
End Class
