Public Class cSimpleTCPClient

    Public Event OnRecieveData(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs)

    Public Class ConnectResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cConnectResult

        Public m_bError As Boolean
    End Class

    Public Class cGetPacketResult

        Public m_eErrorCode As cSimpleTCPClient.eErrorCode
    End Class

    Public Enum eErrorCode
        eNOError = 0
        eNone = 0
        eSuccess = 0
        NoError = 0
        None = 0
        eConnectFailed = 1
        eDisconnected = 2
        eNotConnected = 3
        eTimeOut = 4
    End Enum

End Class
