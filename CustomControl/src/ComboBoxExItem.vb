Public Class ComboBoxExItem
    Public Property ItemData As Object
    Public Property ItemData2 As Object
    Public Property ToStringCol As Integer
End Class
