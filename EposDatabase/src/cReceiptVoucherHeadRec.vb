Public Class cReceiptVoucherHeadRec

    Public m_bEnabled As Boolean
    Public m_dtExpireDate As Date
    Public m_iIssueQtyPerBasketUsed As Integer
    Public m_iPrintCount As Integer
    Public m_lBasketGroup As Long
    Public m_lOffset As Long
    Public m_lVoucherNo As Long
    Public m_szDescription As String

    Public Enum eExpireType
        ByDays
        ExpireDate
        ToDate
    End Enum

    Public Enum eVoucherIssueType
        eVoucherSale
    End Enum

    Public Enum eVoucherType
        ePreSalesTransaction
        eVoucherDiscount
        eVoucherNotSet
        eVoucherPayment
        VoucherIssue
        VoucherMedia
        VoucherPLU
    End Enum

End Class
