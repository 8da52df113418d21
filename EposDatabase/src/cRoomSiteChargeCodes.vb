Public Class cRoomSiteChargeCodes
    Inherits cRecordset

    Public Enum enumCodeType
        CCT_ITEM
        CCT_MEDIA
        eGeneral
        MediaCodes
        PosCodes
    End Enum

End Class
