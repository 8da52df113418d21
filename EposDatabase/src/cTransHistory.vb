Public Class cTransHistory

    Public Class cStoreNewTransResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cTransHistoryRec

        Public m_iTransPos As Integer

    End Class

    Public Enum eShowItems
        eTransactions
    End Enum

End Class
