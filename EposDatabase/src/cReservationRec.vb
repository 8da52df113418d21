Public Class cReservationRec

    Public m_lCovers As Long
    Public m_lDataBaseID As Long
    Public m_szCustomerName As String

    Public Enum eStatus
        eNone
        eBooked
        eConfirmed
        eNotReserved
        eReserved
        ReservationHold
    End Enum

End Class
