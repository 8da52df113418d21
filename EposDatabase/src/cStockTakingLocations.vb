Public Class cStockTakingLocations
End Class
