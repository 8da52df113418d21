Public Class cFiscalisationClientID

    Public Class cFiscalisationClientIDRec

        Public m_bTssInit As Boolean
        Public m_iEcrNo As Integer
        Public m_szLocation As String

    End Class

End Class
