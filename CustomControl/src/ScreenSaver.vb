Public Class ScreenSaver
    Inherits UserControl
    Public Enum enumMode
        PictureSlideShow
    End Enum

    Public Event OnTimeOut(ByVal sender As Object, ByVal e As EventArgs)

    Public Property HideMouseCursor As Boolean
    Public Property Mode As enumMode
    Public Property PictureDelay As Integer
    Public Property Running As Boolean
    Public Property ScrollText As String
    Public Property TextColour As Color
End Class
