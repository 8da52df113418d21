Namespace TelvoLio

    Public Enum ErrorCode
        AllOK = 0
        eRoomChargeOK = 0
        NoError = 0
        Failed = 1
    End Enum

    Public Class RoomAccount
    End Class

    Public Class RoomInfo
    End Class

End Namespace
