Public Class cDRSValues
    Inherits cRecordset
End Class
