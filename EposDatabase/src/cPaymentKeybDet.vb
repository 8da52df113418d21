''' <summary>The keys of the payment keyboards (PaymentKeybDet table, the columns of KeyboardDet).</summary>
Public Class cPaymentKeybDet
    Inherits cKeyboardDet

    Public Sub New()
        MyBase.New("PaymentKeybDet")
    End Sub

End Class
