Public Class SeatView
    Inherits UserControl
    Public Enum eItemType
        eNone
        eSeat
        eTable
    End Enum

    Public Class SeatViewEventArgs
        Inherits EventArgs
        Public Property ItemType As eItemType
        Public Property Table As TablePlanDetRec
        Public Property Seat As TablePlanDetRec
    End Class

    Public Class cSeatInfo
        Public m_szName As String
        Public Sub New(ByVal iSeatNo As Integer)
            m_iSeatNo = iSeatNo
        End Sub

        Public m_iSeatNo As Integer
        Public Property Caption As String = String.Empty
    End Class

    Public Event OnSelection(ByVal sender As Object, ByVal e As SeatViewEventArgs)
    Public Event OnSelectionDblClick(ByVal sender As Object, ByVal e As SeatViewEventArgs)

    Public Property Status_BillPrintedColour As Color
    Public Property Status_NotOpenColour As Color
    Public Property Status_StoredColour As Color
    ''' <summary>The table whose seats are shown.</summary>
    Public Property Table As TablePlanDetRec
End Class
