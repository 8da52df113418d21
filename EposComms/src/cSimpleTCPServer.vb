Public Class cSimpleTCPServer

    Public Event OnPacketsRecieved(ByVal sender As Object, ByVal e As TCPServerEventArgs)
    Public Event OnDisconnect(ByVal sender As Object, ByVal e As TCPServerEventArgs)

    Public Class TCPServerEventArgs
        Inherits EventArgs
    End Class

    Public Enum eEncodingMethod
        eASCII
        eClearText
    End Enum

End Class
