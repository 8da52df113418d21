Public Class cTablePlanHead
    Inherits cRecordset
End Class
