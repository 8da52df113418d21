''' <summary>A receipt voucher (a row of ReceiptVoucherHead): what it gives, when it is issued and when it expires.</summary>
Public Class cReceiptVoucherHeadRec

    Public m_bEnabled As Boolean
    Public m_dtExpireDate As Date
    Public m_iExpireDays As Integer
    Public m_iIssueQtyPerBasketUsed As Integer
    ' How many of the voucher a sale prints (counted as they are issued).
    Public m_iPrintCount As Integer
    Public m_lBasketGroup As Long
    ' The adjustment, media or PLU the voucher gives (by its type) and the value it gives it at.
    Public m_lOffset As Long
    Public m_dOffsetValue As Double
    Public m_lVoucherNo As Long
    Public m_szDescription As String = String.Empty
    Public m_szVoucherCode As String = String.Empty
    Public m_eExpireType As eExpireType
    Public m_eIssueType As eVoucherIssueType
    Public m_eVoucherType As eVoucherType

    Public Enum eExpireType
        ToDate
        ByDays
        ExpireDate = ToDate
    End Enum

    ' When the voucher is issued: by hand, or printed at the end of a sale that qualifies.
    Public Enum eVoucherIssueType
        eVoucherManual
        eVoucherSale
    End Enum

    ' What the voucher gives; the other names are the programming screen's for the same kinds.
    Public Enum eVoucherType
        eVoucherNotSet
        eVoucherDiscount
        eVoucherPayment
        ePreSalesTransaction
        VoucherIssue = eVoucherDiscount
        VoucherMedia = eVoucherPayment
        VoucherPLU = ePreSalesTransaction
    End Enum

    Public Enum eTimesAllowedRule
        PerTransaction
        PerDay
        PerCustomer
    End Enum

    Public Enum eVoucherCodeType
        eNone
        Barcode
        QRCode
    End Enum

    Public Enum eVoucherMethod
        Printed
        Emailed
    End Enum

    ' The sale's subtotal the voucher is issued between (0: no limit), and the days it is issued on.
    Public Property SubTotalMin As Double
    Public Property SubTotalMax As Double
    Public Property RunFrom As Date
    Public Property RunTo As Date

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lVoucherNo = objRs.LongValue("VoucherNo")
        m_szDescription = objRs.StringValue("Description")
        m_bEnabled = objRs.BoolValue("Enabled")
        m_dtExpireDate = objRs.DateValue("ExpireDate")
        m_iExpireDays = objRs.IntValue("Expiredays")
        m_eExpireType = CType(objRs.IntValue("ExpireType"), eExpireType)
        m_eIssueType = CType(objRs.IntValue("IssueType"), eVoucherIssueType)
        m_eVoucherType = CType(objRs.IntValue("VoucherType"), eVoucherType)
        m_lOffset = objRs.LongValue("LinkedAdjustment")
        m_dOffsetValue = objRs.DoubleValue("OffsetValue")
        m_lBasketGroup = objRs.LongValue("BasketGroup")
        m_iIssueQtyPerBasketUsed = objRs.IntValue("IssueQtyPerBasketUsed")
        m_szVoucherCode = objRs.StringValue("VoucherCode")
        SubTotalMin = objRs.DoubleValue("SubTotalMin")
        SubTotalMax = objRs.DoubleValue("IssueMaxSpend")
        RunFrom = objRs.DateValue("RunFromDate")
        RunTo = objRs.DateValue("RunToDate")
    End Sub

End Class
