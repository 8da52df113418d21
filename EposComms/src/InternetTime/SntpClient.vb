Namespace InternetTime

    Public Class SntpClient

        Public Class SyncTimeResult

            Public m_bError As Boolean
            Public m_dtCurrentTime As Date
            Public m_dtNewTime As Date
            Public m_dTotalMinutes As Double
            Public m_szError As String
        End Class

    End Class

End Namespace
