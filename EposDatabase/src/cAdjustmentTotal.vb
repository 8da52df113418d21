Public Class cAdjustmentTotal
End Class
