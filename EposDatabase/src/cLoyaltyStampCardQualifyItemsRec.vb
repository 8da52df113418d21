Public Class cLoyaltyStampCardQualifyItemsRec

    Public Enum eNumItemType
        None
        itMajorGroup
        itPlu
        itPrimaryGroup
        itSalesGroup
    End Enum

End Class
