Public Class cPluPrices
End Class
