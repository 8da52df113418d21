' Declares connection result types; only cStatusResult carries fields, an error flag and text.
Namespace PosLinkConnectReference

    Public Class cInitResult
    End Class

    Public Class cLongPollRequestResult
    End Class

    Public Class cPollInfo
    End Class

    Public Class cStatusResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

End Namespace
