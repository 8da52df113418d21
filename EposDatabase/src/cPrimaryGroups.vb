Public Class cPrimaryGroups
    Inherits cRecordset
End Class
