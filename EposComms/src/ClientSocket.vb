Public Class ClientSocket

    Public Class TcpReply

        Public Enum StatusTypes
            eData_OK
            eData_TIMEOUT
            NoError
            OK
        End Enum

    End Class

End Class
