Public Class cRoomSiteIdsDetailRec

    Public m_lSiteID As Long

    Public Enum eGuestlineHeaderFormat
        eAdds_Pos_Number
        eKeeps_Whole_Text
    End Enum

    Public Enum eNumFlags1
        ePostNonZeroOnly
        ePostToGuestLineHotel
        ePrintSigRec
        eStoredValuePostNettOnly
        PostItemValuesToRoomAfterDiscount
    End Enum

End Class
