''' <summary>
''' A recordset of the StockTakingRecipies table that adds nothing to cRecordset.
''' </summary>
Public Class cStockTakingRecipies
    Inherits cRecordset

    Public Sub New()
        MyBase.New("StockTakingRecipies")
    End Sub

End Class
