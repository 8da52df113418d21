Public Class Led
    Inherits UserControl
    Public Property Active As Boolean
    Public Property ColorOff As Color
    Public Property ColorOn As Color
    Public Property Flash As Boolean
End Class
