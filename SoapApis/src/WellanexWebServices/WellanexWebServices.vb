Namespace WellanexWebServices

    Public Class AuthenticateRequest
    End Class

    Public Class AuthenticateResult
    End Class

    Public Class Authentication
    End Class

    Public Class ChargeRoomRequest
    End Class

    Public Class ChargeRoomResult
    End Class

    Public Class TicketDetail
    End Class

    Public Class VerifyRoomRequest
    End Class

    Public Class VerifyRoomResult
    End Class

    Public Enum VerifyType
        RoomNumber
    End Enum

End Namespace
