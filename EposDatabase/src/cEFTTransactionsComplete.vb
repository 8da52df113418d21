Public Class cEFTTransactionsComplete
End Class
