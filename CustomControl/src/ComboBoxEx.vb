Public Class ComboBoxEx
    Inherits ComboBox
    Public Property SelectedItemData As Integer
    Public Property SelectedItemData2 As Object
End Class
