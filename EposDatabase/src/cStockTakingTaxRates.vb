Public Class cStockTakingTaxRates

    Public Class cTaxResult
    End Class

End Class
