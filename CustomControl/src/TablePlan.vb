Public Class TablePlan
    Inherits UserControl
    Public Enum MoveOperation
        Left
        Right
        Up
        Down
    End Enum

    Public Enum SizeOperation
        ReduceRight
        IncreaseRight
        IncreaseTop
        ReduceTop
    End Enum

    Public Enum eShowDataMode
        eNone
        TableNo
        [Default]
        eHide
        TablePlan
    End Enum

    Public Enum enumMode
        TableSelect
        ProgramMode
    End Enum

    Public Class TablePlanEventArgs
        Inherits EventArgs
        Public Property DataString As String
        Public Property Table As TablePlanDetRec
        Public Property GetStatus As Boolean
    End Class

    Public Event OnDropData(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event OnTimer(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event TableDoubleClicked(ByVal sender As Object, ByVal e As TablePlanEventArgs)
    Public Event TableSelected(ByVal sender As Object, ByVal e As TablePlanEventArgs)

    Public Property BeepDisabled As Boolean
    Public Property CurrentLevel As Integer
    Public Property EnableTimer As Boolean
    Public Property GridSpacing As Integer
    Public Property InactivityBillTimeout As Integer
    Public Property InactivityMainTimeout As Integer
    Public Property MaxLevels As Integer
    Public Property Mode As enumMode
    Public Property MouseEventsDisabled As Boolean
    Public Property MultiSelectMode As Boolean
    Public Property ProgramMode As Boolean
    Public Property Running As Boolean
    Public Property ScaleHeight As Double
    Public Property ScaleWidth As Double
    Public Property ShowDataMode As eShowDataMode
    Public Property ShowTableNoOnTablePlan As Boolean
    Public Property ShowTrackNameOnTablePlan As Boolean
    Public Property Status_BillPrintedColour As Color
    Public Property Status_FlashColour As Color
    Public Property Status_HoldingColour As Color
    Public Property Status_InUseColour As Color
    Public Property Status_NotOpenColour As Color
    Public Property Status_StoredColour As Color
    Public Property Status_StoredWithItemsColour As Color
    Public Property TableFontName As String
    Public Property TableFontSize As Single
    Public Property TableFontStyle As FontStyle
End Class
