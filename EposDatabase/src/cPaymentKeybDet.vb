Public Class cPaymentKeybDet
End Class
