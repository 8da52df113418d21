Public Class cCondimentOptionsSections

    Public Class cCondimentOptionsSectionsRec
    End Class

End Class
