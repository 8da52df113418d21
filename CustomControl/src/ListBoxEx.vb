Public Class ListBoxEx
    Inherits ListBox
    Public Class ListBoxExItem
        Public Property ItemData As Object
    End Class

    Public Property HilightForeColour As Color
    Public Property LinePadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property SelectedItemData As Object
    Public Property ThemeColour As Color
End Class
