Public Class cLicenceInfo

    Public Class cPopulateMembersResult
    End Class

    Public Enum eProduct
        ChargeNow
        CoreEPOS
        eBack_Office
        eCata
        eClockOnOff
        Epos
        ePosLinkComms
        ePosLinkTablePlan
        eStandAlone
        GX
        ResidencePMS
        XaleExtreme
    End Enum

End Class
