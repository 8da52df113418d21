Public Class cUpSellRulesDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("UpSellRulesDet")
    End Sub

End Class
