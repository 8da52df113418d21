Public Class cTablePlanStatusInfo
    Public m_szTrackDesc As String
    Public Property FileName As String = String.Empty
    Public Property ResCheckID As String = String.Empty
    Public Property BillStatusDesc As String = String.Empty
End Class
