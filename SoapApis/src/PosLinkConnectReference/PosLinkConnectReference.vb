Namespace PosLinkConnectReference

    Public Class cInitResult
    End Class

    Public Class cLongPollRequestResult
    End Class

    Public Class cPollInfo
    End Class

    Public Class cStatusResult
    End Class

End Namespace
