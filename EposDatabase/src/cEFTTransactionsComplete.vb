''' <summary>
''' Recordset over the EFTTransactionsComplete table, adding nothing to cRecordset.
''' </summary>
Public Class cEFTTransactionsComplete
    Inherits cRecordset

    Public Sub New()
        MyBase.New("EFTTransactionsComplete")
    End Sub

End Class
