Public Class cPagers
    Inherits cRecordset

    Public Class cPagersRec
    End Class

End Class
