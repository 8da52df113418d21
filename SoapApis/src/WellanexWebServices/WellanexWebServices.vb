' Plain field classes for the requests and results of a web service's authenticate, charge room
' and verify room calls; the result classes and TicketDetail have no members, and VerifyType has
' one value.
Namespace WellanexWebServices

    Public Class AuthenticateRequest
        Public PassWord As String
        Public UserName As String
    End Class

    Public Class AuthenticateResult
    End Class

    Public Class Authentication

        Public Token As String
    End Class

    Public Class ChargeRoomRequest

        Public Covers As String
        Public IsVoid As Boolean
        ''' <summary>
        ''' By the XML serializer's Specified convention, IsVoid and PosDate are written only while
        ''' their flag is True; left False, they are left out of the request.
        ''' </summary>
        Public IsVoidSpecified As Boolean
        Public PosDate As Date
        Public PosDateSpecified As Boolean
        Public ReservationNumber As String
        Public RevenueCenter As String
        Public TableNumber As String
        Public TicketDetails As TicketDetail()
        Public TicketNumber As String
        Public Waiter As String
    End Class

    Public Class ChargeRoomResult
    End Class

    Public Class TicketDetail
    End Class

    Public Class VerifyRoomRequest

        Public VerifyType As VerifyType
        ''' <summary>
        ''' VerifyType goes into the request only when this flag is True.
        ''' </summary>
        Public VerifyTypeSpecified As Boolean
        Public VerifyValue As String
    End Class

    Public Class VerifyRoomResult
    End Class

    Public Enum VerifyType
        RoomNumber
    End Enum

End Namespace
