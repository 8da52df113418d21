Public Class cSimpleJSONRead

    Public Class cFieldRec
    End Class

End Class
