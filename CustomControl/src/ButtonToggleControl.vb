Public Class ButtonToggleControl
    Inherits UserControl
    Public Class ButtonToggleEventArgs
        Inherits EventArgs
        Public Property Button As cButtonToggleItem
    End Class

    Public Class cButtonToggleItem
        Public m_bSelected As Boolean
        Public m_eImagePos As Object
        Public m_iButton As Integer
        Public m_objImage As Object
        Public m_objItemData As Object
        Public m_szDescription As String
    End Class

    Public Event OnButtonSelect(ByVal sender As Object, ByVal e As ButtonToggleEventArgs)

    Public Property Cols As Integer
    Public Property FontName As String
    Public Property FontSize As Single
    Public Property FontStyle As FontStyle
    Public Property OffColour As Color
    Public Property OnColour As Color
    Public Property Theme As fsButton.Themes
    Public Sub New()
    End Sub

    Public Sub New(ByVal objContainer As System.ComponentModel.IContainer)
        Me.New()
        objContainer.Add(Me)
    End Sub

    Public Property SelectedItem As cButtonToggleItem
End Class
