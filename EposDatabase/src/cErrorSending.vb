Public Class cErrorSending

    Public Class cSendErrorResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

End Class
