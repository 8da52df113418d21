Public Class cLoyaltyScheme
End Class
