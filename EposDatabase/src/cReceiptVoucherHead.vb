Public Class cReceiptVoucherHead
    Inherits cRecordset
End Class
