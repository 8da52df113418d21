Public Class cReceiptVoucherDetail
    Inherits cRecordset
End Class
