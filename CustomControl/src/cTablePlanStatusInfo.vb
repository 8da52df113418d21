Public Class cTablePlanStatusInfo
    Public m_szTrackDesc As String
    Public m_lBillNo As Long
    Public m_bIsLocal As Boolean
End Class
