Public Class DeviceDateTime
End Class
