Public Class cStockTakingTaxRates

    Public Class cTaxResult

        Public m_bError As Boolean
        Public m_dTax As Double

    End Class

End Class
