Public Class cMicrosComms

    Public Class cOpenResult
    End Class

    Public Class cReadMSRResult
    End Class

    Public Class OpenDrawerResult
    End Class

End Class
