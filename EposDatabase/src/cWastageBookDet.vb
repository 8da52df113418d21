Public Class cWastageBookDet

    Public Class cWastageBookDetRec
    End Class

End Class
