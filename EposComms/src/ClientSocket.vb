Public Class ClientSocket

    Public Class TcpReply

        Public m_eStatus As ClientSocket.TcpReply.StatusTypes
        Public m_lBytesRecieved As Long

        Public Enum StatusTypes
            eData_OK = 0
            NoError = 0
            OK = 0
            eData_TIMEOUT = 1
        End Enum

    End Class

End Class
