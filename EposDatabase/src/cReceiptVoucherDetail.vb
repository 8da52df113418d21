Public Class cReceiptVoucherDetail
End Class
