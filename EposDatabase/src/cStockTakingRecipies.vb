Public Class cStockTakingRecipies
End Class
