Public Class cSeatInfo
End Class
