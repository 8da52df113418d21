Public Class cCondimentOptionsHeader
    Inherits cRecordset

    Public Class cCondimentOptionsHeaderRec
    End Class

End Class
