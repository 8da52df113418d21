Public Class cPLUAllergens
    Inherits cRecordset

    Public Class cPluDietReqHead

        Public Class cPLUAllergensRec
        End Class

    End Class

End Class
