Public Class cPriceLevelsRec
End Class
