''' <summary>
''' A row of buttons side by side (AddButton), each as wide as BUTTON_WIDTH; MaxControlWidth is
''' the width that shows them all. A click hilights the button pressed, and only that one, and
''' raises OnButtonClick with it.
''' </summary>
Public Class SlidingButtonControl
    Inherits UserControl
    ''' <summary>
    ''' Carries the pressed button to OnButtonClick handlers; it is the same object held in the
    ''' control's list, so a handler already sees its m_bHilight set to True.
    ''' </summary>
    Public Class SlidingButtonEventArgs
        Inherits EventArgs
        Public Property Button As cSlidingButton
    End Class

    ''' <summary>
    ''' Holds the data for one button. The control sets m_bHilight on a click and draws m_szKeyText
    ''' centred. It never reads m_objItemData, which only travels with the button to the click
    ''' handler.
    ''' </summary>
    Public Class cSlidingButton
        Public m_bHilight As Boolean
        Public m_objItemData As Object
        Public m_szKeyText As String
    End Class

    Public Event OnButtonClick(ByVal sender As Object, ByVal e As SlidingButtonEventArgs)

    Private Const BUTTON_WIDTH As Integer = 110
    Private Const BUTTON_GAP As Integer = 4
    ''' <summary>
    ''' Buttons in the order they were added; a button's index in this list fixes its horizontal
    ''' slot in ButtonRect.
    ''' </summary>
    Private m_arrButtons As New List(Of cSlidingButton)

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public Sub New(ByVal objContainer As System.ComponentModel.IContainer)
        Me.New()
        ' Registers the control with the container so the container disposes it along with its
        ' other components.
        objContainer.Add(Me)
    End Sub

    Public Sub AddButton(ByVal objButton As cSlidingButton)
        m_arrButtons.Add(objButton)
        Invalidate()
    End Sub

    ''' <summary>The width that shows every button with the gaps between them.</summary>
    Public ReadOnly Property MaxControlWidth As Integer
        Get
            ' With 3 buttons the width is 4 + 3 * (110 + 4) = 346: a leading gap, then each button
            ' followed by its own gap.
            Return BUTTON_GAP + m_arrButtons.Count * (BUTTON_WIDTH + BUTTON_GAP)
        End Get
    End Property

    Private Function ButtonRect(ByVal iIndex As Integer) As Rectangle
        ' Button i starts at 4 + i * 114, so i = 2 starts at x = 232. Its height is the client
        ' height less a gap above and below, kept at least 1 so a very short control still yields
        ' a usable rectangle.
        Return New Rectangle(BUTTON_GAP + iIndex * (BUTTON_WIDTH + BUTTON_GAP), BUTTON_GAP, BUTTON_WIDTH, Math.Max(1, Me.ClientSize.Height - 2 * BUTTON_GAP))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            For iIndex As Integer = 0 To m_arrButtons.Count - 1
                Dim objRect As Rectangle = ButtonRect(iIndex)
                Using objBrush As New SolidBrush(If(m_arrButtons(iIndex).m_bHilight, SystemColors.Highlight, SystemColors.Control)),
                      objText As New SolidBrush(If(m_arrButtons(iIndex).m_bHilight, SystemColors.HighlightText, SystemColors.ControlText))
                    FillRoundedRectangle(objBrush, 5, objRect, e.Graphics)
                    e.Graphics.DrawString(m_arrButtons(iIndex).m_szKeyText, Me.Font, objText, objRect, objFormat)
                End Using
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' A click in a gap or beyond the last button matches no rectangle, so no highlight changes
        ' and no event is raised.
        For iIndex As Integer = 0 To m_arrButtons.Count - 1
            If ButtonRect(iIndex).Contains(e.Location) Then
                ' Every highlight is cleared first, so exactly one button ends up highlighted
                ' after a hit.
                For Each objButton As cSlidingButton In m_arrButtons
                    objButton.m_bHilight = False
                Next
                m_arrButtons(iIndex).m_bHilight = True
                Invalidate()
                RaiseEvent OnButtonClick(Me, New SlidingButtonEventArgs With {.Button = m_arrButtons(iIndex)})
                ' Button rectangles never overlap, so the first hit is the only one.
                Exit For
            End If
        Next
    End Sub
End Class
