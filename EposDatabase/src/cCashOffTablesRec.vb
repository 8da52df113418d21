Public Class cCashOffTablesRec
End Class
