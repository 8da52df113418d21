' Holds the licence number that PopulateMembers reads, the result type PopulateMembers returns,
' and the products that a licence or a caller can name.
Partial Public Class cLicenceInfo

    Public m_lLicenceNo As Long

    Public Class cPopulateMembersResult

        Public m_bFileCorrupt As Boolean
        Public m_bOK As Boolean
        Public m_iGenMethod As Integer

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
