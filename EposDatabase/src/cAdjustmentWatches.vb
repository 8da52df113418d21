Public Class cAdjustmentWatches
    Inherits cRecordset
End Class
