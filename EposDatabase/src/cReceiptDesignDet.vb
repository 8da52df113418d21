Public Class cReceiptDesignDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptDesignDet")
    End Sub

End Class
