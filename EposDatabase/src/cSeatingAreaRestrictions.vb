Public Class cSeatingAreaRestrictions

    Public Class cIsAllowedResult

        Public m_bOK As Boolean
        Public m_szError As String

    End Class

End Class
