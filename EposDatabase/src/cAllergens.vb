Public Class cAllergens
    Inherits cRecordset

    Public Class cAllergenRec
    End Class

End Class
