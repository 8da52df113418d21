Public Class cTransHistory

    Public Class cTransHistoryRec
    End Class

    Public Enum eShowItems
        eTransactions
    End Enum

End Class
