' DrawnBar draws a StatusBarControl into an off-screen bitmap of the control's own size by calling
' its protected DrawControl. The tests then compare that bitmap pixel by pixel. One checks it
' against plain white; the other checks it against a second bar built directly in the expected
' state. Each caller owns the returned bitmap and disposes it.
Imports CustomControl

Public Class StatusBarTests
    Private Class DrawnBar
        Inherits StatusBarControl
        Public Function Drawn() As Bitmap
            ' The bitmap is returned undisposed; the tests wrap it in Using.
            Dim objBitmap As New Bitmap(Me.Width, Me.Height)
            Using g As Graphics = Graphics.FromImage(objBitmap)
                DrawControl(g)
            End Using
            Return objBitmap
        End Function
    End Class

    ' The till's panes (cEposEngine.59) pass the font face fifth: an empty pane shows no text of it.
    <Fact>
    Public Sub APaneShowsItsTextNotItsFontFace()
        Using objBar As New DrawnBar With {.Size = New Size(300, 30), .BackPaneColor1 = Color.White, .ForeColor = Color.Black}
            ' The text and state text are empty and the back colour is white. Any glyph drawn,
            ' such as the font face, would change at least one pixel from white.
            objBar.AddItem(StatusBarControl.eStatusTypes.eGprsStatus, New StatusBarControlItem(-1, 300, "", Nothing, "Arial", StringAlignment.Center, False, 0, "", StringAlignment.Near, 10))
            Using objBitmap As Bitmap = objBar.Drawn()
                For iX As Integer = 0 To objBitmap.Width - 1
                    For iY As Integer = 0 To objBitmap.Height - 1
                        ' This checks every pixel: 300 by 30, or 9,000 comparisons.
                        Assert.Equal(Color.White.ToArgb(), objBitmap.GetPixel(iX, iY).ToArgb())
                    Next
                Next
            End Using
        End Using
    End Sub

    ' The sign-on pane is made with its state text "Not Signed On", then given the clerk's name: only the name shows.
    <Fact>
    Public Sub APaneGivenItsTextNoLongerShowsItsStateText()
        Using objBar As New DrawnBar With {.Size = New Size(300, 30), .BackPaneColor1 = Color.White, .ForeColor = Color.Black},
              objNameOnly As New DrawnBar With {.Size = New Size(300, 30), .BackPaneColor1 = Color.White, .ForeColor = Color.Black}
            ' This bar gets its state text at creation and its pane text afterwards. The other bar
            ' gets only the name from the start.
            objBar.AddItem(StatusBarControl.eStatusTypes.eSignOn, New StatusBarControlItem(-1, 300, "", Nothing, "", StringAlignment.Center, True, 6, "Not Signed On", StringAlignment.Near, 10))
            objBar.SetPaneText(StatusBarControl.eStatusTypes.eSignOn, "Alice")
            ' This bar differs only in having the name as its text and an empty state text. Equal
            ' bitmaps therefore show that the state text is not drawn once the pane has text.
            objNameOnly.AddItem(StatusBarControl.eStatusTypes.eSignOn, New StatusBarControlItem(-1, 300, "Alice", Nothing, "", StringAlignment.Center, True, 6, "", StringAlignment.Near, 10))
            Using objBitmap As Bitmap = objBar.Drawn(), objExpected As Bitmap = objNameOnly.Drawn()
                For iX As Integer = 0 To objBitmap.Width - 1
                    For iY As Integer = 0 To objBitmap.Height - 1
                        Assert.Equal(objExpected.GetPixel(iX, iY).ToArgb(), objBitmap.GetPixel(iX, iY).ToArgb())
                    Next
                Next
            End Using
        End Using
    End Sub
End Class
