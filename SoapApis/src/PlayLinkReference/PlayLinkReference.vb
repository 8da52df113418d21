' Declares booking records and the results that wrap them. Headers hold customer, arrival, cost
' and deposit data, detail lines hold items, and check-in records hold a name with time in and
' out. Most results pair an eNumErrorStatus with error text and the data, and
' cGetPlayLinkBookingResult also flags whether a booking was found. The classes hold fields only.
Namespace PlayLinkReference

    Public Class cCheckInDataRec

        ''' <summary>
        ''' Times in and out are plain Integers, not Date values; nothing here fixes their unit, and
        ''' both are 0 when unset.
        ''' </summary>
        Public m_iTimeIn As Integer
        Public m_iTimeOut As Integer
        Public m_szCustomerName As String
    End Class

    Public Class cGetCheckInDataResult

        Public m_arrRecs As cCheckInDataRec()
        Public m_eErrorCode As eNumErrorStatus
    End Class

    Public Class cGetPlayLinkBookingResult

        ''' <summary>
        ''' m_bBookingFound is separate from the error code, so a result can report no error yet
        ''' hold no booking; m_objBooking is Nothing until set.
        ''' </summary>
        Public m_bBookingFound As Boolean
        Public m_eErrorCode As eNumErrorStatus
        Public m_objBooking As cPlayLinkBookingHeadRec
        Public m_szError As String
    End Class

    Public Class cGetPlayLinkBookingsDetailResult

        Public m_arrBookingDetail As cPlayLinkBookingDetRec()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class cGetPlayLinkBookingsResult

        Public m_arrBookings As cPlayLinkBookingHeadRec()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class cHandlePlayLinkCheckInCheckOutResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
    End Class

    Public Class cPlayLinkBookingDetRec

        Public m_bCommited As Boolean
        Public m_dtBusDate As Date
        Public m_dValue As Double
        Public m_iItemType As Integer
        Public m_iQty As Integer
        Public m_iUnits As Integer
        Public m_lClerkID As Long
        Public m_lID As Long
        Public m_lLineKey As Long
        Public m_lOffset As Long
        Public m_szDescription As String
    End Class

    Public Class cPlayLinkBookingHeadRec

        Public m_dDepositDue As Double
        Public m_dDepositPaid As Double
        Public m_dtArriveTime As Date
        Public m_dtBookingMadeOn As Date
        Public m_dtBusDate As Date
        Public m_dTotalCost As Double
        ''' <summary>
        ''' Defaults to await_arrival, which is 0 as the first eBookingStatus member.
        ''' </summary>
        Public m_eStatus As eBookingStatus
        Public m_iBookingArea As Integer
        Public m_iPlayDurationMin As Integer
        Public m_iStartTimeBand As Integer
        Public m_iTotalUnits As Integer
        Public m_lBookingRef As Long
        Public m_lClerkID As Long
        Public m_lCustomerID As Long
        Public m_lID As Long
        Public m_szAddress1 As String
        Public m_szAddress2 As String
        Public m_szAddress3 As String
        Public m_szAddress4 As String
        Public m_szContact As String
        Public m_szFirstName As String
        Public m_szLastName As String
        Public m_szPostcode As String
        Public m_szTelephone As String
        Public m_szTitle As String
    End Class

    Public Class cServiceTestResult

        Public m_eCompanyError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szVersion As String
    End Class

    Public Class cUpdatePlayLinkBookingResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_objBooking As cPlayLinkBookingHeadRec
        Public m_szError As String
    End Class

    Public Enum eBookingStatus
        await_arrival
        eAll
        eBooked
        eCheckInSold
        eCheckOutVoid
    End Enum

    ''' <summary>
    ''' Three names share 0 for success; the failure names are seven distinct values from 1 to 7, so
    ''' test for nonzero rather than against a single failure name.
    ''' </summary>
    Public Enum eNumErrorStatus
        eNoError = 0
        eNumSuccess = 0
        ResultOK = 0
        eCommsError = 1
        eCouldNotGetConnection = 2
        eNumError = 3
        error_occured = 4
        ErrorOccurred = 5
        eUnknownError = 6
        ResultERROR = 7
    End Enum

End Namespace
