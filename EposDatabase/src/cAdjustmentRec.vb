Public Class cAdjustmentRec
End Class
