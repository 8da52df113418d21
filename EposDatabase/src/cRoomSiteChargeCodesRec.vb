Public Class cRoomSiteChargeCodesRec
End Class
