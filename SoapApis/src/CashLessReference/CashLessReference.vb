Namespace CashLessReference

    Public Class cAddTransactionDetailsResult
    End Class

    Public Class cCashLessFundRec
    End Class

    Public Class cCashLessProfileDetRec
    End Class

    Public Class cCashlessFundsReceiptionRec
    End Class

    Public Class cCreditDebitFundResult
    End Class

    Public Class cCreditDebitMultiFundResult
    End Class

    Public Class cGetCardDetailsResult
    End Class

    Public Class cRequestCashLessTokenResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Class cUseFundRec
    End Class

    Public Enum eNumErrorStatus
        FailCommunication
    End Enum

    Public Enum enumTransSource
        enumPOS
        ePOINT_OF_SALE
    End Enum

    Public Enum enumTransType
        enumSale
        eRefund
    End Enum

End Namespace
