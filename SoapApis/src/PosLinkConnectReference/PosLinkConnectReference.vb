Namespace PosLinkConnectReference

    Public Class cStatusResult
    End Class

End Namespace
