Public Class cStockTakingRecipies
    Inherits cRecordset
End Class
