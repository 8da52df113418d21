Public Class cTablePlanDetRec
End Class
