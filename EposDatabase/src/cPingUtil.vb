Public Class cPingUtil
End Class
