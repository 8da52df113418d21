Public Class cRoomSiteChargeCodesRec

    Public m_lSiteID As Long

End Class
