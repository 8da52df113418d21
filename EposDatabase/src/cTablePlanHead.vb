Public Class cTablePlanHead
End Class
