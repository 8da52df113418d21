Public Class cUpSellRulesHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("UpSellRulesHead")
    End Sub

End Class
