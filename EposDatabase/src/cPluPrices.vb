Public Class cPluPrices
    Inherits cRecordset
End Class
