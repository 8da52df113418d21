Public Class cAdjustment
End Class
