Public Class cReceiptDesignHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptDesignHead")
    End Sub

End Class
