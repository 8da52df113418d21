Public Class cMicrosComms
End Class
