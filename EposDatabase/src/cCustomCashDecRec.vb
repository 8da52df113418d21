Public Class cCustomCashDecRec
End Class
