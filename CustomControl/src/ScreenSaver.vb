Public Class ScreenSaver
    Inherits UserControl
    Public Enum enumMode
        None
        PictureSlideShow
        ScrollingText
    End Enum

    Public Event OnTimeOut(ByVal sender As Object, ByVal e As EventArgs)

    Public Property HideMouseCursor As Boolean
    Public Property Mode As enumMode
    Public Property PictureDelay As Integer
    Public Property Running As Boolean
    Public Property ScrollText As String
    Public Property TextColour As Color

    ''' <summary>Fills a terminal's screen saver choice with the kinds there are; the item data is the kind's number.</summary>
    Public Shared Sub InitScreenSaverTypeCombo(ByVal objCombo As ComboBoxEx)
        objCombo.Items.Clear()
        objCombo.Items.Add(New ComboBoxExItem("None", CInt(enumMode.None)))
        objCombo.Items.Add(New ComboBoxExItem("Picture Slide Show", CInt(enumMode.PictureSlideShow)))
        objCombo.Items.Add(New ComboBoxExItem("Scrolling Text", CInt(enumMode.ScrollingText)))
    End Sub
End Class
