Public Class cUpSellRulesDetRec

    Public m_lDatabaseID As Long
    Public m_lRuleOffset As Long

    Public Enum eRuleCat
        Apply
        Show
    End Enum

    Public Enum eRuleType
        PluRule
        SalesGroupRule
    End Enum

End Class
