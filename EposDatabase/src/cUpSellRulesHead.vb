Public Class cUpSellRulesHead
    Inherits cRecordset
End Class
