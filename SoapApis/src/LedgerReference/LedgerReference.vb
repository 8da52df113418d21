' Declares ledger-deposit result records. Each result class pairs an eNumErrorStatus code and
' message with one cLedgerDepositListRec, an array of them, or ledger totals and limits. The
' classes hold public fields and no logic, so a new one has zeroed numbers, Nothing strings and
' arrays, and Date.MinValue dates. eNumErrorStatus gives several names to 0 and several distinct
' values to failure, which decides how codes must be tested.
Namespace LedgerReference

    Public Class cCreateLedgerForCustomerResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_objRec As cLedgerDepositListRec
        Public m_szMessage As String
    End Class

    Public Class cGetLedgerDepositListResult

        ''' <summary>
        ''' The forename, surname and title at result level sit beside the per-record copies;
        ''' m_arrRecords is Nothing until set, so check it before iterating.
        ''' </summary>
        Public m_arrRecords As cLedgerDepositListRec()
        Public m_eErrorCode As eNumErrorStatus
        Public m_szForename As String
        Public m_szMessage As String
        Public m_szSurname As String
        Public m_szTitle As String
    End Class

    Public Class cLedgerDepositListRec

        Public m_bEnabledOnPOS As Boolean
        Public m_dtDateFrom As Date
        Public m_dtDateOfBirth As Date
        Public m_dtDateTo As Date
        Public m_dTotalCredits As Double
        Public m_dTotalDebits As Double
        Public m_iNoInParty As Integer
        Public m_lCustomerNo As Long
        Public m_lRef As Long
        Public m_szAddress1 As String
        Public m_szAddress2 As String
        Public m_szAddress3 As String
        Public m_szAddress4 As String
        Public m_szCompanyName As String
        Public m_szContactName As String
        Public m_szDescription As String
        Public m_szEmail As String
        Public m_szForename As String
        Public m_szInternalRef As String
        Public m_szLocation As String
        Public m_szMobileNo As String
        Public m_szPostCode As String
        Public m_szSurname As String
        Public m_szTelephoneNo As String
        Public m_szTitle As String
    End Class

    Public Class cLedgerDepositResult

        Public m_dCustomerLedgerLimit As Double
        Public m_dLedgerLimit As Double
        Public m_dTotalCredits As Double
        Public m_dTotalDebits As Double
        Public m_eErrorCode As eNumErrorStatus
        Public m_eLedgerLimitError As enumLedgerLimitError
        Public m_iBalType As Integer
        Public m_lDetID As Long
        Public m_lRef As Long
        Public m_szMessage As String
    End Class

    Public Class cServiceCallResult

        Public m_eErrorCode As eNumErrorStatus
        Public m_szError As String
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

    Public Enum eLedgerDepositTakeUseType
        eDEP_TUSE_USE
        eDepositSettlement
        eDepositTaken
        eTaken
        eTopUp
    End Enum

    Public Enum eNumEnabledOnPosSelection
        _1
    End Enum

    ''' <summary>
    ''' eNone, eOK, NoError and Success all equal 0, so comparing to any one of them tests success.
    ''' The failure names are five distinct values from 1 to 5, so a check against eError (2) misses
    ''' [Error] (3) or NotOk (4); only a test for nonzero catches them all.
    ''' </summary>
    Public Enum eNumErrorStatus
        eNone = 0
        eOK = 0
        NoError = 0
        Success = 0
        _TXT_ERROR = 1
        eError = 2
        [Error] = 3
        NotOk = 4
        Status_Errors = 5
    End Enum

    Public Enum eNumShowCompleteSelection
        _TXT_YES
    End Enum

    Public Enum enumLedgerDepositListMode
        eAll
        eAllDeposits
        eboth
        eDateAndAll
        eDepositsTaken
        eLookupAll
        eMTMIngredientListMode
        eSettlements
        eTodays
        ListWithBalance
        OPEN_DEPOSITS_ONLY
        Top5Details
    End Enum

    ''' <summary>
    ''' Explicit values keep the outcomes apart: 0 within limits, 1 customer limit hit, 2 total
    ''' limit hit. A new cLedgerDepositResult reads eOK because its fields start at 0.
    ''' </summary>
    Public Enum enumLedgerLimitError
        eOK = 0
        eHitCustomerLimit = 1
        eHitTotalLimit = 2
    End Enum

End Namespace
