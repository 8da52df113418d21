Public Class cLoyaltySchemeStampOffers
    Inherits cRecordset
End Class
