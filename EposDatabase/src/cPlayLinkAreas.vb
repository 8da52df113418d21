Public Class cPlayLinkAreas
    Inherits cRecordset

    Public Class cPlayLinkAreasRec

        Public m_iOffset As Integer

    End Class

End Class
