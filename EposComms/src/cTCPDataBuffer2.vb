Public Class cTCPDataBuffer2

    Public Enum StatusTypes
        eOK = 0
        eStatusOK = 0
        OK = 0
    End Enum

End Class
