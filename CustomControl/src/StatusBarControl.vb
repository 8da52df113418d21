''' <summary>
''' A bar of panes side by side in the order they were added, each with its picture (which may
''' flash), its text (or the alternative text while one is set), or while it has neither its state
''' text. Holding a pane down for a second raises LongPaneClick with it.
''' </summary>
Public Class StatusBarControl
    Inherits cBufferedControl
    ''' <summary>
    ''' Keys the bar's panes. eSignOn is given eAll's value, so both names select the same pane, and
    ''' the members after it count on from there: ePrinterError = 0, eAll = eSignOn = 1, eNoComms =
    ''' 2.
    ''' </summary>
    Public Enum eStatusTypes
        ePrinterError
        eAll
        eSignOn = eAll
        eNoComms
        eSystemTime
        eConnectionStatus
        eConnectionInfo
        eLeftCustomable
        eRightCustomable
        eLeftCustomable2
        eCashManagement
        eBatteryStatus
        eSmallLogo
        eGprsStatus
        eValueString1
        eNoCommsImage
        eAirTime
        eConnectionType
        eCurrentOperator
        eWIFI
        eBattery
        NormalText
        eInternetComms
        eCommsImage
        eFullScreenCommsImage
        ePalmSearch
        ePrinter1
        ePrinter2
        eUSBAlert
        ePrinter3
        eLogo
        eIPAddress
        stMode
        stNumTrans
        stClerk
        stTable
        stFloatTotal
        stTransCount
        stCovers
        stSpare
        stBatteryPercentText
        stBatteryLevel
        stDate
        stTime
        stPrinterStatus
        stShift
        stTerminal
        stDrawer
    End Enum

    Public Class StatusBarControlEventArgs
        Inherits EventArgs
        Public Property Item As StatusBarControlItem
    End Class

    Public Event LongPaneClick(ByVal sender As Object, ByVal e As StatusBarControlEventArgs)

    Public Property BackPaneColor1 As Color
    Public Property BackPaneColor2 As Color
    ''' <summary>
    ''' Only a Boolean True here silences the long-press click in m_objLongPressTimer_Tick; Nothing
    ''' or a value of any other type leaves the click on.
    ''' </summary>
    Public Property BeepDisabled As Object
    Public Property ShortDate As Boolean
    Public Property StatusTheme As Object
    Public Property WinDblBuffer As Boolean
    ''' <summary>
    ''' Holds one pane per type; AddItem with a type already present replaces that pane.
    ''' </summary>
    Private m_objItems As New Dictionary(Of eStatusTypes, StatusBarControlItem)

    Public Sub AddItem(ByVal eType As eStatusTypes, ByVal objItem As StatusBarControlItem)
        ' Stamps the type onto the pane so a LongPaneClick handler can tell which pane was held
        ' from the item alone.
        objItem.StatusType = eType
        m_objItems(eType) = objItem
        SafeInvalidate()
    End Sub

    Public Function HasItem(ByVal eType As eStatusTypes) As Boolean
        Return m_objItems.ContainsKey(eType)
    End Function

    ''' <summary>The pane of the given type, or Nothing when the bar has none.</summary>
    Public Function Item(ByVal eType As eStatusTypes) As StatusBarControlItem
        Dim objItem As StatusBarControlItem = Nothing
        m_objItems.TryGetValue(eType, objItem)
        Return objItem
    End Function

    Public Sub SetPosition(ByVal eType As eStatusTypes, ByVal iPosition As Integer)
        ' In a single-line If every statement after Then, colons included, is conditional, so a
        ' type the bar lacks is neither changed nor redrawn. The setters below follow the same
        ' pattern.
        If HasItem(eType) Then m_objItems(eType).Position = iPosition : SafeInvalidate()
    End Sub

    Public Sub SetItemWidth(ByVal eType As eStatusTypes, ByVal iWidth As Integer)
        If HasItem(eType) Then m_objItems(eType).Width = iWidth : SafeInvalidate()
    End Sub

    Public Sub SetPaneText(ByVal eType As eStatusTypes, ByVal szText As String)
        If HasItem(eType) Then m_objItems(eType).Text = szText : SafeInvalidate()
    End Sub

    Public Sub SetAltPaneText(ByVal eType As eStatusTypes, ByVal szText As String)
        If HasItem(eType) Then m_objItems(eType).AltText = szText : SafeInvalidate()
    End Sub

    Public Sub SetPaneBitMap(ByVal eType As eStatusTypes, ByVal objImage As Image)
        If HasItem(eType) Then m_objItems(eType).Image = objImage : SafeInvalidate()
    End Sub

    Public Sub SetFlashImage(ByVal eType As eStatusTypes, ByVal bFlash As Boolean)
        If HasItem(eType) Then m_objItems(eType).FlashImage = bFlash : SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    ''' <summary>
    ''' Flashing pictures are drawn only while this is True; m_objFlashTimer inverts it every 500
    ''' ms.
    ''' </summary>
    Private m_bFlashOn As Boolean = True
    ''' <summary>
    ''' The pane under the current press, from mouse down to mouse up; the long-press tick reads it.
    ''' </summary>
    Private m_objPressed As StatusBarControlItem
    Private WithEvents m_objFlashTimer As New Timer With {.Interval = 500}
    Private WithEvents m_objLongPressTimer As New Timer With {.Interval = 1000}

    ''' <summary>Each pane with its rectangle: from the left in order, or at its position when it has one.</summary>
    Private Function PaneRects() As List(Of KeyValuePair(Of StatusBarControlItem, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of StatusBarControlItem, Rectangle))
        Dim iLeft As Integer = 0
        For Each objItem As StatusBarControlItem In m_objItems.Values
            ' A pane with Position >= 0 jumps to that x, and later panes at -1 follow on from it.
            ' For example, widths 100, 80 and 50 with positions -1, -1 and 300 give x ranges
            ' 0-100, 100-180 and 300-350. A negative width counts as 0.
            If objItem.Position >= 0 Then iLeft = objItem.Position
            arrRects.Add(New KeyValuePair(Of StatusBarControlItem, Rectangle)(objItem, New Rectangle(iLeft, 0, Math.Max(0, objItem.Width), Me.ClientSize.Height)))
            iLeft += Math.Max(0, objItem.Width)
        Next
        Return arrRects
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        Dim objBack1 As Color = If(BackPaneColor1.IsEmpty, SystemColors.Control, BackPaneColor1)
        Dim objBack2 As Color = If(BackPaneColor2.IsEmpty, objBack1, BackPaneColor2)
        ' The brush rectangle is kept at least 1 x 1 because a gradient brush cannot be built on
        ' an empty rectangle, which a collapsed control would otherwise give.
        Using objBrush As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, Math.Max(1, Me.ClientSize.Width), Math.Max(1, Me.ClientSize.Height)), objBack1, objBack2, Drawing2D.LinearGradientMode.Vertical)
            g.FillRectangle(objBrush, Me.ClientRectangle)
        End Using
        Dim bFlash As Boolean = False
        Using objText As New SolidBrush(Me.ForeColor), objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            For Each objPair As KeyValuePair(Of StatusBarControlItem, Rectangle) In PaneRects()
                Dim objItem As StatusBarControlItem = objPair.Key
                Dim objRect As Rectangle = objPair.Value
                ' A zero-width pane is skipped entirely, so its picture cannot keep the flash
                ' timer running either.
                If objRect.Width = 0 Then Continue For
                If objItem.Border > 0 Then
                    Using objPen As New Pen(OpacityMix(objBack1, Color.Black, 40), objItem.Border)
                        ' A pen strokes centred on its line, so the rectangle is moved in by half
                        ' the border. A border of 4 draws from Left + 2 with Width - 4, keeping
                        ' the whole stroke inside the pane.
                        g.DrawRectangle(objPen, objRect.Left + objItem.Border \ 2, objRect.Top + objItem.Border \ 2, objRect.Width - objItem.Border, objRect.Height - objItem.Border)
                    End Using
                End If
                ' Records whether any drawn pane has a flashing picture; the flash timer is left
                ' running only in that case.
                bFlash = bFlash OrElse (objItem.FlashImage AndAlso objItem.Image IsNot Nothing)
                If objItem.Image IsNot Nothing AndAlso (m_bFlashOn OrElse Not objItem.FlashImage) Then
                    ' The picture box is square when the pane is wider than it is tall. A 120 x 24
                    ' pane gets a 20 x 20 box at Left + 2, so the text drawn over the pane can
                    ' still be read beside it.
                    DrawImageScale(objItem.Image, New Rectangle(objRect.Left + 2, objRect.Top + 2, Math.Max(1, Math.Min(objRect.Width, objRect.Height) - 4), Math.Max(1, objRect.Height - 4)), g)
                End If
                Dim objFont As Font = cFonts.SharedFont(If(String.IsNullOrEmpty(objItem.FontName), Me.Font.Name, objItem.FontName), If(objItem.FontSize > 0, objItem.FontSize, Me.Font.Size), Me.Font.Style)
                objFormat.Alignment = objItem.TextAlign
                ' A non-empty AltText overrides Text; clearing AltText brings Text back.
                Dim szText As String = If(String.IsNullOrEmpty(objItem.AltText), objItem.Text, objItem.AltText)
                g.DrawString(szText, objFont, objText, objRect, objFormat)
                ' State text appears only when neither text is set, and it is placed by its own
                ' alignment.
                If String.IsNullOrEmpty(szText) AndAlso Not String.IsNullOrEmpty(objItem.StateText) Then
                    objFormat.Alignment = objItem.StateAlign
                    g.DrawString(objItem.StateText, objFont, objText, objRect, objFormat)
                End If
            Next
        End Using
        ' The timer is started or stopped after every paint, so flashing ends by itself once no
        ' drawn pane has a flashing picture.
        If bFlash <> m_objFlashTimer.Enabled Then m_objFlashTimer.Enabled = bFlash
    End Sub

    Private Sub m_objFlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objFlashTimer.Tick
        m_bFlashOn = Not m_bFlashOn
        SafeInvalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        m_objPressed = Nothing
        For Each objPair As KeyValuePair(Of StatusBarControlItem, Rectangle) In PaneRects()
            ' The loop does not stop at the first hit, so where positioned panes overlap, the last
            ' one in the dictionary wins.
            If objPair.Value.Contains(e.Location) Then m_objPressed = objPair.Key
        Next
        ' The long-press timer runs only when the press landed on a pane.
        m_objLongPressTimer.Enabled = m_objPressed IsNot Nothing
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Releasing before the second is up stops the timer, so no long press is raised.
        m_objLongPressTimer.Stop()
        m_objPressed = Nothing
    End Sub

    ''' <summary>The pane pressed is still held after a second: a long press.</summary>
    Private Sub m_objLongPressTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objLongPressTimer.Tick
        ' Stopping first means one hold raises LongPaneClick only once, however long it lasts.
        m_objLongPressTimer.Stop()
        If m_objPressed Is Nothing Then Exit Sub
        If Not (TypeOf BeepDisabled Is Boolean AndAlso CBool(BeepDisabled)) Then Sounds.KeyClick()
        RaiseEvent LongPaneClick(Me, New StatusBarControlEventArgs With {.Item = m_objPressed})
    End Sub
End Class
