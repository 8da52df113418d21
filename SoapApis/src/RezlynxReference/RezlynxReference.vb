Namespace RezlynxReference

    Public Enum BookingSearchBookingStatus
        CHECKED_IN
        Confirmed
    End Enum

    Public Enum BookingSearchBookingType
        FutureBooking
    End Enum

    Public Class FinancialTransaction

        Public AnalysisCode As String
        Public Description As String
        Public GrossTotal As Double
        Public Quantity As Integer
        Public ShiftNo As Integer
    End Class

    Public Class FinancialTransactionHeader
    End Class

    Public Class ReservationBookingSearchFilters

        Public returnAllGuestsInNameSearches As Boolean
    End Class

    Public Class ReservationBookingSearchGuestProfile
    End Class

    Public Class ReservationBookingSearchResults
    End Class

    Public Class ZReadPayment
    End Class

    Public Class ZReadPayments
    End Class

    Public Class ZReadSale
    End Class

    Public Class ZReadSales
    End Class

    Public Class cResponse

        Public ExceptionDescription As String
    End Class

    Public Class cpmsbkg_RoomFolioInfoV2FolioItem
    End Class

    Public Class cpmsbkg_RoomFolioInfoV2Item
    End Class

    Public Class cpmsbkg_RoomFolioItemsAndBalance
    End Class

    Public Class cpmsbkg_RoomFolioItemsAndBalance_Item
    End Class

    Public Class cpmscfg_AnalList
    End Class

    Public Class cpmscfg_AnalList_AnalItem
    End Class

    Public Class cpmscfg_PayTypeList
    End Class

    Public Class cpmscfg_PayTypeList_PayTypeItem
    End Class

    Public Enum epmsbkg_RoomFolioInfoReq_RetrievalMethod
        RoomNumber
    End Enum

    Public Enum epmsbkg_RoomFreePostingMethod
        EMPOSTM_WITH_AUTHORISATION
        rfpmCurrentVariableDate
    End Enum

End Namespace
