Public Class cTCPDataBuffer2

    Public Enum StatusTypes
        eOK
        eStatusOK
        OK
    End Enum

End Class
