Public Class cStockTakingOrderDetail
    Inherits cRecordset

    Public Class cOrderDetRec
    End Class

    Public Enum eColumnID
        eDesc
        eNet
        eProduct
        eQty
        eSubTotal
        eTemperature
        eTotal
        eUnit
        eUnitPrice
        eVat
    End Enum

End Class
