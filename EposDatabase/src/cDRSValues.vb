Public Class cDRSValues
End Class
