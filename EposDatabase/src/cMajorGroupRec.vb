Public Class cMajorGroupRec

    Public m_iMajorGroup As Integer
    Public m_lRoomChargeCode As Long

End Class
