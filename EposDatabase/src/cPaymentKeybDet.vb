Public Class cPaymentKeybDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PaymentKeybDet")
    End Sub

End Class
