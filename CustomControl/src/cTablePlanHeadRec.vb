Public Class cTablePlanHeadRec
    Public Property BackImage As Object
    Public Property Description As Object
    Public m_bIgnoreTableReservations As Boolean
    Public m_Level As Object
    Public m_ScreenHeight As Object
    Public m_ScreenWidth As Object
End Class
