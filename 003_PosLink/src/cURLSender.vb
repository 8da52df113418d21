''' <summary>
''' Sends requests to a service URL (the menu manager's item availability among them).
''' </summary>
Public Class cURLSender

    ''' <summary>
    ''' One request to send: its method among others.
    ''' </summary>
    Public Class cSendRequest
        Public m_szContentType As String = String.Empty
        Public m_szData As String = String.Empty
        Public m_szURL As String = String.Empty
        Public m_arrHeaders As EposWebComms.cWebRequest.cHeaderInfo

        Public Enum enumMethod
            ePost
        End Enum

        Public m_eMethod As enumMethod
    End Class

End Class
