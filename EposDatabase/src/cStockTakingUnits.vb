Public Class cStockTakingUnits
End Class
