Public Class cCurrencyData
End Class
