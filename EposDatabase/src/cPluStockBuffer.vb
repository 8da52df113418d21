Public Class cPluStockBuffer
    Inherits cRecordset
End Class
