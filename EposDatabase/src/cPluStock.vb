Public Class cPluStock
    Inherits cRecordset
End Class
