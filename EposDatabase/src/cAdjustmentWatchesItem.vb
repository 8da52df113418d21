Public Class cAdjustmentWatchesItem

    Public m_dChargeExtraOver As Double

    Public Enum eNumReqMethod
        CheapestUnitInBasket
        NumberOfItemsInBasket
        NumberOfItemsInMenu
        TotalQuantity
    End Enum

End Class
