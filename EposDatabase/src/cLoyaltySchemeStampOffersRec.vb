Public Class cLoyaltySchemeStampOffersRec

    Public m_lLoyaltyStampOffset As Long

End Class
