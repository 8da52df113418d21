Public Class cRecordset

    Public Class cProgInfo
    End Class

End Class
