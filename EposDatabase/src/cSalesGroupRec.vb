Public Class cSalesGroupRec

    Public m_iMajorGroup As Integer
    Public m_iSalesGroup As Integer
    Public m_lRoomChargeCode As Long

End Class
