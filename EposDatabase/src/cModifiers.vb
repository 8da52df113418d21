Public Class cModifiers
    Inherits cRecordset
End Class
