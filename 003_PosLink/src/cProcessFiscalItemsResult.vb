''' <summary>
''' Holds a success flag and a user message. The message getter turns Nothing into an empty string,
''' so callers can display it directly.
''' </summary>
Public Class cProcessFiscalItemsResult
    Public m_bResult As Boolean
    Private m_szUserMessage As String = ""

    Property UserMessage() As String
        Get
            If m_szUserMessage Is Nothing Then Return String.Empty
            Return m_szUserMessage
        End Get
        Set(szValue As String)
            m_szUserMessage = szValue
        End Set
    End Property
End Class
