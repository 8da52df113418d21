Public Class cAllergenRec
End Class
