Public Class cZIPUtilitiy

    Public Class cExtractArchiveResult
    End Class

    Public Class cExtractByteArrayResult
    End Class

    Public Class cZipAddEntry
    End Class

End Class
