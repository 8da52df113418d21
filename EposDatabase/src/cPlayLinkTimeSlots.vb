Public Class cPlayLinkTimeSlots

    Public Class cPlayLinkSlot

        Public m_dtEndTime As Date
        Public m_dtStartTime As Date
        Public m_iBandNo As Integer

    End Class

    Public Class cPlayLinkSlotTotal

        Public m_iBandNo As Integer
        Public m_iUsed As Integer

    End Class

End Class
