''' <summary>
''' A named web-socket connection to one of the till's services (web orders, stock, drinks
''' exchange, card terminals); raises onOpen, onMsg and onClose as the connection opens, receives and
''' closes.
''' </summary>
Public Class cWebSocket

    Public Class WebStocketEventArgs
        Inherits EventArgs
        Public m_bFromError As Boolean
        Public m_szData As String = String.Empty
        Public m_objReader As EposDatabase.cSimpleJSONRead
    End Class

    Public Class WebSocketErrorArgs
        Inherits EventArgs
    End Class

    Public Class cResult
    End Class

    Public Class cSocketRequest
    End Class

    Public Class CreateTokenParams
    End Class

    ''' <summary>
    ''' The connection state a service reports as JSON.
    ''' </summary>
    Public Class SocketStatus
        Public Property IsConnected As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Event onOpen(ByVal sender As Object, ByVal e As WebSocketErrorArgs)
    Public Event onMsg(ByVal sender As Object, ByVal e As WebStocketEventArgs)
    Public Event onClose(ByVal sender As Object, ByVal e As WebSocketErrorArgs)

    Private ReadOnly m_szName As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' szName names the service this connection serves.
    ''' </summary>
    Public Sub New(ByVal szName As String)
        m_szName = szName
    End Sub

End Class
