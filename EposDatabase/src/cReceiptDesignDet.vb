Public Class cReceiptDesignDet
    Inherits cRecordset
End Class
