Public Class cAllergens
    Inherits cRecordset

    Public Class cAllergenRec

        Public m_lOffset As Long

    End Class

End Class
