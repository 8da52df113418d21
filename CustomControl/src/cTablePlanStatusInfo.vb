Public Class cTablePlanStatusInfo
    Public m_szTrackDesc As String
    Public m_lBillNo As Long
    Public m_bIsLocal As Boolean
    Public Property FileName As String = String.Empty
    Public Property ResCheckID As String = String.Empty
    Public Property BillStatusDesc As String = String.Empty
End Class
