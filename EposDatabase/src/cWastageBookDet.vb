Public Class cWastageBookDet

    Public Class cWastageBookDetRec

        Public m_dModifierFactor As Double
        Public m_dRetailPrice As Double
        Public m_dStockQty As Double
        Public m_dTotalValue As Double
        Public m_dWeight As Double
        Public m_iModifierNo As Integer
        Public m_iPriceLevel As Integer
        Public m_iQuantity As Integer
        Public m_lHeaderID As Long
        Public m_lID As Long
        Public m_lPluNo As Long
        Public m_szDescription As String

    End Class

End Class
