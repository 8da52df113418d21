Public Class cPluPricesRec

    Public Enum ePriceNumbered
        One
    End Enum

End Class
