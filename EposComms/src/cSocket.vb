Public Class cSocket

    Public Class cReadResult
    End Class

    Public Enum eErrorCodes
        eNone
        eOK
        eSuccess
        eTimeout
        Success
    End Enum

End Class
