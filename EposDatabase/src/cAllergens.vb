Public Class cAllergens
End Class
