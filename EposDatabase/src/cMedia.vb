Public Class cMedia
    Inherits cRecordset
End Class
