Namespace InternetTime

    Public Class SntpClient

        Public Class SyncTimeResult
        End Class

    End Class

End Namespace
