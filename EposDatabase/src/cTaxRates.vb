Public Class cTaxRates
End Class
