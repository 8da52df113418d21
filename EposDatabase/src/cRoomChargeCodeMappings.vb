Public Class cRoomChargeCodeMappings

    Public Class cPosChargeCode
    End Class

    Public Class cPosSeatingArea
    End Class

    Public Class cPosShiftNumbers
    End Class

    Public Enum enumCodeType
        CCT_ITEM
        CCT_MEDIA
        eItem
        eItemMapping
        eMedia
        eMediaMapping
        eServiceCharge
        ItemCode
        Items
        MapToReasonCodeSale
        MediaCode
        MediaType
    End Enum

End Class
