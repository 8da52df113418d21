''' <summary>A round lamp: ColorOn while Active, else ColorOff; with Flash an active lamp blinks.</summary>
Public Class Led
    Inherits UserControl
    Private m_bActive As Boolean
    Private m_bFlash As Boolean
    ''' <summary>
    ''' Whether a flashing lamp is in its bright half; only read while Active, and every Active set
    ''' makes it bright again so a blink starts lit.
    ''' </summary>
    Private m_bLit As Boolean = True
    ''' <summary>
    ''' Each tick flips m_bLit and repaints; the Active setter keeps the timer running only while
    ''' both Flash and Active are true.
    ''' </summary>
    Private WithEvents m_objTimer As New Timer With {.Interval = 500}
    Public Property ColorOff As Color = Color.Red
    Public Property ColorOn As Color = Color.Lime

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public Property Active As Boolean
        Get
            Return m_bActive
        End Get
        Set(ByVal bValue As Boolean)
            m_bActive = bValue
            m_bLit = True
            m_objTimer.Enabled = m_bFlash AndAlso m_bActive
            Invalidate()
        End Set
    End Property

    Public Property Flash As Boolean
        Get
            Return m_bFlash
        End Get
        Set(ByVal bValue As Boolean)
            m_bFlash = bValue
            ' Goes back through the Active setter so the timer starts or stops for the new Flash
            ' value.
            Active = m_bActive
        End Set
    End Property

    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objTimer.Tick
        m_bLit = Not m_bLit
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The lamp is the largest circle that fits the client area less two pixels, at least one
        ' pixel; a 30 by 20 area gives an 18-pixel circle at (6, 1).
        Dim iSize As Integer = Math.Max(1, Math.Min(Me.ClientSize.Width, Me.ClientSize.Height) - 2)
        Dim objRect As New Rectangle((Me.ClientSize.Width - iSize) \ 2, (Me.ClientSize.Height - iSize) \ 2, iSize, iSize)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim objColour As Color = If(m_bActive, ColorOn, ColorOff)
        ' The dark half of a blink uses OpacityMix of the on colour with black, and the outline is
        ' always a darker OpacityMix of whatever fill was chosen.
        If m_bActive AndAlso Not m_bLit Then objColour = OpacityMix(objColour, Color.Black, 60)
        Using objBrush As New SolidBrush(objColour), objPen As New Pen(OpacityMix(objColour, Color.Black, 50))
            e.Graphics.FillEllipse(objBrush, objRect)
            e.Graphics.DrawEllipse(objPen, objRect)
        End Using
    End Sub
End Class
