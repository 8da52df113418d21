Public Class cTaxRatesRec

    Public m_bAddOn As Boolean
    Public m_dTotalAddOnTax As Double
    Public m_dTotalNonAddOnTax As Double

    Public Enum eRoundMethod
        Discard
        RoundTo5Cents
        Roundup
    End Enum

End Class
