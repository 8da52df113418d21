Public Class cEFTTransactionsDet
    Inherits cRecordset
End Class
