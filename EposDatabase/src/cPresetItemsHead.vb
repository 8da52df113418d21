Public Class cPresetItemsHead

    Public Enum eNumType
        Amount
        Cashbacks
        CreditCard
        CustomerName
        eCashBackValues
        ePresetCollectionTimes
        LocationNo
        Quantity
        TrackPreset
    End Enum

End Class
