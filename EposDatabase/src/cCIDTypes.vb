Public Class cCIDTypes
    Inherits cRecordset
End Class
