Public Class cTablePlanDet
    Inherits cRecordset
End Class
