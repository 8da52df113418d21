Public Class cStockTakingProducts

    Public Class cProductRec
    End Class

End Class
