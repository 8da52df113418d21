Public Class cWastageBookHead
    Inherits cRecordset

    Public Class cWastageBookHeadRec
    End Class

End Class
