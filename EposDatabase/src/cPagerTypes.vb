Public Class cPagerTypes
    Inherits cRecordset

    Public Class cPagerTypesRec
    End Class

    Public Enum ePagerCommsType
        ComPort
        ePagerComport
        ePagerIPAddress
        Network
    End Enum

    Public Enum ePagerDeviceType
        classicPager
        CloudGuest
        ePagerHoneyWellGenius
        eSpeedLinkPager
        eUrbanAirship
        PlusPaging
        standardCPG
    End Enum

    ' 003 names no member of this enum: it holds only the zero value.
    Public Enum ePagerMode
        None
    End Enum

End Class
