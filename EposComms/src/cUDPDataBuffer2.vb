Public Class cUDPDataBuffer2
End Class
