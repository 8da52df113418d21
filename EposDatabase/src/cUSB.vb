Public Class cUSB

    Public Class cDeviceInfo
    End Class

End Class
