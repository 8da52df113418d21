Public Class cLoyaltyScheme
    Inherits cRecordset

    Public Class cLoyaltySchemeRec

        Public m_bAddPointsOnRedeem As Boolean
        Public m_bPointsCalcOnFraction As Boolean
        Public m_dAmountSpent As Double
        Public m_dAwardPoints As Double
        Public m_dRedValue As Double
        Public m_iMaxPointsPerTrans As Integer
        Public m_lSchemeNo As Long

    End Class

    Public Structure RedeemStruct

        Public bError As Boolean
        Public szError As String
        Public lPointsUsed As Long
        Public dCashUsed As Double

    End Structure

End Class
