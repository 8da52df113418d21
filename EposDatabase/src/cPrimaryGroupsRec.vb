Public Class cPrimaryGroupsRec

    Public m_lPrimaryGroup As Long
    Public m_lRoomChargeCode As Long

End Class
