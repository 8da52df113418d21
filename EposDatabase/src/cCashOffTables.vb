Public Class cCashOffTables
End Class
