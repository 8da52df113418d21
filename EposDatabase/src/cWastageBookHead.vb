Public Class cWastageBookHead

    Public Class cWastageBookHeadRec
    End Class

End Class
