Namespace RoomsReference

    Public Class cAddRoomChargeBulkResult
    End Class

    Public Class cAddRoomChargeResult
    End Class

    Public Class cAddRoomSettleMentResult
    End Class

    Public Class cCheckOutRoomResult
    End Class

    Public Class cGetCheckedInRoomsResult
    End Class

    Public Class cGetRoomAccountsResult
    End Class

    Public Class cGetRoomInfoResult
    End Class

    Public Class cRoomBookingInfo
    End Class

    Public Class cRoomChargeItem
    End Class

    Public Class cRoomTransactionInfo
    End Class

    Public Class cServiceTestResult
    End Class

    Public Enum eNumErrorStatus
        ErrorOccurred
        NoError
    End Enum

    Public Enum eNumRoomChargeStatus
        eOk
        eRoomChargeOK
        LocalWebServiceError
    End Enum

    Public Enum eNumRoomStatus
        ensNoError
        eNumRoomSuccess
    End Enum

End Namespace
