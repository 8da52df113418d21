''' <summary>The tables cashed off: one row a transaction (by TransGUID) with its table, covers, times, total, clerks and terminal.</summary>
Public Class cCashOffTables
    Inherits cRecordset

    Public Sub New()
        MyBase.New("CashOffTables")
    End Sub

End Class
