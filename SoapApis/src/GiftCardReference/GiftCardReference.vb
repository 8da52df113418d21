' Field-only results for a partner gift-card service, covering token requests, balance checks,
' transactions, reversals and a service test. The balance, transaction and reversal results share
' m_bError, m_bInvalidToken and m_szError. Expiry arrives as separate day, month and year Integers
' that are 0 until set.
Namespace GiftCardReference

    Public Class cPartnerCheckBalanceResult

        Public m_bActive As Boolean
        Public m_bError As Boolean
        Public m_bInvalidToken As Boolean
        Public m_dCashBal As Double
        Public m_iExpireDay As Integer
        Public m_iExpireMonth As Integer
        Public m_iExpireYear As Integer
        Public m_szError As String
    End Class

    Public Class cPartnerReverseTransactionResult

        Public m_bError As Boolean
        Public m_bInvalidToken As Boolean
        Public m_szError As String
    End Class

    Public Class cPartnerTransactionResult

        Public m_bError As Boolean
        Public m_bInvalidToken As Boolean
        Public m_dNewCashBal As Double
        Public m_lErrorCode As Long
        Public m_szClientTransID As String
        Public m_szError As String
        Public m_szMessage As String
        Public m_szTransRef As String
    End Class

    Public Class cRequestTokenResult

        Public m_dtIssueTime As Date
        Public m_iDuration As Integer
        Public m_szError As String
        Public m_szToken As String
    End Class

    Public Class cServiceTestResult

        Public m_bTillIsAuthed As Boolean
        Public m_bWebServiceCredentialsValid As Boolean
        Public m_eCompanyError As eNumErrorStatus
        Public m_eErrorCode As eGiftCardErrorCodes
        Public m_eLocationError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szLocationError As String
        Public m_szVersion As String
    End Class

    ''' <summary>
    ''' Only 0 and 2 are named. A code of 1 still fits the field but has no name, and ToString
    ''' returns its digits.
    ''' </summary>
    Public Enum eGiftCardErrorCodes
        eNOError = 0
        eInvalidKeyDetails = 2
    End Enum

    Public Enum eGiftLineType
        ItemIssueRefund
        ItemIssueSale
    End Enum

    ''' <summary>
    ''' This has the same name as the enums in EposDataImport and CashLessReference, but it is a
    ''' distinct type with different members: here NoError is 0 and eError is 1.
    ''' </summary>
    Public Enum eNumErrorStatus
        NoError = 0
        eError = 1
    End Enum

    ''' <summary>
    ''' Five members, numbered 0 to 4 by position.
    ''' </summary>
    Public Enum eNumPartnerType
        Didix_Global
        eDidix
        eMcashPartner
        ePartner
        Prosyst
    End Enum

End Namespace
