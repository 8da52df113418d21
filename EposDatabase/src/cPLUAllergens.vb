Public Class cPLUAllergens

    Public Class cPluDietReqHead

        Public Class cPLUAllergensRec
        End Class

    End Class

End Class
