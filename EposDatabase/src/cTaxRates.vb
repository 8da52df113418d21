Public Class cTaxRates
    Inherits cRecordset
End Class
