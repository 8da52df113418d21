Public Class cReceiptDesignDet
End Class
