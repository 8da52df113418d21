''' <summary>
''' OAuth access tokens for the services the till calls.
''' </summary>
Public Class cOAuth

    Public Class cAccessTokenDetails
        Public m_bError As Boolean
        Public m_bTimeOut As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
