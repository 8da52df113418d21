Public Class cStockTakingProducts
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingProducts")
    End Sub

    Public Class cProductRec

        Public m_dProdCost As Double
        Public m_dSKSize As Double
        Public m_lCategory As Long
        Public m_lProductNo As Long
        Public m_lSuppProdLineNo As Long
        Public m_szDescription As String
        Public m_szLocation As String
        Public m_szSKUnit As String

    End Class

    Public Enum eNumItemType
        eProduct
        eRecipies_Mods_SubMods
    End Enum

End Class
