Public Class cPaymentKeybDet
    Inherits cRecordset
End Class
