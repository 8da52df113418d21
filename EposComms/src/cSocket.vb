Public Class cSocket

    Public Class cReadResult

        Public m_eErrorCode As cSocket.eErrorCodes
        Public m_szData As String
    End Class

    Public Enum eErrorCodes
        eNone
        eOK
        eSuccess
        eTimeout
        Success
    End Enum

End Class
