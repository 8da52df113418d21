''' <summary>A panel whose corners are rounded: it is drawn and clipped to a rounded rectangle.</summary>
Public Class RoundedPanel
    Inherits Panel

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Me.Width < 1 OrElse Me.Height < 1 Then Exit Sub
        Using objPath As Drawing2D.GraphicsPath = RoundedRectanglePath(10, New Rectangle(0, 0, Me.Width, Me.Height))
            Me.Region = New Region(objPath)
        End Using
    End Sub
End Class
