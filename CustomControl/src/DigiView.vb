Public Class DigiView
    Inherits UserControl
    Public Property Digits As Integer
End Class
