Public Class cSendMessage

    Public Enum eApplication
        KVConnect
        ServerAPP
    End Enum

End Class
