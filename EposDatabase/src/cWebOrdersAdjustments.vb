Public Class cWebOrdersAdjustments
End Class
