Public Class cPLUDietarySuitability
    Inherits cRecordset

    Public Class cPLUDietarySuitabilityRec

        Public m_bIsDietarySuitabilityPresent As Boolean
        Public m_lOffset As Long
        Public m_szContainsDietarySuitability As String

    End Class

End Class
