Public Class cStockTakingProducts

    Public Class cProductRec
    End Class

    Public Enum eNumItemType
        eProduct
        eRecipies_Mods_SubMods
    End Enum

End Class
