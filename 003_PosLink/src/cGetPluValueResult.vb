''' <summary>
''' A PLU price and the price level it came from.
''' </summary>
Public Class cGetPluValueResult
    Public m_dPrice As Decimal
    Public m_iPriceLevelUsed As Integer
End Class
