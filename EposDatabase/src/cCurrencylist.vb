Public Class cCurrencylist
End Class
