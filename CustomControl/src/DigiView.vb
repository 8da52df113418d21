''' <summary>A display of Digits character cells showing its text, a character a cell.</summary>
Public Class DigiView
    Inherits UserControl
    ''' <summary>
    ''' Cell count. The Digits setter keeps it at 1 or more, so the width division in OnPaint never
    ''' divides by zero.
    ''' </summary>
    Private m_iDigits As Integer = 16

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public Property Digits As Integer
        Get
            Return m_iDigits
        End Get
        Set(ByVal iValue As Integer)
            ' A count of 0 or less becomes 1. Invalidate then redraws the cells at the new width.
            m_iDigits = Math.Max(1, iValue)
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim szText As String = If(Me.Text, String.Empty)
        ' Each cell gets an equal share of the width: 160 pixels over 16 digits gives 10-pixel
        ' cells. Characters past the Digits-th are not drawn.
        Dim sWidth As Single = CSng(Me.ClientSize.Width / m_iDigits)
        ' The size is the smaller of 60% of the height and 120% of the cell width, but at least 6.
        ' A height of 30 and a cell of 10 give min(18, 12) = 12.
        Dim objFont As Font = cFonts.SharedFont("Courier New", Math.Max(6, Math.Min(Me.ClientSize.Height * 0.6F, sWidth * 1.2F)), FontStyle.Bold)
        e.Graphics.Clear(Color.Black)
        Using objOff As New SolidBrush(Color.FromArgb(24, 48, 24)), objOn As New SolidBrush(Color.Lime),
              objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            For iCell As Integer = 0 To m_iDigits - 1
                ' The cell is inset 1 pixel at each side and 2 at top and bottom, so neighbouring
                ' cells show a black gap.
                Dim objRect As New RectangleF(iCell * sWidth + 1, 2, sWidth - 2, Me.ClientSize.Height - 4)
                e.Graphics.FillRectangle(objOff, objRect)
                ' Cells past the end of the text show only the dim unlit background.
                If iCell < szText.Length Then e.Graphics.DrawString(szText(iCell), objFont, objOn, objRect, objFormat)
            Next
        End Using
    End Sub
End Class
