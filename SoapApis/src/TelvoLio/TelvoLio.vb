Namespace TelvoLio

    Public Enum ErrorCode
        AllOK
        eRoomChargeOK
        Failed
        NoError
    End Enum

    Public Class RoomAccount
    End Class

    Public Class RoomInfo
    End Class

End Namespace
