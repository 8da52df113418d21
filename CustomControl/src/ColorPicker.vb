Public Class ColorPicker
    Inherits UserControl
    Public Property Color As Color
    Public Property TextDisplayed As Boolean
End Class
