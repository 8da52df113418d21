''' <summary>
''' OAuth access tokens for the services the till calls.
''' </summary>
Public Class cOAuth

    Public Class cAccessTokenDetails
    End Class

End Class
