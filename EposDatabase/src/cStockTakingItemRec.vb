Public Class cStockTakingItemRec
End Class
