Public Class cPlu
    Inherits cRecordset
End Class
