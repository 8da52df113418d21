' Declares request and response shapes for a token-based checkout: obtaining a checkout token,
' updating a transaction with a purchase ticket, retrieving its metadata, and cancelling it. Every
' request repeats the merchant id and key, store location and terminal id, and the last three also
' carry the checkout token and the provider's transaction reference. Several types declare no
' fields at all.
Namespace PaydiantReference

    Public Class DataElementType
    End Class

    Public Class PurchaseTicket

        ''' <summary>
        ''' amount and subTotal are Double while discountAmount and taxAmount are Decimal. Mixing
        ''' them in VB yields a Double, so Decimal precision is lost unless the values are converted
        ''' to Decimal first.
        ''' </summary>
        Public amount As Double
        Public discountAmount As Decimal
        Public subTotal As Double
        Public taxAmount As Decimal
        Public terminalId As String
    End Class

    Public Class RetrieveTransactionMetadataRequest

        Public checkoutToken As String
        Public dataElementTypes As DataElementType()
        Public merchantId As String
        Public merchantKey As String
        Public paydiantTransactionRefId As String
        Public storeLocationId As String
        Public terminalId As String
    End Class

    Public Class RetrieveTransactionMetadataResponse
    End Class

    Public Enum TokenUsageType
        CheckoutToken
    End Enum

    Public Class TransactionFlowRule
    End Class

    Public Class UpdateTransactionRequest

        Public checkoutToken As String
        Public merchantId As String
        Public merchantKey As String
        Public merchantTransactionRefId As String
        Public paydiantTransactionRefId As String
        Public purchaseTicket As PurchaseTicket
        Public storeLocationId As String
        Public terminalId As String
        Public transactionFlowRules As TransactionFlowRule()
    End Class

    Public Class UpdateTransactionResponse
    End Class

    Public Class cancelTransactionRequest

        Public checkoutToken As String
        Public merchantId As String
        Public merchantKey As String
        Public paydiantTransactionRefId As String
        Public storeLocationId As String
        Public terminalId As String
    End Class

    Public Class cancelTransactionResponse
    End Class

    Public Class obtainCheckoutTokenRequest

        Public merchantId As String
        Public merchantKey As String
        Public storeLocationId As String
        Public terminalId As String
        Public tokenUsageType As TokenUsageType
        ''' <summary>
        ''' Pairs with tokenUsageType, whose only member, CheckoutToken, is 0 and the default, so
        ''' the enum alone cannot show it was set. Under the XmlSerializer Specified convention,
        ''' False leaves the element out.
        ''' </summary>
        Public tokenUsageTypeSpecified As Boolean
    End Class

    Public Class obtainCheckoutTokenResponse

        Public statusDetails As String
    End Class

End Namespace
