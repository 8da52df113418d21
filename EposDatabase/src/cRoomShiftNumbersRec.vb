Public Class cRoomShiftNumbersRec

    Public m_iShiftNumber As Integer

End Class
