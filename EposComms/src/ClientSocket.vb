Public Class ClientSocket

    Public Class TcpReply

        Public m_eStatus As ClientSocket.TcpReply.StatusTypes
        Public m_lBytesRecieved As Long

        Public Enum StatusTypes
            eData_OK
            eData_TIMEOUT
            NoError
            OK
        End Enum

    End Class

End Class
