Public Class TablePlanKey
    Inherits UserControl
    Public Property AllowHilightItem As Boolean
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ClearBufferDelay As Integer
    Public Property HeaderBackColour As Color
    Public Property HeaderHeight As Integer
    Public Property HeaderTextColour As Color
    Public Property HilightBackColour As Color
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property LevelName As String
    Public Property MouseEventsDisabled As Boolean
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property RightText As String
    Public Property SelectedIndex As Integer
    Public Property ShowHeaders As Boolean
    Public Property ShowInfo As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property Status_BillPrintedColour As Color
    Public Property Status_InUseColour As Color
    Public Property Status_NotOpenColour As Color
    Public Property Status_StoredColour As Color
    Public Property TableFontName As String
    Public Property TableFontSize As Single
    Public Property TableFontStyle As FontStyle
    Public Property TableText As String
    Public Property TitleHeaderHeight As Integer
    Public Property TopIndex As Long
End Class
