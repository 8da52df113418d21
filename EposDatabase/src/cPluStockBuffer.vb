Public Class cPluStockBuffer
End Class
