''' <summary>
''' Recordset over the EFTTransactionsDet table, adding nothing to cRecordset.
''' </summary>
Public Class cEFTTransactionsDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("EFTTransactionsDet")
    End Sub

End Class
