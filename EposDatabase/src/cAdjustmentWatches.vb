Public Class cAdjustmentWatches
End Class
