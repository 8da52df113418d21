''' <summary>
''' Decimal transaction totals: tax split into add-on and non-add-on, discount, service, PLU
''' adjusted and gross, and overall.
''' </summary>
Public Class cRatioTotals
    Public m_dTransactionNonAddOnTaxTotal As Decimal
    Public m_dTransactionAddOnTaxTotal As Decimal
    Public m_dTransactionDiscountTotal As Decimal
    Public m_dTransactionServiceTotal As Decimal
    Public m_dTransactionPLUAdjustedTotal As Decimal
    Public m_dTransactionPLUGrossTotal As Decimal
    Public m_dTransactionTotal As Decimal
End Class
