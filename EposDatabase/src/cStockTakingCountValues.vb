Public Class cStockTakingCountValues
End Class
