Public Class cRecordset

    Public Class cDatabaseFile
    End Class

    Public Class cProgInfo
    End Class

    Public Class cStockNetSendFileResult
    End Class

    Public Enum eDatabase
        eSQLServer
    End Enum

End Class
