Public Class cEFTTransactionsComplete
    Inherits cRecordset
End Class
