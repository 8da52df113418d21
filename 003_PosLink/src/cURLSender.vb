''' <summary>
''' Sends requests to a service URL (the menu manager's item availability among them).
''' </summary>
Public Class cURLSender

    ''' <summary>
    ''' One request to send: its method among others.
    ''' </summary>
    Public Class cSendRequest

        Public Enum enumMethod
            ePost
        End Enum

        Public m_eMethod As enumMethod
    End Class

End Class
