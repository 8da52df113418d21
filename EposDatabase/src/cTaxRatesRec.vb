Public Class cTaxRatesRec

    Public Enum eRoundMethod
        Discard
        RoundTo5Cents
        Roundup
    End Enum

End Class
