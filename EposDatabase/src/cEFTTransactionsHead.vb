Public Class cEFTTransactionsHead
End Class
