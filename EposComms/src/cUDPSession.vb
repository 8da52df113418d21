Public Class cUDPSession
End Class
