Public Class cLoyaltyScheme
    Inherits cRecordset

    Public Class cLoyaltySchemeRec
    End Class

    Public Structure RedeemStruct
    End Structure

End Class
