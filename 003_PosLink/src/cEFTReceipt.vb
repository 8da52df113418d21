''' <summary>
''' A card-terminal receipt to print.
''' </summary>
Public Class cEFTReceipt

    Public Enum eReceiptType
        Unknown
        MerchantReceipt
    End Enum

    Public Enum eTransactionType
        EMV
    End Enum

End Class
