Imports CustomControl

Public Class StatusBarTests
    Private Class DrawnBar
        Inherits StatusBarControl
        Public Function Drawn() As Bitmap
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
            objBar.AddItem(StatusBarControl.eStatusTypes.eGprsStatus, New StatusBarControlItem(-1, 300, "", Nothing, "Arial", StringAlignment.Center, False, 0, "", StringAlignment.Near, 10))
            Using objBitmap As Bitmap = objBar.Drawn()
                For iX As Integer = 0 To objBitmap.Width - 1
                    For iY As Integer = 0 To objBitmap.Height - 1
                        Assert.Equal(Color.White.ToArgb(), objBitmap.GetPixel(iX, iY).ToArgb())
                    Next
                Next
            End Using
        End Using
    End Sub
End Class
