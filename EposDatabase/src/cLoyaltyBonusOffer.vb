Public Class cLoyaltyBonusOffer
    Inherits cRecordset

    Public Class cLoyaltyBonusOfferRec

        Public Enum eFilterType
            AdjustmentGroup
            Media
        End Enum

    End Class

    Public Class cLoyaltyBonusRewardRec
    End Class

End Class
