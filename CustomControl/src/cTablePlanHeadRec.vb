Public Class cTablePlanHeadRec
    Public Property BackImage As String
    Public Property Description As Object
    Public m_bIgnoreTableReservations As Boolean
    Public m_Level As Long
    Public m_ScreenHeight As Object
    Public m_ScreenWidth As Object
End Class
