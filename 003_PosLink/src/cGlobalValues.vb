''' <summary>
''' Values the till writes into shared data.
''' </summary>
Public Class cGlobalValues

    ''' <summary>
    ''' How a StockLink Balances row was paid (its PaymentType column). The deposit and ledger
    ''' writers store 1 for cash; a deposit spent on a sale is stored as credit.
    ''' </summary>
    Public Enum ePaymentType
        eCash = 1
        eCredit = 2
    End Enum

End Class
