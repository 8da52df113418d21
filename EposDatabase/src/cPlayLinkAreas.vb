Public Class cPlayLinkAreas

    Public Class cPlayLinkAreasRec
    End Class

End Class
