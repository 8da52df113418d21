Public Class cPlayLinkBookingsDet

    Public Class cPlayLinkBookingsDetRec
    End Class

End Class
