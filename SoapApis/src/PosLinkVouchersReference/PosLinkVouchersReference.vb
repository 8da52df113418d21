' Declares voucher issue and use results. Issuing several vouchers returns an array of per-voucher
' results, each with its own error flag, number, code and expiry, while using one returns its
' value, offset and offset type.
Namespace PosLinkVouchersReference

    Public Class cOnIssueMultiVoucherResult

        ''' <summary>
        ''' The outer m_bError and each element's m_bError are separate fields, so check every
        ''' issued voucher even when the batch reports no error; the array is Nothing until set.
        ''' </summary>
        Public m_arrIssuedVouchers As cOnIssueVoucherResult2()
        Public m_bError As Boolean
    End Class

    Public Class cOnIssueVoucherResult
    End Class

    Public Class cOnIssueVoucherResult2

        Public m_bError As Boolean
        ''' <summary>
        ''' Expiry is three Integer parts, all 0 when unset.
        ''' </summary>
        Public m_iExpireDay As Integer
        Public m_iExpireMonth As Integer
        Public m_iExpireYear As Integer
        Public m_lVoucherNo As Long
        Public m_szError As String
        Public m_szVoucherCode As String
    End Class

    Public Class cOnUseVoucherResult

        Public m_bError As Boolean
        Public m_dVal As Double
        Public m_eOffsetType As eVoucherOffsetType
        Public m_lOffset As Long
        Public m_lVoucherNo As Long
        Public m_szError As String
        Public m_szRef As String
    End Class

    Public Class cServiceTestResult

        Public m_bTillIsAuthed As Boolean
        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As eNumErrorStatus
        Public m_eLocationError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    Public Class cSetUpdateDateResult
    End Class

    Public Enum eNumErrorStatus
        NoError = 0
        WebServiceCallFailed = 1
    End Enum

    Public Enum eVoucherOffsetType
        eAdjustment
        eMedia
        ePLU
    End Enum

End Namespace
