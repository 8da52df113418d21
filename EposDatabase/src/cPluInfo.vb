Public Class cPluInfo
End Class
