Public Class cEFTCardMappings

    Public Class CheckSwapMediaResult
    End Class

End Class
