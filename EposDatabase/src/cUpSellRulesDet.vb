Public Class cUpSellRulesDet
End Class
