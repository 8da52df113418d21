' Field-only records returned by a cashless account service, with no behaviour of their own. A
' card lookup reaches a fund balance through a chain: cGetCardDetailsResult.m_objCustomer, then
' its m_objCashLessProfileRec.m_arrRecs(i), then that entry's m_objCashLessFund, then
' m_objFundBalance.m_dAvailable. Every link in that chain starts as Nothing and must be checked.
' Three result classes pair m_bError and m_szError with m_bTokenExpired.
Namespace CashLessReference

    Public Class cAddTransactionDetailsResult

        Public m_bError As Boolean
        Public m_bTokenExpired As Boolean
        Public m_szError As String
    End Class

    Public Class cCashLessBalanceRec

        Public m_dAvailable As Double
    End Class

    Public Class cCashLessCustomerRec

        Public m_bAccountEnabled As Boolean
        ''' <summary>
        ''' Expiry is stored as three Integers that default to 0. Passing all-zero parts to New
        ''' Date(year, month, day) throws ArgumentOutOfRangeException, so catch unset values before
        ''' building a Date.
        ''' </summary>
        Public m_iExpireDay As Integer
        Public m_iExpireMonth As Integer
        Public m_iExpireYear As Integer
        Public m_lCustomer As Long
        Public m_lSubCustomerNo As Long
        Public m_objCashLessProfileRec As cCashLessProfileRec
        Public m_szForeName As String
        Public m_szSurName As String
    End Class

    Public Class cCashLessFundRec

        Public m_arrAllowedLocations As String()
        Public m_arrRedemptionRestrictions As cCashlessFundsReceiptionRec()
        Public m_bAllowedOnPOS As Boolean
        Public m_bAllowTopUp As Boolean
        Public m_bAutoUseBalance As Boolean
        ''' <summary>
        ''' Seven separate day flags, m_bThr among them, each False until set.
        ''' </summary>
        Public m_bFri As Boolean
        Public m_bMon As Boolean
        Public m_bSat As Boolean
        Public m_bSun As Boolean
        Public m_bThr As Boolean
        Public m_bTue As Boolean
        Public m_bWed As Boolean
        ''' <summary>
        ''' These amounts are Double, a binary floating-point type, so 0.1 + 0.2 gives
        ''' 0.30000000000000004 rather than exactly 0.3. Compare them with a tolerance or round them
        ''' before testing equality.
        ''' </summary>
        Public m_dBalanceAvailableToSpend As Double
        Public m_dMaxRedemptionValue As Double
        Public m_dOverDraftLimit As Double
        Public m_dTotalRedeptionValue As Double
        Public m_iFundNo As Integer
        Public m_objFundBalance As cCashLessBalanceRec
        Public m_objOverDraftBalance As cCashLessBalanceRec
        Public m_szDescription As String
    End Class

    Public Class cCashLessProfileDetRec

        Public m_objCashLessFund As cCashLessFundRec
    End Class

    Public Class cCashLessProfileRec

        Public m_arrRecs As cCashLessProfileDetRec()
    End Class

    Public Class cCashlessFundsReceiptionRec

        Public m_dSalePerc As Double
        Public m_iAdjustmentGroup As Integer
    End Class

    Public Class cCreditDebitFundResult

        Public m_bError As Boolean
        Public m_bTokenExpired As Boolean
        Public m_iFundNo As Integer
        Public m_objNewBalance As cCashLessBalanceRec
        Public m_szError As String
        Public m_szTransGUID As String
    End Class

    Public Class cCreditDebitMultiFundResult

        Public m_bError As Boolean
        Public m_bTokenExpired As Boolean
    End Class

    Public Class cGetCardDetailsResult

        Public m_bError As Boolean
        Public m_bTokenExpired As Boolean
        Public m_objCustomer As cCashLessCustomerRec
        Public m_szError As String
    End Class

    Public Class cRequestCashLessTokenResult

        Public m_dtIssueTime As Date
        Public m_iDuration As Integer
        Public m_iTerminalNo As Integer
        Public m_szCompanyCode As String
        Public m_szError As String
        Public m_szIP As String
        Public m_szLocationCode As String
        Public m_szPassword As String
        Public m_szToken As String
        Public m_szUserName As String
    End Class

    Public Class cServiceTestResult

        ''' <summary>
        ''' eNumErrorStatus here has a single member, FailCommunication, at 0, so a new
        ''' cServiceTestResult already reads as FailCommunication. The same-named enum in
        ''' EposDataImport puts its NoError names at 0 instead.
        ''' </summary>
        Public m_eCompanyError As eNumErrorStatus
        Public m_szCompanyError As String
        Public m_szVersion As String
    End Class

    Public Class cUseFundRec
    End Class

    Public Enum eNumErrorStatus
        FailCommunication
    End Enum

    ''' <summary>
    ''' Neither this enum nor enumTransType sets values, so members are numbered from 0 in
    ''' declaration order. Inserting a member ahead of another shifts that member's number.
    ''' </summary>
    Public Enum enumTransSource
        enumPOS
        ePOINT_OF_SALE
    End Enum

    Public Enum enumTransType
        enumSale
        eRefund
    End Enum

End Namespace
