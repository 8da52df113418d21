Public Class cCurrencyConverter
End Class
