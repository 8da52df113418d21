Public Class cStockTakingOrderHeader

    Public Class cOrderHeaderRec
    End Class

End Class
