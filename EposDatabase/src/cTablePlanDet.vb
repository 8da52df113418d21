Public Class cTablePlanDet
End Class
