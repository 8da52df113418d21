Public Class cTCPTimeoutConnect
End Class
