Public Class cReceiptVoucherHeadRec

    Public Enum eExpireType
        ByDays
        ExpireDate
        ToDate
    End Enum

    Public Enum eVoucherIssueType
        eVoucherSale
    End Enum

End Class
