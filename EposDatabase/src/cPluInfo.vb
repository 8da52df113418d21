Public Class cPluInfo
    Inherits cRecordset
End Class
