Public Class cSocket

    Public Class cReadResult

        Public m_eErrorCode As cSocket.eErrorCodes
        Public m_szData As String
    End Class

    Public Enum eErrorCodes
        eNone = 0
        eOK = 0
        eSuccess = 0
        Success = 0
        eTimeout = 1
    End Enum

End Class
