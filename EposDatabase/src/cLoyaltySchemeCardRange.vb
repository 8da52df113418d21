Public Class cLoyaltySchemeCardRange
End Class
