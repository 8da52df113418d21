Public Class cGetTotalsResult
End Class
