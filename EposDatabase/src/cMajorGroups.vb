Public Class cMajorGroups
    Inherits cRecordset
End Class
