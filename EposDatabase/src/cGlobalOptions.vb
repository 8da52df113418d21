Public Class cGlobalOptions
    Inherits cRecordset
End Class
