''' <summary>
''' A row of buttons of which one is selected: the selected one in OnColour, the rest in
''' OffColour, each with its picture and description. A press selects that button and raises
''' OnButtonSelect with it.
''' </summary>
Public Class ButtonToggleControl
    Inherits cBufferedControl
    ''' <summary>
    ''' Carries the button that was pressed; OnMouseClick raises OnButtonSelect with one of these.
    ''' </summary>
    Public Class ButtonToggleEventArgs
        Inherits EventArgs
        Public Property Button As cButtonToggleItem
    End Class

    ''' <summary>
    ''' One button of the row. DrawControl colours it by m_bSelected, draws m_objImage when it is an
    ''' Image, and writes m_szDescription.
    ''' </summary>
    Public Class cButtonToggleItem
        Public m_bSelected As Boolean
        Public m_eImagePos As Object
        Public m_iButton As Integer
        Public m_objImage As Object
        Public m_objItemData As Object
        Public m_szDescription As String
    End Class

    Public Event OnButtonSelect(ByVal sender As Object, ByVal e As ButtonToggleEventArgs)

    Public Property Cols As Integer
    Public Property FontName As String
    Public Property FontSize As Single
    Public Property FontStyle As FontStyle
    Public Property OffColour As Color
    Public Property OnColour As Color
    Public Property Theme As fsButton.Themes
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lets a designer container hold and dispose the control.
    ''' </summary>
    Public Sub New(ByVal objContainer As System.ComponentModel.IContainer)
        Me.New()
        objContainer.Add(Me)
    End Sub

    ''' <summary>
    ''' A button's place in this list is its place in the row: item i is drawn and hit-tested in
    ''' ButtonRect(i).
    ''' </summary>
    Private m_arrButtons As New List(Of cButtonToggleItem)

    ''' <summary>Adds a button; one given no number is numbered by its place (1 = the first added).</summary>
    Public Sub AddButton(ByVal objItem As cButtonToggleItem)
        ' A button added with number 0 is given its place, so the third one added becomes 3.
        ' Button(n) looks up by place, not by m_iButton.
        If objItem.m_iButton = 0 Then objItem.m_iButton = m_arrButtons.Count + 1
        m_arrButtons.Add(objItem)
        ' Only the new item's own flag is read here. Drawing goes by each item's m_bSelected, not
        ' by SelectedItem.
        If objItem.m_bSelected Then SelectedItem = objItem
        Me.Invalidate()
    End Sub

    Public Sub ClearButtons()
        m_arrButtons.Clear()
        SelectedItem = Nothing
        Me.Invalidate()
    End Sub

    ''' <summary>Button iButton (1 = the first added).</summary>
    Public Function Button(ByVal iButton As Integer) As cButtonToggleItem
        ' Out-of-range numbers such as 0 or Count + 1 give Nothing rather than an exception.
        If iButton < 1 OrElse iButton > m_arrButtons.Count Then Return Nothing
        Return m_arrButtons(iButton - 1)
    End Function

    ''' <summary>
    ''' Set by AddButton, ClearButtons and OnMouseClick. Only OnMouseClick also clears the other
    ''' items' flags.
    ''' </summary>
    Public Property SelectedItem As cButtonToggleItem

    ''' <summary>The buttons share the width, side by side.</summary>
    Private Function ButtonRect(ByVal iIndex As Integer) As Rectangle
        ' The width is shared by integer division; with no buttons the divisor is 1. For example,
        ' width 301 with 3 buttons gives 100 each, so button 1 is at x 102 with width 96 and the
        ' last pixel is unused.
        Dim iWidth As Integer = Me.ClientSize.Width \ Math.Max(1, m_arrButtons.Count)
        Return New Rectangle(iIndex * iWidth + 2, 2, Math.Max(1, iWidth - 4), Math.Max(1, Me.ClientSize.Height - 4))
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        ' A fully transparent BackColor is painted as the parent's colour, or the system control
        ' colour when there is no parent.
        g.Clear(If(Me.BackColor.A = 0, If(Me.Parent Is Nothing, SystemColors.Control, Me.Parent.BackColor), Me.BackColor))
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' With no FontName the control's own Font is used; a FontSize of 0 or less falls back to
        ' the control's font size.
        Dim objFont As Font = If(String.IsNullOrEmpty(FontName), Me.Font, cFonts.SharedFont(FontName, If(FontSize > 0, FontSize, Me.Font.Size), FontStyle))
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}, objText As New SolidBrush(Me.ForeColor)
            For iIndex As Integer = 0 To m_arrButtons.Count - 1
                Dim objItem As cButtonToggleItem = m_arrButtons(iIndex)
                Dim objRect As Rectangle = ButtonRect(iIndex)
                ' Colours left empty fall back to the system highlight for the selected button and
                ' the system control colour for the others.
                Dim objColour As Color = If(objItem.m_bSelected, If(OnColour.IsEmpty, SystemColors.Highlight, OnColour), If(OffColour.IsEmpty, SystemColors.Control, OffColour))
                ' A selected button stands out even where both colours are the same.
                If objItem.m_bSelected AndAlso OnColour = OffColour Then objColour = OpacityMix(objColour, Color.White, 35)
                Using objBrush As New SolidBrush(objColour)
                    FillRoundedRectangle(objBrush, 6, objRect, g)
                End Using
                Dim objImage As Image = TryCast(objItem.m_objImage, Image)
                If objImage IsNot Nothing Then
                    ' The image is a square inset 4 pixels. At height 40 it is 32 by 32, and the
                    ' text then starts 40 pixels in from the button's left.
                    Dim iSize As Integer = objRect.Height - 8
                    DrawImageScale(objImage, New Rectangle(objRect.Left + 4, objRect.Top + 4, iSize, iSize), g)
                    objRect = New Rectangle(objRect.Left + iSize + 8, objRect.Top, Math.Max(1, objRect.Width - iSize - 8), objRect.Height)
                End If
                g.DrawString(objItem.m_szDescription, objFont, objText, objRect, objFormat)
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        For iIndex As Integer = 0 To m_arrButtons.Count - 1
            ' The same ButtonRect is used as in drawing, so a click in the 2-pixel gaps between
            ' buttons selects nothing.
            If ButtonRect(iIndex).Contains(e.Location) Then
                ' Every flag is cleared first so that only the pressed button draws as selected.
                ' Pressing the selected button again still raises the event.
                For Each objItem As cButtonToggleItem In m_arrButtons
                    objItem.m_bSelected = False
                Next
                SelectedItem = m_arrButtons(iIndex)
                SelectedItem.m_bSelected = True
                Invalidate()
                RaiseEvent OnButtonSelect(Me, New ButtonToggleEventArgs With {.Button = SelectedItem})
                Exit Sub
            End If
        Next
    End Sub
End Class
