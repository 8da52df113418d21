Public Class cTablePlanStatusInfo
    Public m_szTrackDesc As String
End Class
