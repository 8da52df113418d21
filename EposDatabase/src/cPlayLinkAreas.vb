Public Class cPlayLinkAreas
    Inherits cRecordset

    Public Class cPlayLinkAreasRec
    End Class

End Class
