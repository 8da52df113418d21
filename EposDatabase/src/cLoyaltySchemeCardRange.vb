Public Class cLoyaltySchemeCardRange
    Inherits cRecordset
End Class
