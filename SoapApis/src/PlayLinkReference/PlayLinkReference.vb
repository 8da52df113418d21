Namespace PlayLinkReference

    Public Class cCheckInDataRec
    End Class

    Public Class cGetCheckInDataResult
    End Class

    Public Class cGetPlayLinkBookingResult
    End Class

    Public Class cGetPlayLinkBookingsDetailResult
    End Class

    Public Class cGetPlayLinkBookingsResult
    End Class

    Public Class cHandlePlayLinkCheckInCheckOutResult
    End Class

    Public Class cPlayLinkBookingDetRec
    End Class

    Public Class cPlayLinkBookingHeadRec
    End Class

    Public Class cServiceTestResult
    End Class

    Public Class cUpdatePlayLinkBookingResult
    End Class

    Public Enum eBookingStatus
        await_arrival
        eAll
        eBooked
        eCheckInSold
        eCheckOutVoid
    End Enum

    Public Enum eNumErrorStatus
        eCommsError
        eCouldNotGetConnection
        eNoError
        eNumError
        eNumSuccess
        error_occured
        ErrorOccurred
        eUnknownError
        ResultERROR
        ResultOK
    End Enum

End Namespace
