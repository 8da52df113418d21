Imports CustomControl

Public Class KeyboardControlTests
    ''' <summary>A keyboard pressed by the mouse as a finger presses it.</summary>
    Private Class PressableKeyboard
        Inherits KeyboardControl
        Public Sub Press(ByVal objPoint As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub KeyPressRaisesOnButtonUpWithItsKey()
        Using objKeyboard As New PressableKeyboard With {.Size = New Size(200, 200), .KeysAccross = 2, .KeysDown = 2, .BeepDisabled = True}
            objKeyboard.Init("", 1, 1, 2, 1, Color.Black.ToArgb(), Color.LightGray.ToArgb(), KeyboardControl.cButton.enumKeyTypes.ePlu, "Coffee", 101,
                             1, 1, False, "", Theme.ImagePosition.Center, "", "", 0, FontStyle.Regular, False, 0, Nothing)
            objKeyboard.DrawKeyboard()
            Dim objPressed As KeyboardControl.cButton = Nothing
            AddHandler objKeyboard.OnButtonUp, Sub(sender As Object, e As KeyboardControl.cKeyboardEventArgs) objPressed = e.Key
            objKeyboard.Press(New Point(150, 50))
            Assert.NotNull(objPressed)
            Assert.Equal(101L, objPressed.KeyOffset)
            Assert.Equal("Coffee", objPressed.KeyText)
        End Using
    End Sub

    ' The till's screens dispose the fonts cFonts gives them (a popup its prompt font); a program
    ' restore did so with the key font, and the main keyboard's paint failed on it.
    <Fact>
    Public Sub AFontDisposedByItsCallerLeavesTheSameFontUsable()
        Dim objFirst As Font = cFonts.GetFont(cFonts.DefaultFontName, 11, FontStyle.Bold)
        objFirst.Dispose()
        Dim objSecond As Font = cFonts.GetFont(cFonts.DefaultFontName, 11, FontStyle.Bold)
        Assert.True(objSecond.GetHeight() > 0)
        Using objBitmap As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(objBitmap)
            g.DrawString("X", objSecond, Brushes.Black, 0, 0)
        End Using
    End Sub
End Class
