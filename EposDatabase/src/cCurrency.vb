Public Class cCurrency
End Class
