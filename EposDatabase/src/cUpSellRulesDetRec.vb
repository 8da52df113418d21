Public Class cUpSellRulesDetRec

    Public Enum eRuleCat
        Apply
        Show
    End Enum

    Public Enum eRuleType
        PluRule
        SalesGroupRule
    End Enum

End Class
