''' <summary>
''' Shows its colour (with the colour's name when TextDisplayed); a press opens the colour dialog
''' and the colour chosen there becomes its colour.
''' </summary>
Public Class ColorPicker
    Inherits UserControl
    Private m_objColour As Color
    Public Property TextDisplayed As Boolean

    Public Property Color As Color
        Get
            Return m_objColour
        End Get
        Set(ByVal objValue As Color)
            m_objColour = objValue
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Inset so that the 1-pixel border drawn around it stays inside the client area.
        Dim objRect As New Rectangle(1, 1, Math.Max(1, Me.ClientSize.Width - 3), Math.Max(1, Me.ClientSize.Height - 3))
        Using objBrush As New SolidBrush(m_objColour), objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              objText As New SolidBrush(If(m_objColour.GetBrightness() < 0.5, Drawing.Color.White, Drawing.Color.Black))
            e.Graphics.FillRectangle(objBrush, objRect)
            e.Graphics.DrawRectangle(Pens.Black, objRect)
            ' A known colour shows its name; any other shows its RGB in hex with alpha masked off,
            ' so ARGB 80FF8000 reads "#FF8000".
            If TextDisplayed Then e.Graphics.DrawString(If(m_objColour.IsKnownColor, m_objColour.Name, "#" & (m_objColour.ToArgb() And &HFFFFFF).ToString("X6")), Me.Font, objText, objRect, objFormat)
        End Using
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        ' The dialog opens on the current colour. Cancel keeps it, while OK goes through the Color
        ' setter and repaints.
        Using objDialog As New ColorDialog With {.Color = m_objColour, .FullOpen = True}
            If objDialog.ShowDialog(Me) = DialogResult.OK Then Me.Color = objDialog.Color
        End Using
    End Sub
End Class
