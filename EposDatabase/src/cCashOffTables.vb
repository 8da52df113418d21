Public Class cCashOffTables
    Inherits cRecordset
End Class
