Public Class cStockTakingItemRec

    Public m_dProdCost As Double
    Public m_lCat As Long
    Public m_lID As Long
    Public m_lLineNo As Long
    Public m_lProductNo As Long
    Public m_lSubCat As Long
    Public m_szDescription As String
    Public m_szLocation As String
    Public m_szSupplier As String

End Class
