Public Class FlagsControl
    Inherits UserControl
    Public Event OnFlagChange(ByVal sender As Object, ByVal e As EventArgs)

    Public Property Flag As Long
    Public Property SingleColMode As Boolean
End Class
