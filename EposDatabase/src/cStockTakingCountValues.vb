Public Class cStockTakingCountValues
    Inherits cRecordset
End Class
