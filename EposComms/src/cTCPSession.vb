Public Class cTCPSession
End Class
