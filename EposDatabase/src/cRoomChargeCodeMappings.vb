Public Class cRoomChargeCodeMappings

    Public Class cPosChargeCode
    End Class

    Public Class cPosSeatingArea

        Public m_lPosSeatingArea As Long
        Public m_lSiteID As Long
        Public m_szMapping As String

    End Class

    Public Class cPosShiftNumbers

        Public m_lPosShiftNo As Long
        Public m_lSiteID As Long
        Public m_szMapping As String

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
