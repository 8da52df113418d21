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
