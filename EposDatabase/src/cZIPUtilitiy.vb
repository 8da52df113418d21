Public Class cZIPUtilitiy

    Public Class cExtractArchiveResult

        Public m_bError As Boolean

    End Class

    Public Class cExtractByteArrayResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cZipAddEntry
    End Class

End Class
