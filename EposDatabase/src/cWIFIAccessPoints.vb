Public Class cWIFIAccessPoints
    Inherits cRecordset
End Class
