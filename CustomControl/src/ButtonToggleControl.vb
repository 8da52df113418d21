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

    Private m_arrButtons As New List(Of cButtonToggleItem)

    Public Sub AddButton(ByVal objItem As cButtonToggleItem)
        objItem.m_iButton = m_arrButtons.Count + 1
        m_arrButtons.Add(objItem)
        Me.Invalidate()
    End Sub

    Public Sub ClearButtons()
        m_arrButtons.Clear()
        SelectedItem = Nothing
        Me.Invalidate()
    End Sub

    ''' <summary>Button iButton (1 = the first added).</summary>
    Public Function Button(ByVal iButton As Integer) As cButtonToggleItem
        If iButton < 1 OrElse iButton > m_arrButtons.Count Then Return Nothing
        Return m_arrButtons(iButton - 1)
    End Function

    Public Property SelectedItem As cButtonToggleItem
End Class
