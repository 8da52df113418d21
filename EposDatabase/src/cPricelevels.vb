Public Class cPricelevels
    Inherits cRecordset
End Class
