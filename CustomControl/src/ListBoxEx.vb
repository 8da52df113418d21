Public Class ListBoxEx
    Inherits ListBox
    Public Class ListBoxExItem
        Public Property ItemData As KeyboardControl.cButton.enumKeyTypes
        Public Property Tag As Integer
        Public Property Text As String
    End Class

    Public Property HilightForeColour As Color
    Public Property LinePadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property SelectedItemData As Object
    Public Property ThemeColour As Color
End Class
