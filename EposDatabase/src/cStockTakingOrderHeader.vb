Public Class cStockTakingOrderHeader
    Inherits cRecordset

    Public Class cOrderHeaderRec
    End Class

    Public Enum eNumOrderType
        eDelivery
        eInstore
        eStockTransfer
    End Enum

End Class
