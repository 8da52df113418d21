Public Class cPricelevels
End Class
