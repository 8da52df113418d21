Public Class cStockTakingOrderDetail

    Public Class cOrderDetRec
    End Class

End Class
