''' <summary>
''' A number with an up and a down button on its right: a press steps the value by one within
''' the range InitRange gave, and raises onButtonPressed; any change of the value raises
''' onValueChanged.
''' </summary>
Public Class UpDownEx
    Inherits cBufferedControl
    Public Enum eButtonPos
        eRight
        Right
    End Enum

    ''' <summary>
    ''' Both events send the new value: ItemData holds it boxed as a Long, and Text holds its
    ''' ToString.
    ''' </summary>
    Public Class UpDownExArgs
        Inherits EventArgs
        Public Property ItemData As Object
        Public Property Text As String
    End Class

    Public Event onButtonPressed(ByVal sender As Object, ByVal e As UpDownExArgs)
    Public Event onValueChanged(ByVal sender As Object, ByVal e As UpDownExArgs)

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonPosition As eButtonPos
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    ''' <summary>
    ''' Until InitRange runs, m_bRange stays False and a click steps without bounds; the Value
    ''' setter never clamps, so a caller can set any Long.
    ''' </summary>
    Private m_lMin As Long = 0
    Private m_lMax As Long = 0
    Private m_bRange As Boolean
    Private m_lValue As Long

    ''' <summary>
    ''' With StandardDoubleClick off, a quick second press arrives as a click rather than a
    ''' double-click, so every press steps the value.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.StandardDoubleClick, False)
    End Sub

    Public Property Value As Long
        Get
            Return m_lValue
        End Get
        Set(ByVal lValue As Long)
            ' An unchanged value returns here, with no redraw and no onValueChanged.
            If lValue = m_lValue Then Exit Property
            m_lValue = lValue
            ' InvalidateSafely lets the setter run off the UI thread, but the event below is still
            ' raised on the caller's thread.
            InvalidateSafely(Me)
            RaiseEvent onValueChanged(Me, New UpDownExArgs With {.ItemData = m_lValue, .Text = m_lValue.ToString()})
        End Set
    End Property

    ''' <summary>The values the control steps through, lowest and highest included, and the value it starts at when given.</summary>
    Public Sub InitRange(ByVal lMin As Long, ByVal lMax As Long, Optional ByVal lValue As Long? = Nothing)
        m_lMin = lMin
        m_lMax = lMax
        m_bRange = True
        If lValue.HasValue Then Value = lValue.Value
        ' The clamps run after the optional value, so the value always ends inside the range; e.g.
        ' InitRange(1, 12) on value 0 sets 1 and raises onValueChanged. If lMin exceeds lMax, the
        ' value ends at lMax.
        If Value < m_lMin Then Value = m_lMin
        If Value > m_lMax Then Value = m_lMax
    End Sub

    ''' <summary>A range of years around this one, set to this year.</summary>
    Public Sub InitYears()
        ' The clamp inside InitRange can already move the value (from 0 to the lowest year), so
        ' onValueChanged may be raised twice.
        InitRange(Date.Today.Year - 10, Date.Today.Year + 10)
        Value = Date.Today.Year
    End Sub

    ''' <summary>The up button over the down button, on the right a third of the width.</summary>
    Private Function ButtonRect(ByVal bUp As Boolean) As Rectangle
        ' E.g. for a 90 by 31 client, the buttons are 30 wide at x 60: up is 15 high at the top,
        ' and down is 16 high below it, taking the odd pixel.
        Dim iWidth As Integer = Math.Max(20, Me.ClientSize.Width \ 3)
        Dim iHeight As Integer = Me.ClientSize.Height \ 2
        Return New Rectangle(Me.ClientSize.Width - iWidth, If(bUp, 0, iHeight), iWidth, If(bUp, iHeight, Me.ClientSize.Height - iHeight))
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        g.Clear(If(BackgroundColour.IsEmpty, SystemColors.Window, BackgroundColour))
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoWrap},
              objText As New SolidBrush(Me.ForeColor), objButton As New SolidBrush(If(ButtonColour.IsEmpty, SystemColors.Control, ButtonColour)),
              objArrow As New SolidBrush(If(ButtonTextColour.IsEmpty, SystemColors.ControlText, ButtonTextColour))
            g.DrawString(m_lValue.ToString(), Me.Font, objText, New Rectangle(0, 0, ButtonRect(True).Left, Me.ClientSize.Height), objFormat)
            For Each bUp As Boolean In {True, False}
                Dim objRect As Rectangle = ButtonRect(bUp)
                ' Shrinks each button by 2 pixels on every side so that the two do not touch; 30
                ' by 15 becomes 26 by 11.
                objRect.Inflate(-2, -2)
                FillRoundedRectangle(objButton, 4, objRect, g)
                ' The arrow's half-width is a third of the shorter side, at least 2: a side of 11
                ' gives 3, which makes a triangle 6 wide and 2 high.
                Dim iSize As Integer = Math.Max(2, Math.Min(objRect.Width, objRect.Height) \ 3)
                Dim iX As Integer = objRect.Left + objRect.Width \ 2
                Dim iY As Integer = objRect.Top + objRect.Height \ 2
                g.FillPolygon(objArrow, If(bUp, {New Point(iX - iSize, iY + iSize \ 2), New Point(iX + iSize, iY + iSize \ 2), New Point(iX, iY - iSize \ 2)},
                                               {New Point(iX - iSize, iY - iSize \ 2), New Point(iX + iSize, iY - iSize \ 2), New Point(iX, iY + iSize \ 2)}))
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' The step is +1 inside the up button and -1 inside the down button; a click anywhere else
        ' does nothing.
        Dim lStep As Long = If(ButtonRect(True).Contains(e.Location), 1, If(ButtonRect(False).Contains(e.Location), -1, 0))
        If lStep = 0 Then Exit Sub
        If Not BeepDisabled Then Sounds.KeyClick()
        Dim lValue As Long = m_lValue + lStep
        ' At a bound the step is undone: with a range of 1 to 12 and a value of 12, up gives 13,
        ' which is clamped to 12, so Value stays the same and only onButtonPressed is raised.
        If m_bRange Then lValue = Math.Max(m_lMin, Math.Min(m_lMax, lValue))
        Value = lValue
        RaiseEvent onButtonPressed(Me, New UpDownExArgs With {.ItemData = m_lValue, .Text = m_lValue.ToString()})
    End Sub
End Class
