Public Class cErrorSending

    Public Class cSendErrorResult
    End Class

End Class
