Public Class cPluCountDownGroups
End Class
