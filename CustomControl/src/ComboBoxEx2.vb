''' <summary>
''' The drop-down list of the programming screens: a ComboBoxEx (003 hands it to every member that
''' takes one) with the colours and settings its screens set.
''' </summary>
Public Class ComboBoxEx2
    Inherits ComboBoxEx

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    Public Property SingleClickSelection As Boolean

    ''' <summary>A list to pick from: it shows the item picked, never free text (such as the name a designer gives it).</summary>
    Public Sub New()
        Me.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    ''' <summary>An index set while the list holds no items (as the screens' designers set 0 before
    ''' the list is filled) is accepted and selects nothing.</summary>
    Public Overrides Property SelectedIndex As Integer
        Get
            Return MyBase.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            If Me.Items.Count = 0 Then value = -1
            MyBase.SelectedIndex = value
        End Set
    End Property

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub
End Class
