Public Class cReceiptVoucherHead
End Class
