Public Class cLoyaltyScheme

    Public Class cLoyaltySchemeRec
    End Class

    Public Structure RedeemStruct
    End Structure

End Class
