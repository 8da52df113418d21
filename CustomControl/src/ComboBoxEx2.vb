Public Class ComboBoxEx2
    Inherits UserControl
    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    Public Property SelectedIndex As Integer
    Public Property SelectedItem As Object
    Public Property SelectedItemData As Integer
    Public Property SingleClickSelection As Boolean
End Class
