Public Class cLoyaltyBonusOffer
    Inherits cRecordset

    Public Class cLoyaltyBonusOfferRec

        Public Enum eFilterType
            AdjustmentGroup
            Media
        End Enum

    End Class

    Public Class cLoyaltyBonusRewardRec

        Public m_dBaseCashValue As Double
        Public m_dCashValue As Double
        Public m_dRewardFactor As Double
        Public m_lBasketCount As Long
        Public m_lBonusOffset As Long
        Public m_lBonusPoints As Long
        Public m_lTransItemQty As Long
        Public m_szDescription As String

    End Class

End Class
