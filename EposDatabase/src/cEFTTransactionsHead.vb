''' <summary>
''' Recordset over the EFTTransactionsHead table, adding nothing to cRecordset.
''' </summary>
Public Class cEFTTransactionsHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("EFTTransactionsHead")
    End Sub

End Class
