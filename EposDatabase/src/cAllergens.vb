Public Class cAllergens

    Public Class cAllergenRec
    End Class

End Class
