Public Class cGetTotalsResult

    Public Class cRoomsUsed
    End Class

End Class
