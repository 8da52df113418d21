Public Class cPluPricesRec
End Class
