Public Class cReceiptVoucherHeadRec
End Class
