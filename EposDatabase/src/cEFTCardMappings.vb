Public Class cEFTCardMappings
    Inherits cRecordset

    Public Class CheckSwapMediaResult

        Public m_lSwapMedia As Long
        Public m_szGuestName As String

    End Class

End Class
