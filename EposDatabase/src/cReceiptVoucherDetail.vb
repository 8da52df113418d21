Public Class cReceiptVoucherDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptVoucherDetail")
    End Sub

End Class
