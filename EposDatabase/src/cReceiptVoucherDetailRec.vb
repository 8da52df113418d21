Public Class cReceiptVoucherDetailRec
End Class
