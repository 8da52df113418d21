Namespace TelvoLio

    Public Enum ErrorCode
        AllOK = 0
        eRoomChargeOK = 0
        NoError = 0
        Failed = 1
    End Enum

    Public Class RoomAccount

        Public balance As Double
        Public errorCode As ErrorCode
        Public errorDescription As String
        Public guestName As String
        Public transactions As String()
    End Class

    Public Class RoomInfo

        Public balance As Double
        Public errorCode As ErrorCode
        Public errorDescription As String
        Public guestName As String
    End Class

End Namespace
