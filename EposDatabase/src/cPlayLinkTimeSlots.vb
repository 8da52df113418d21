Public Class cPlayLinkTimeSlots

    Public Class cPlayLinkSlot
    End Class

End Class
