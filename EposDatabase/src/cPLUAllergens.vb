Public Class cPLUAllergens
    Inherits cRecordset

    Public Class cPluDietReqHead

        Public Class cPLUAllergensRec

            Public m_lOffset As Long
            Public m_szContainsAllergens As String
            Public m_szIsAllergenPresent As String

        End Class

    End Class

End Class
