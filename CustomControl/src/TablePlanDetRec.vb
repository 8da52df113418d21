Public Class TablePlanDetRec
    Public Enum TableType
        Square
        CircleTable
        DiamondTable
        Rectangle
        Circle
        Circular
        Rectangular
    End Enum

    Public Property Caption As Object
    Public Property CustomerName As String
    Public Property DeliveryCode As Object
    Public Property DeliveryLocation As Object
    Public Property InTransferMode As Boolean
    Public m_bAutoSizeTable As Boolean
    Public m_bIsSeat As Boolean
    Public m_bStatusUpdated As Boolean
    Public m_iSeatNo As Integer
    Public m_iSeatsAccross As Integer
    Public m_iSeatsDown As Integer
    Public m_lCovers As Long
    Public m_lHeight As Long
    Public m_lJoinedToTableNo As Long
    Public m_lLevelNo As Long
    Public m_lTableNo As Long
    Public m_lWidth As Long
    Public m_TableStatus As Object
    Public m_TblType As Object
    Public m_X1 As Object
    Public m_X2 As Object
    Public m_Y1 As Object
    Public m_Y2 As Object
    Public Property ResTableRef As Object
    Public Property StatusInfo As Object
    Public m_bHiLight As Boolean
    Public m_bTableDisabled As Boolean
End Class
