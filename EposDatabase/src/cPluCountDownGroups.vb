Public Class cPluCountDownGroups
    Inherits cRecordset
End Class
