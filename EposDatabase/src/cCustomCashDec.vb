Public Class cCustomCashDec
End Class
