''' <summary>
''' A month of days with a count on each day that has one (addCount), and under it the
''' appointments of the selected day (AddApointMent), DetailRows of them at a time. Picking a day
''' raises OnChangeDay; picking an appointment selects it and a double click raises
''' OnDoubleClickApointMent. The arrows in the title move a month back or on.
''' </summary>
Public Class CalendarControl
    Inherits UserControl
    ''' <summary>
    ''' Passed with OnDoubleClickApointMent; ApointMent is the cApointMent double-clicked.
    ''' </summary>
    Public Class CalanderApointMentEventArgs
        Inherits EventArgs
        Public Property ApointMent As Object
    End Class

    ''' <summary>
    ''' Passed with OnChangeDay; DateSelected has no time part.
    ''' </summary>
    Public Class CalanderControlEventArgs
        Inherits EventArgs
        Public Property DateSelected As Date
    End Class

    ''' <summary>One appointment of the selected day: the text shown and what it stands for.</summary>
    Public Class cApointMent
        Public Property Text As String
        Public Property ItemData As Object
    End Class

    Public Event OnChangeDay(ByVal sender As Object, ByVal e As CalanderControlEventArgs)
    Public Event OnDoubleClickApointMent(ByVal sender As Object, ByVal e As CalanderApointMentEventArgs)

    ''' <summary>
    ''' When set, SelectDay skips Sounds.KeyClick.
    ''' </summary>
    Public Property BeepDisabled As Boolean
    ''' <summary>
    ''' Number of appointment rows drawn and clickable; it also sets RowHeight, since the height is
    ''' split into 8 + DetailRows rows.
    ''' </summary>
    Public Property DetailRows As Integer = 6
    Public Property ThemeColor As Color = Color.LightGray
    ''' <summary>
    ''' Always a date with no time part, because both setters strip it; its month is the month
    ''' shown.
    ''' </summary>
    Private m_dtSelected As Date = Date.Today
    ''' <summary>
    ''' Keyed by date only, so every count added for the same day sums into one entry.
    ''' </summary>
    Private m_objCounts As New Dictionary(Of Date, Integer)
    Private m_arrApointMents As New List(Of cApointMent)
    ''' <summary>
    ''' Index into m_arrApointMents of the picked row; -1 means none.
    ''' </summary>
    Private m_iSelectedApointMent As Integer = -1

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' Setting this repaints but neither raises OnChangeDay nor clears the picked appointment,
    ''' unlike a click that goes through SelectDay.
    ''' </summary>
    Public Property SelectedDate As Date
        Get
            Return m_dtSelected
        End Get
        Set(ByVal dtValue As Date)
            m_dtSelected = dtValue.Date
            Invalidate()
        End Set
    End Property

    ''' <summary>The appointment picked in the day's list, or Nothing.</summary>
    Public ReadOnly Property SelectedApointment As cApointMent
        Get
            If m_iSelectedApointMent < 0 OrElse m_iSelectedApointMent >= m_arrApointMents.Count Then Return Nothing
            Return m_arrApointMents(m_iSelectedApointMent)
        End Get
    End Property

    ''' <summary>Adds iCount to the count shown on the day of dtDate.</summary>
    Public Sub addCount(ByVal dtDate As Date, ByVal iCount As Integer)
        ' A day with no entry starts from 0. Counts may be negative, and a total of 0 is not shown
        ' on the day.
        Dim iNow As Integer = 0
        m_objCounts.TryGetValue(dtDate.Date, iNow)
        m_objCounts(dtDate.Date) = iNow + iCount
        Invalidate()
    End Sub

    ''' <summary>
    ''' Appended in order; only the first DetailRows are drawn or can be picked.
    ''' </summary>
    Public Sub AddApointMent(ByVal szText As String, ByVal objItemData As Object)
        m_arrApointMents.Add(New cApointMent With {.Text = szText, .ItemData = objItemData})
        Invalidate()
    End Sub

    Public Sub ClearAppointments()
        m_arrApointMents.Clear()
        m_iSelectedApointMent = -1
        Invalidate()
    End Sub

    Private ReadOnly Property RowHeight As Integer
        Get
            ' Rows are the title, the day names, six weeks, then DetailRows. With height 420 and 6
            ' rows this gives 420 \ 14 = 30.
            Return Math.Max(1, Me.ClientSize.Height \ (8 + Math.Max(0, DetailRows)))
        End Get
    End Property

    Private ReadOnly Property FirstShownDay As Date
        Get
            Dim dtFirst As New Date(m_dtSelected.Year, m_dtSelected.Month, 1)
            ' Steps back to the Sunday on or before the 1st (Sunday is 0). A month starting on a
            ' Wednesday (3) begins the grid 3 days earlier.
            Return dtFirst.AddDays(-CInt(dtFirst.DayOfWeek))
        End Get
    End Property

    Private Function DayRect(ByVal iIndex As Integer) As Rectangle
        Dim iWidth As Integer = Me.ClientSize.Width \ 7
        ' Cells run seven to a row, starting below the title and day-name rows. Index 9 is column
        ' 2 of week row 1, so y = 3 * RowHeight.
        Return New Rectangle((iIndex Mod 7) * iWidth, (2 + iIndex \ 7) * RowHeight, iWidth - 1, RowHeight - 1)
    End Function

    Private Function ApointMentRect(ByVal iRow As Integer) As Rectangle
        ' The appointment rows start at row 8, just below the six week rows.
        Return New Rectangle(0, (8 + iRow) * RowHeight, Me.ClientSize.Width - 1, RowHeight - 1)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim iWidth As Integer = Me.ClientSize.Width \ 7
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              objTheme As New SolidBrush(ThemeColor), objText As New SolidBrush(Me.ForeColor)
            Dim objTitle As New Rectangle(0, 0, Me.ClientSize.Width - 1, RowHeight - 1)
            g.FillRectangle(objTheme, objTitle)
            ' The arrows take the first and last seventh of the title. OnMouseClick uses the same
            ' widths to find them.
            g.DrawString("<", Me.Font, objText, New Rectangle(0, 0, iWidth, RowHeight), objFormat)
            g.DrawString(">", Me.Font, objText, New Rectangle(Me.ClientSize.Width - iWidth, 0, iWidth, RowHeight), objFormat)
            g.DrawString(m_dtSelected.ToString("MMMM yyyy"), Me.Font, objText, objTitle, objFormat)
            For iDay As Integer = 0 To 6
                ' Index 0 is Sunday, which matches the grid starting on a Sunday.
                g.DrawString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames(iDay), Me.Font, objText,
                             New Rectangle(iDay * iWidth, RowHeight, iWidth, RowHeight), objFormat)
            Next
            ' 42 cells, six weeks, hold any month however its first day falls.
            For iIndex As Integer = 0 To 41
                Dim dtDay As Date = FirstShownDay.AddDays(iIndex)
                Dim objRect As Rectangle = DayRect(iIndex)
                ' A plain equality works because both dates carry no time part.
                If dtDay = m_dtSelected Then g.FillRectangle(objTheme, objRect)
                g.DrawRectangle(Pens.Gray, objRect)
                ' Days from the neighbouring months are drawn grey.
                Using objBrush As New SolidBrush(If(dtDay.Month = m_dtSelected.Month, Me.ForeColor, Color.Gray))
                    Dim szText As String = dtDay.Day.ToString()
                    Dim iCount As Integer = 0
                    If m_objCounts.TryGetValue(dtDay, iCount) AndAlso iCount <> 0 Then szText &= " (" & iCount & ")"
                    g.DrawString(szText, Me.Font, objBrush, objRect, objFormat)
                End Using
            Next
            objFormat.Alignment = StringAlignment.Near
            For iRow As Integer = 0 To Math.Min(DetailRows, m_arrApointMents.Count) - 1
                Dim objRect As Rectangle = ApointMentRect(iRow)
                ' A pick beyond the shown rows is never highlighted.
                If iRow = m_iSelectedApointMent Then g.FillRectangle(objTheme, objRect)
                g.DrawRectangle(Pens.Gray, objRect)
                g.DrawString(m_arrApointMents(iRow).Text, Me.Font, objText, objRect, objFormat)
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Dim iWidth As Integer = Me.ClientSize.Width \ 7
        ' Clicks in the title between the arrows do nothing. AddMonths clamps the day, so 31
        ' January moves to the last day of February.
        If e.Y < RowHeight Then
            If e.X < iWidth Then SelectDay(m_dtSelected.AddMonths(-1))
            If e.X >= Me.ClientSize.Width - iWidth Then SelectDay(m_dtSelected.AddMonths(1))
            Exit Sub
        End If
        For iIndex As Integer = 0 To 41
            If DayRect(iIndex).Contains(e.Location) Then
                ' Picking a grey day of another month moves the view to that month.
                SelectDay(FirstShownDay.AddDays(iIndex))
                Exit Sub
            End If
        Next
        ' Reached only when no day cell was hit; rows are list indexes from 0.
        Dim iRow As Integer = HitApointMent(e.Location)
        If iRow >= 0 Then
            m_iSelectedApointMent = iRow
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        ' A double click on a day cell finds no row here and raises nothing.
        Dim iRow As Integer = HitApointMent(e.Location)
        If iRow >= 0 Then
            m_iSelectedApointMent = iRow
            RaiseEvent OnDoubleClickApointMent(Me, New CalanderApointMentEventArgs With {.ApointMent = m_arrApointMents(iRow)})
        End If
    End Sub

    Private Function HitApointMent(ByVal objPoint As Point) As Integer
        For iRow As Integer = 0 To Math.Min(DetailRows, m_arrApointMents.Count) - 1
            If ApointMentRect(iRow).Contains(objPoint) Then Return iRow
        Next
        Return -1
    End Function

    Private Sub SelectDay(ByVal dtDay As Date)
        If Not BeepDisabled Then Sounds.KeyClick()
        ' The appointment list itself is kept; only the pick is cleared, because its index
        ' belonged to the old day.
        m_dtSelected = dtDay.Date
        m_iSelectedApointMent = -1
        Invalidate()
        RaiseEvent OnChangeDay(Me, New CalanderControlEventArgs With {.DateSelected = m_dtSelected})
    End Sub
End Class
