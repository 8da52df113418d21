Public Class cRoomChargeCodeMappingsRec

    Public m_lPoSChargeCode As Long
    Public m_lSeatingArea As Long
    Public m_lShiftNumber As Long
    Public m_lSiteID As Long

End Class
