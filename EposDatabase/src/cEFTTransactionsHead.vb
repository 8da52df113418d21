Public Class cEFTTransactionsHead
    Inherits cRecordset
End Class
