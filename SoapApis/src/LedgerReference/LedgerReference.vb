Namespace LedgerReference

    Public Class cCreateLedgerForCustomerResult
    End Class

    Public Class cGetLedgerDepositListResult
    End Class

    Public Class cLedgerDepositListRec
    End Class

    Public Class cLedgerDepositResult
    End Class

    Public Class cServiceCallResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Enum eLedgerDepositTakeUseType
        eDEP_TUSE_USE
        eDepositSettlement
        eDepositTaken
        eTaken
        eTopUp
    End Enum

    Public Enum eNumErrorStatus
        _TXT_ERROR
        eError
        eNone
        eOK
        [Error]
        NoError
        NotOk
        Status_Errors
        Success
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

    Public Enum enumLedgerLimitError
        eHitCustomerLimit
        eHitTotalLimit
        eOK
    End Enum

End Namespace
