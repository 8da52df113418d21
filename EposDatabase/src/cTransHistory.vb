Public Class cTransHistory

    Public Class cStoreNewTransResult
    End Class

    Public Class cTransHistoryRec
    End Class

    Public Enum eShowItems
        eTransactions
    End Enum

End Class
