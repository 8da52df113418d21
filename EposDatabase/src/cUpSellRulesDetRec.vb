Public Class cUpSellRulesDetRec

    Public Enum eRuleCat
        Apply
        Show
    End Enum

End Class
