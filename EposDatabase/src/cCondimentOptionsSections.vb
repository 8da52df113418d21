Public Class cCondimentOptionsSections
    Inherits cRecordset

    Public Class cCondimentOptionsSectionsRec
    End Class

End Class
