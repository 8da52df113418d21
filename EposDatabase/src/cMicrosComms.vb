''' <summary>
''' Declares the result classes returned by the Micros workstation Open, OpenDrawer and ReadMSR
''' calls.
''' </summary>
Public Class cMicrosComms

    Public Class cOpenResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cReadMSRResult

        Public m_bOK As Boolean

    End Class

    Public Class OpenDrawerResult
    End Class

End Class
