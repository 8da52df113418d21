Public Class cRoomSiteIdsDetailRec

    Public Enum eGuestlineHeaderFormat
        eAdds_Pos_Number
        eKeeps_Whole_Text
    End Enum

End Class
