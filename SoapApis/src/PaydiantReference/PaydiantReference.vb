Namespace PaydiantReference

    Public Class DataElementType
    End Class

    Public Class PurchaseTicket
    End Class

    Public Class RetrieveTransactionMetadataRequest
    End Class

    Public Class RetrieveTransactionMetadataResponse
    End Class

    Public Enum TokenUsageType
        CheckoutToken
    End Enum

    Public Class TransactionFlowRule
    End Class

    Public Class UpdateTransactionRequest
    End Class

    Public Class UpdateTransactionResponse
    End Class

    Public Class cancelTransactionRequest
    End Class

    Public Class cancelTransactionResponse
    End Class

    Public Class obtainCheckoutTokenRequest
    End Class

    Public Class obtainCheckoutTokenResponse
    End Class

End Namespace
