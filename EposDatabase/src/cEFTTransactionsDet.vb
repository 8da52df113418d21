Public Class cEFTTransactionsDet
End Class
