Public Class cUpSellRulesHead
End Class
