Public Class cPlayLinkTimeSlots

    Public Class cPlayLinkSlot
    End Class

    Public Class cPlayLinkSlotTotal
    End Class

End Class
