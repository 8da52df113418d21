Public Class cWebOrdersPayments
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WebOrdersPayments")
    End Sub

End Class
