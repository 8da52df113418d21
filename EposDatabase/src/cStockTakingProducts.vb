Public Class cStockTakingProducts
    Inherits cRecordset

    Public Class cProductRec
    End Class

    Public Enum eNumItemType
        eProduct
        eRecipies_Mods_SubMods
    End Enum

End Class
