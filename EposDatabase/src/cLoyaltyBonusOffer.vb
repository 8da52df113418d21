Public Class cLoyaltyBonusOffer

    Public Class cLoyaltyBonusRewardRec
    End Class

End Class
