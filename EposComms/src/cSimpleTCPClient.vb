Public Class cSimpleTCPClient

    Public Event OnRecieveData(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs)

    Public Class ConnectResult
    End Class

    Public Class cConnectResult
    End Class

    Public Class cGetPacketResult
    End Class

    Public Enum eErrorCode
        eConnectFailed
        eDisconnected
        eNOError
        eNone
        eNotConnected
        eSuccess
        eTimeOut
        NoError
        None
    End Enum

End Class
