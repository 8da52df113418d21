Public Class cPrinterRec
End Class
