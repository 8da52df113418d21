Public Class cEFTCardMappings
End Class
