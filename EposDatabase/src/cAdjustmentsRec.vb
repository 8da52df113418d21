Public Class cAdjustmentsRec
End Class
