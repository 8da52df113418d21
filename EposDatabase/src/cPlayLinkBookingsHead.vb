Public Class cPlayLinkBookingsHead
    Inherits cRecordset

    Public Class cPlayLinkBookingAvailabilityRec
    End Class

    Public Class cPlayLinkBookingsHeadRec
    End Class

    Public Enum eStatus
        Departed
        eAdvanceBooking
        eCheckIn
        eComplete
        ePulledTrans
        SeatedCheckedIn
    End Enum

End Class
