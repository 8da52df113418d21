Public Class cPluPricesRec

    Public m_iPriceLevel As Integer
    Public m_lPluNo As Long

    Public Enum ePriceNumbered
        One
    End Enum

End Class
