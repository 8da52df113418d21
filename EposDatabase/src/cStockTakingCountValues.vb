''' <summary>
''' A recordset bound to the StockTakingCountValues table, adding no members of its own.
''' </summary>
Public Class cStockTakingCountValues
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingCountValues")
    End Sub

End Class
