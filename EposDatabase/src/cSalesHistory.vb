Public Class cSalesHistory

    Public Class cRecordSalesResult
    End Class

    Public Class GetSalesResult
    End Class

End Class
