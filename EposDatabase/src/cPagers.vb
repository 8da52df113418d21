Public Class cPagers

    Public Class cPagersRec
    End Class

End Class
