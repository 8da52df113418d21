Public Class cTimeRestrictionsRec

    Public Enum eNumRestrictionTypes
        Changeable
        enum_prompt_group
        ePromptGroups
        eRestrictVouchers
        eUpSellRule
        eVoucher
        LOYALTY_BONUS_OFFER
        Media
        NumRestriction_UpSell
        RCT_HAPPY_HOUR
        RearImages
        TimeRestriction
        UpSell
    End Enum

End Class
