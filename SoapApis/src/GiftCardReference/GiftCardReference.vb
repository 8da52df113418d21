Namespace GiftCardReference

    Public Class cPartnerCheckBalanceResult
    End Class

    Public Class cPartnerReverseTransactionResult
    End Class

    Public Class cPartnerTransactionResult
    End Class

    Public Class cRequestTokenResult
    End Class

    Public Class cServiceTestResult
    End Class

    Public Enum eGiftLineType
        ItemIssueRefund
        ItemIssueSale
    End Enum

    Public Enum eNumErrorStatus
        eError
        NoError
    End Enum

    Public Enum eNumPartnerType
        Didix_Global
        eDidix
        eMcashPartner
        ePartner
        Prosyst
    End Enum

End Namespace
