''' <summary>A panel whose corners are rounded: it is drawn and clipped to a rounded rectangle.</summary>
Public Class RoundedPanel
    Inherits Panel
    Private Const RADIUS As Integer = 10

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Me.Width < 1 OrElse Me.Height < 1 Then Exit Sub
        Dim iDiameter As Integer = Math.Min(RADIUS * 2, Math.Min(Me.Width, Me.Height))
        Using objPath As New Drawing2D.GraphicsPath()
            objPath.AddArc(0, 0, iDiameter, iDiameter, 180, 90)
            objPath.AddArc(Me.Width - iDiameter, 0, iDiameter, iDiameter, 270, 90)
            objPath.AddArc(Me.Width - iDiameter, Me.Height - iDiameter, iDiameter, iDiameter, 0, 90)
            objPath.AddArc(0, Me.Height - iDiameter, iDiameter, iDiameter, 90, 90)
            objPath.CloseFigure()
            Me.Region = New Region(objPath)
        End Using
    End Sub
End Class
