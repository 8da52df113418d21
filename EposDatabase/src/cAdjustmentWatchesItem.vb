Public Class cAdjustmentWatchesItem
End Class
