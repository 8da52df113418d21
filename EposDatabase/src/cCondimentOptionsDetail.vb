Public Class cCondimentOptionsDetail
    Inherits cRecordset
End Class
