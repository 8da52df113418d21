Public Class cCustomCashDec
    Inherits cRecordset
End Class
