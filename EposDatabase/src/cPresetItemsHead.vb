Public Class cPresetItemsHead
    Inherits cRecordset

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
