Public Class cPlayLinkBookingsHead
    Inherits cRecordset

    Public Class cPlayLinkBookingAvailabilityRec

        Public m_bPullTransaction As Boolean

    End Class

    Public Class cPlayLinkBookingsHeadRec

        Public m_dDepositDue As Double
        Public m_dDepositPaid As Double
        Public m_dtArriveTime As Date
        Public m_dtBookingMadeOn As Date
        Public m_dTotalCost As Double
        Public m_iBookingArea As Integer
        Public m_iPlayDurationMin As Integer
        Public m_iStartTimeBand As Integer
        Public m_iTotalUnits As Integer
        Public m_lBookingRef As Long
        Public m_lCustomerID As Long
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szTitle As String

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
