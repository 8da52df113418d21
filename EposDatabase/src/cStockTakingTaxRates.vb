Public Class cStockTakingTaxRates
End Class
