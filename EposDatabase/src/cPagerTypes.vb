Public Class cPagerTypes

    Public Class cPagerTypesRec
    End Class

End Class
