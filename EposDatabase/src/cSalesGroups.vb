Public Class cSalesGroups
    Inherits cRecordset
End Class
