' Declares room-account results for adding charges singly or in bulk, settling, checking out, and
' listing checked-in rooms, room info and account transactions. Charge-side results report through
' eNumRoomChargeStatus and lookups through eNumRoomStatus, both with 0 as success, while
' cServiceTestResult uses eNumErrorStatus. The records hold fields only.
Namespace RoomsReference

    Public Class cAddRoomChargeBulkResult

        Public m_eErrorCode As eNumRoomChargeStatus
        Public m_szError As String
    End Class

    Public Class cAddRoomChargeResult

        Public m_eErrorCode As eNumRoomChargeStatus
        Public m_szError As String
    End Class

    Public Class cAddRoomSettleMentResult

        Public m_dBalance As Double
        Public m_eErrorCode As eNumRoomChargeStatus
        Public m_szError As String
    End Class

    Public Class cCheckOutRoomResult

        Public m_eErrorCode As eNumRoomChargeStatus
        Public m_szError As String
    End Class

    Public Class cGetCheckedInRoomsResult

        Public m_arrBookings As cRoomBookingInfo()
        Public m_eErrorCode As eNumRoomStatus
        Public m_szError As String
    End Class

    Public Class cGetRoomAccountsResult

        Public m_arrTransactions As cRoomTransactionInfo()
        Public m_dBalance As Double
        Public m_eErrorCode As eNumRoomStatus
        Public m_lBookingRef As Long
        Public m_szError As String
        Public m_szGuestName As String
    End Class

    Public Class cGetRoomInfoResult

        Public m_arrBookings As cRoomBookingInfo()
        Public m_eErrorCode As eNumRoomStatus
        Public m_szError As String
    End Class

    Public Class cRoomBookingInfo

        Public m_dBalance As Double
        Public m_lBookingRef As Long
        Public m_lRoomNo As Long
        Public m_szGuestName As String
    End Class

    Public Class cRoomChargeItem

        Public m_dTotalVal As Double
        Public m_iItemType As Integer
        Public m_iModifier As Integer
        Public m_iPriceLevel As Integer
        Public m_iQty As Integer
        Public m_lLineKey As Long
        Public m_lOffset As Long
        Public m_szDescription As String
    End Class

    Public Class cRoomTransactionInfo

        Public m_dtDate As Date
        Public m_iSaleType As Integer
        Public m_iTerminal As Integer
        ''' <summary>
        ''' m_SalValue is Decimal while the balances elsewhere here are Double, so summing
        ''' transactions into a balance converts to Double.
        ''' </summary>
        Public m_SalValue As Decimal
        Public m_szDesc As String
        Public m_szLocation As String
    End Class

    Public Class cServiceTestResult

        Public m_bTillIsAuthed As Boolean
        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As eNumErrorStatus
        Public m_eLocationError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    Public Enum eNumErrorStatus
        NoError = 0
        ErrorOccurred = 1
    End Enum

    ''' <summary>
    ''' eOk and eRoomChargeOK are both 0; LocalWebServiceError (1) is the only named failure.
    ''' </summary>
    Public Enum eNumRoomChargeStatus
        eOk = 0
        eRoomChargeOK = 0
        LocalWebServiceError = 1
    End Enum

    ''' <summary>
    ''' Only success is named, so any nonzero code has no member name and prints as a number.
    ''' </summary>
    Public Enum eNumRoomStatus
        ensNoError = 0
        eNumRoomSuccess = 0
    End Enum

End Namespace
