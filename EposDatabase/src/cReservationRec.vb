Public Class cReservationRec

    Public Enum eStatus
        eNone
        eBooked
        eConfirmed
        eNotReserved
        eReserved
        ReservationHold
    End Enum

End Class
