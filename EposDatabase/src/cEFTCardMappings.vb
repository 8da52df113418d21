Public Class cEFTCardMappings
    Inherits cRecordset

    Public Class CheckSwapMediaResult
    End Class

End Class
