Public Class cLoyaltyStampCardQualifyItemsRec

    Public m_lItemOffset As Long
    Public m_lOffset As Long

    Public Enum eNumItemType
        None
        itMajorGroup
        itPlu
        itPrimaryGroup
        itSalesGroup
    End Enum

End Class
