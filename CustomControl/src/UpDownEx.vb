Public Class UpDownEx
    Inherits UserControl
    Public Enum eButtonPos
        eRight
        Right
    End Enum

    Public Class UpDownExArgs
        Inherits EventArgs
        Public Property ItemData As Object
        Public Property Text As String
    End Class

    Public Event onButtonPressed(ByVal sender As Object, ByVal e As UpDownExArgs)
    Public Event onValueChanged(ByVal sender As Object, ByVal e As UpDownExArgs)

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonPosition As eButtonPos
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    Public Property Value As Long
End Class
