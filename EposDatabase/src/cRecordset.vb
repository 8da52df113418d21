Public Class cRecordset

    Public Class cDatabaseFile

        Public m_szFileName As String

    End Class

    Public Class cProgInfo
    End Class

    Public Class cStockNetSendFileResult

        Public m_bIsContinue As Boolean
        Public m_szFileName As String
        Public m_szOffsetField As String

    End Class

    Public Enum eDatabase
        eSQLServer
    End Enum

End Class
