' Declares a nested record of two public fields, a string and an integer.
Partial Public Class cSimpleJSONRead

    Partial Public Class cFieldRec

        Public m_iMaxArray As Integer
        Public m_szField As String

    End Class

End Class
