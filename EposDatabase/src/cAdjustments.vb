Public Class cAdjustments
End Class
