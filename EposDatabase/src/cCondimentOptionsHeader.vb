Public Class cCondimentOptionsHeader

    Public Class cCondimentOptionsHeaderRec
    End Class

End Class
