Public Class cLoyaltyScheme
    Inherits cRecordset

    Public Class cLoyaltySchemeRec
    End Class

    Public Structure RedeemStruct

        Public bError As Boolean
        Public szError As String
        Public lPointsUsed As Long
        Public dCashUsed As Double

    End Structure

End Class
