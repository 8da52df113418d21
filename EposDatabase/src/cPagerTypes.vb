Public Class cPagerTypes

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

End Class
