Public Class cPrintGroup
    Inherits cRecordset
End Class
