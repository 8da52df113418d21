Public Class cUpSellRulesDet
    Inherits cRecordset
End Class
