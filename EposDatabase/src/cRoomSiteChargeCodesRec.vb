''' <summary>A charge code of a rooms site's system: a row of RoomSiteChargeCodes.</summary>
Public Class cRoomSiteChargeCodesRec

    Public m_lSiteID As Long
    Public m_eCodeType As cRoomSiteChargeCodes.enumCodeType

    Public Property RezChargeCode As String = String.Empty
    Public Property Description As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSiteID = objRs.LongValue("SiteId")
        ' The stored number is cast to the enum unchanged, so 1 reads as both CCT_ITEM and
        ' PosCodes and 2 as both media names, and GetCodes matches either name.
        m_eCodeType = CType(objRs.IntValue("CodeType"), cRoomSiteChargeCodes.enumCodeType)
        RezChargeCode = objRs.StringValue("RezChargeCode")
        Description = objRs.StringValue("Description")
    End Sub

End Class
