Public Class cSalesHistory

    Public Class cRecordSalesResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class GetSalesResult

        Public m_dTotalValue As Double

    End Class

End Class
