''' <summary>
''' Shows a scrollable report built from lines appended with AddLine, AddHeading, AddUnderLine and
''' AddImage, laid out through columns that ColInfo sets by 1-based number. Any change to lines,
''' columns or size sets m_bPageDirty, and the next paint runs DrawPage, which renders every line
''' once into the m_objPage bitmap. Painting then only copies that bitmap, shifted by the scroll
''' position, and adds the optional page keys on the right. A click on those keys either raises page
''' events for the host or scrolls about one screen. Heading lines and detail lines are counted and
''' fetched as two separately numbered sets.
''' </summary>
Public Class ReportView
    Inherits UserControl
    Public Event OnPageDownPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnPageUpPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Shadows Event OnScroll(ByVal sender As Object, ByVal e As EventArgs)

    Public Property BeepDisabled As Boolean
    Public Property BlockSelectMode As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property DefaultTextColor As Object
    Public Property PageKeysTriggerEvents As Boolean
    Public Property ReportVisible As Boolean
    Public Property ShowScrollKeys As Boolean
    ''' <summary>
    ''' A SortedDictionary keyed by 1-based column number; a number with no entry falls back to a
    ''' default column when laid out.
    ''' </summary>
    Private m_objCols As New SortedDictionary(Of Integer, ReportViewCol)
    Private m_arrLines As New List(Of ReportViewLine)

    ''' <summary>Sets column iCol (1 = the first).</summary>
    Public Sub ColInfo(ByVal iCol As Integer, ByVal objCol As ReportViewCol)
        ' Setting a column number that already exists replaces its definition.
        m_objCols(iCol) = objCol
        m_bPageDirty = True
    End Sub

    Public Sub ClearCols()
        m_objCols.Clear()
        m_bPageDirty = True
    End Sub

    Public ReadOnly Property ViewWidth As Single
        Get
            ' The client width less 2, never below 0.
            Return Math.Max(0, Me.ClientSize.Width - 2)
        End Get
    End Property

    ''' <summary>The width the text takes in the report font (fFontSize -1 = the control's font size).</summary>
    Public Function GetCharWidth(ByVal szText As String, Optional ByVal fFontSize As Single = -1, Optional ByVal objFontStyle As FontStyle = FontStyle.Regular) As Single
        ' The text is measured on a new Graphics each call; Nothing is measured as an empty
        ' string.
        Dim objFont As Font = cFonts.SharedFont(Me.Font.Name, If(fFontSize <= 0, Me.Font.Size, fFontSize), objFontStyle)
        Using objGraphics As Graphics = Me.CreateGraphics()
            Return objGraphics.MeasureString(If(szText, String.Empty), objFont).Width
        End Using
    End Function

    Private Shared Function ToColumns(ByVal objCols As Object) As String()
        ' A string array is returned as it is, other collections are converted item by item with
        ' Nothing becoming "", and anything else, including a single string (which is not an
        ' ICollection), becomes one column.
        If objCols Is Nothing Then Return New String() {}
        If TypeOf objCols Is String() Then Return CType(objCols, String())
        If TypeOf objCols Is ICollection Then
            Dim arrText As New List(Of String)
            For Each objText As Object In CType(objCols, ICollection)
                arrText.Add(If(objText Is Nothing, String.Empty, objText.ToString()))
            Next
            Return arrText.ToArray()
        End If
        Return New String() {objCols.ToString()}
    End Function

    Private Function Add(ByVal objLine As ReportViewLine) As Long
        m_arrLines.Add(objLine)
        m_bPageDirty = True
        SafeInvalidate()
        ' The new count is the 1-based number of the line just added, the same numbering SetImage
        ' uses.
        Return m_arrLines.Count
    End Function

    ''' <summary>Adds a line of column texts (a string, an array or a list); returns its line number.</summary>
    Public Function AddLine(ByVal objCols As Object, Optional ByVal szFontName As String = "", Optional ByVal fFontSize As Single = -1,
                            Optional ByVal eStyle As FontStyle = FontStyle.Regular, Optional ByVal objColour As Color = Nothing,
                            Optional ByVal eType As ReportViewLine.enumPrinterLineTypes = ReportViewLine.enumPrinterLineTypes.eNormal,
                            Optional ByVal bWrap As Boolean = False) As Long
        ' Passing Nothing for the alignments makes every column use its own alignment.
        Return AddLine(objCols, Nothing, szFontName, fFontSize, eStyle, objColour, eType, bWrap)
    End Function

    Public Function AddLine(ByVal objCols As Object, ByVal eType As ReportViewLine.enumPrinterLineTypes) As Long
        Return AddLine(objCols, Nothing, String.Empty, -1, FontStyle.Regular, Nothing, eType, False)
    End Function

    Public Function AddLine(ByVal objCols As Object, ByVal szFontName As String, ByVal fFontSize As Single, ByVal eStyle As FontStyle,
                            ByVal eType As ReportViewLine.enumPrinterLineTypes) As Long
        Return AddLine(objCols, Nothing, szFontName, fFontSize, eStyle, Nothing, eType, False)
    End Function

    Public Function AddLine(ByVal objCols As Object, ByVal arrAlign As StringAlignment(), ByVal szFontName As String, ByVal fFontSize As Single,
                            ByVal eStyle As FontStyle, Optional ByVal objColour As Color = Nothing,
                            Optional ByVal eType As ReportViewLine.enumPrinterLineTypes = ReportViewLine.enumPrinterLineTypes.eNormal,
                            Optional ByVal bWrap As Boolean = False) As Long
        Dim objLine As New ReportViewLine
        objLine.Columns = ToColumns(objCols)
        ' This array may be shorter than Columns; DrawPage falls back to the column's alignment
        ' for the rest.
        objLine.Alignments = arrAlign
        ' An empty name means the column's font, or the control's, is used.
        objLine.FontName = If(szFontName, String.Empty)
        objLine.FontSize = fFontSize
        objLine.FontStyle = eStyle
        ' Color Nothing is Color.Empty, which lets the column colour or the default text colour
        ' apply.
        objLine.Colour = objColour
        objLine.PrinterLineType = eType
        Return Add(objLine)
    End Function

    Public Function AddHeading(ByVal szText As String, ByVal szFontName As String) As Long
        Dim objLine As New ReportViewLine
        objLine.Columns = New String() {szText}
        objLine.FontName = If(szFontName, String.Empty)
        objLine.FontStyle = FontStyle.Bold
        objLine.IsHeading = True
        Return Add(objLine)
    End Function

    ''' <summary>Adds a line that underlines the columns objCols marks.</summary>
    Public Function AddUnderLine(ByVal objCols As Object, ByVal szFontName As String, ByVal fFontSize As Single, ByVal eStyle As FontStyle,
                                 ByVal bWrap As Boolean) As Long
        Dim objLine As New ReportViewLine
        ' DrawPage only checks that Underline is set and draws one grey rule across the page width
        ' at mid-height.
        objLine.Underline = objCols
        objLine.FontName = If(szFontName, String.Empty)
        objLine.FontSize = fFontSize
        objLine.FontStyle = eStyle
        Return Add(objLine)
    End Function

    Public Function AddImage(ByVal objImage As Image, ByVal iCol As Integer, ByVal objRect As Rectangle) As Long
        Dim objLine As New ReportViewLine
        objLine.Image = objImage
        objLine.ImageCol = iCol
        ' A non-empty ImageRect makes the line at least that tall, and its X and Y are offsets
        ' from the cell's left and the line's top.
        objLine.ImageRect = objRect
        Return Add(objLine)
    End Function

    ''' <summary>Puts an image in column iCol of line lLine (1 = the first line).</summary>
    Public Sub SetImage(ByVal lLine As Long, ByVal iCol As Integer, ByVal objImage As Image)
        ' Line numbers outside 1 to Lines are ignored.
        If lLine < 1 OrElse lLine > m_arrLines.Count Then Exit Sub
        m_arrLines(CInt(lLine) - 1).Image = objImage
        m_arrLines(CInt(lLine) - 1).ImageCol = iCol
        m_bPageDirty = True
        SafeInvalidate()
    End Sub

    Public Sub ClearReport()
        m_arrLines.Clear()
        m_bPageDirty = True
        SafeInvalidate()
    End Sub

    Public ReadOnly Property Lines As Integer
        Get
            Return m_arrLines.Count
        End Get
    End Property

    Private Function LinesOf(ByVal bHeading As Boolean) As List(Of ReportViewLine)
        ' A new filtered list is built on every call, so each heading or detail lookup scans all
        ' lines.
        Return m_arrLines.FindAll(Function(objLine) objLine.IsHeading = bHeading)
    End Function

    Public ReadOnly Property HeadingLines As Integer
        Get
            Return LinesOf(True).Count
        End Get
    End Property

    Public ReadOnly Property DetailLines As Integer
        Get
            Return LinesOf(False).Count
        End Get
    End Property

    Private Function CellsOf(ByVal objLine As ReportViewLine) As ReportViewColData()
        Dim arrCells As New List(Of ReportViewColData)
        For iLoop As Integer = 0 To objLine.Columns.Length - 1
            Dim objCol As ReportViewCol = Nothing
            ' Here an unset column gets Left -1 and the whole ViewWidth, while DrawPage divides
            ' the width among a line's columns instead.
            If Not m_objCols.TryGetValue(iLoop + 1, objCol) Then objCol = New ReportViewCol(-1, ViewWidth)
            arrCells.Add(New ReportViewColData(objLine.Columns(iLoop), objCol))
        Next
        Return arrCells.ToArray()
    End Function

    ''' <summary>The cells of heading line iLine (1 = the first heading).</summary>
    Public Function GetHeadings(ByVal iLine As Integer) As ReportViewColData()
        ' An iLine outside the headings throws from the list's indexer.
        Return CellsOf(LinesOf(True)(iLine - 1))
    End Function

    ''' <summary>The cells of detail line iLine (1 = the first line that is not a heading).</summary>
    Public Function GetDetails(ByVal iLine As Integer) As ReportViewColData()
        Return CellsOf(LinesOf(False)(iLine - 1))
    End Function

    Public Function GetLineType(ByVal iLine As Integer) As ReportViewLine
        ' Uses the same numbering as GetDetails: only lines that are not headings count.
        Return LinesOf(False)(iLine - 1)
    End Function

    Public Sub ScrollToTop()
        Me.AutoScrollPosition = Point.Empty
        SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    Public Sub SafeSetVisible(ByVal bVisible As Boolean)
        ' Called from another thread, this re-runs itself on the control's thread through Invoke.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SafeSetVisible), bVisible)
        Else
            Me.Visible = bVisible
        End If
    End Sub

    ''' <summary>
    ''' The whole report rendered at full height; it is rebuilt only when m_bPageDirty is set or it
    ''' has been dropped.
    ''' </summary>
    Private m_objPage As Bitmap
    Private m_bPageDirty As Boolean = True

    ''' <summary>Drops the drawn report the view keeps; it is drawn afresh when next shown.</summary>
    Public Sub CleanMemory()
        ' DrawPage also calls this first, so the previous bitmap is disposed before a new one is
        ' made.
        If m_objPage IsNot Nothing Then m_objPage.Dispose()
        m_objPage = Nothing
        m_bPageDirty = True
    End Sub

    Private Function LineFont(ByVal objLine As ReportViewLine, ByVal objCol As ReportViewCol) As Font
        ' The line's font name and size override the column's font, which overrides the control's;
        ' the style is the line's, plus Bold when the column is bold. A line with size -1 in a
        ' bold 8-point column comes out 8-point bold.
        Dim objBase As Font = If(objCol IsNot Nothing AndAlso objCol.Font IsNot Nothing, objCol.Font, Me.Font)
        Return cFonts.SharedFont(If(objLine.FontName.Length > 0, objLine.FontName, objBase.Name), If(objLine.FontSize > 0, objLine.FontSize, objBase.Size),
                              objLine.FontStyle Or If(objCol IsNot Nothing AndAlso objCol.FontBold, FontStyle.Bold, FontStyle.Regular))
    End Function

    ''' <summary>Draws every line of the report, top to bottom, into the page kept for painting and scrolling.</summary>
    Private Sub DrawPage()
        CleanMemory()
        ' The page leaves out the strip kept for page keys.
        Dim iWidth As Integer = Math.Max(1, Me.ClientSize.Width - KeysWidth)
        Dim arrHeights As New List(Of Integer)
        Using g As Graphics = Me.CreateGraphics()
            For Each objLine As ReportViewLine In m_arrLines
                ' Heights are measured with the line's font only, ignoring column fonts, plus 2
                ' pixels; a sized image can make the line taller.
                Dim iHeight As Integer = CInt(LineFont(objLine, Nothing).GetHeight(g)) + 2
                If objLine.Image IsNot Nothing AndAlso Not objLine.ImageRect.IsEmpty Then iHeight = Math.Max(iHeight, objLine.ImageRect.Height)
                arrHeights.Add(iHeight)
            Next
        End Using
        ' Kept at least 1 pixel so the Bitmap always has a valid height.
        Dim iTotal As Integer = Math.Max(1, arrHeights.Sum())
        m_objPage = New Bitmap(iWidth, iTotal)
        Using g As Graphics = Graphics.FromImage(m_objPage), objFormat As New StringFormat With {.Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
            ' A transparent back colour is painted white on the page.
            g.Clear(If(Me.BackColor.A = 0, Color.White, Me.BackColor))
            Dim iTop As Integer = 0
            For iLine As Integer = 0 To m_arrLines.Count - 1
                Dim objLine As ReportViewLine = m_arrLines(iLine)
                Dim sLeft As Single = 0
                Dim objDefault As Color = If(TypeOf DefaultTextColor Is Color, CType(DefaultTextColor, Color), Me.ForeColor)
                ' The loop covers every text column and extends to ImageCol; two texts with an
                ' image in column 4 run iCol 0 to 3.
                For iCol As Integer = 0 To Math.Max(objLine.Columns.Length, If(objLine.Image IsNot Nothing, objLine.ImageCol, 0)) - 1
                    Dim objCol As ReportViewCol = Nothing
                    ' With no defined column, a one-column line spans the full width and others
                    ' split it equally; at 300 pixels, three columns get 100 each.
                    If Not m_objCols.TryGetValue(iCol + 1, objCol) Then objCol = New ReportViewCol(-1, If(objLine.Columns.Length <= 1, iWidth, iWidth \ Math.Max(1, objLine.Columns.Length)))
                    ' A Left of 0 or more places the cell there; -1 continues from the end of the
                    ' previous cell.
                    If objCol.Left >= 0 Then sLeft = objCol.Left
                    Dim objRect As New RectangleF(sLeft, iTop, objCol.Width, arrHeights(iLine))
                    ' When the image and a text share a column, the image is drawn and the text is
                    ' not.
                    If objLine.Image IsNot Nothing AndAlso objLine.ImageCol = iCol + 1 Then
                        ' With an empty ImageRect the image is given the whole cell; otherwise its
                        ' rectangle is offset from the cell's left and the line's top.
                        DrawImageScale(objLine.Image, If(objLine.ImageRect.IsEmpty, Rectangle.Round(objRect), New Rectangle(CInt(sLeft) + objLine.ImageRect.X, iTop + objLine.ImageRect.Y, objLine.ImageRect.Width, objLine.ImageRect.Height)), g)
                    ElseIf iCol < objLine.Columns.Length Then
                        ' A line alignment for this column takes precedence over the column's own
                        ' alignment.
                        objFormat.Alignment = If(objLine.Alignments IsNot Nothing AndAlso iCol < objLine.Alignments.Length, objLine.Alignments(iCol), objCol.StringAlignment)
                        ' Colour priority: the line's colour, then the column's, then
                        ' DefaultTextColor if it holds a Color, otherwise ForeColor.
                        Using objBrush As New SolidBrush(If(Not objLine.Colour.IsEmpty, objLine.Colour, If(objCol.FontColour.IsEmpty, objDefault, objCol.FontColour)))
                            g.DrawString(objLine.Columns(iCol), LineFont(objLine, objCol), objBrush, objRect, objFormat)
                        End Using
                    End If
                    ' The running left edge advances even past an empty or image cell, so the next
                    ' column set to -1 lines up after it.
                    sLeft += objCol.Width
                Next
                If objLine.Underline IsNot Nothing Then g.DrawLine(Pens.Gray, 0, iTop + arrHeights(iLine) \ 2, iWidth, iTop + arrHeights(iLine) \ 2)
                iTop += arrHeights(iLine)
            Next
        End Using
        ' Matching AutoScrollMinSize to the page height gives the scrollbar the report's full
        ' range.
        Me.AutoScrollMinSize = New Size(0, iTotal)
        m_bPageDirty = False
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_arrLines.Count > 0 Then
            If m_bPageDirty OrElse m_objPage Is Nothing Then DrawPage()
            ' AutoScrollPosition.Y is zero or negative, so drawing at it moves the page up by the
            ' scrolled distance.
            e.Graphics.DrawImageUnscaled(m_objPage, 0, Me.AutoScrollPosition.Y)
        End If
        ' The keys are drawn even when the report has no lines.
        DrawKeys(e.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Column fallbacks and the page width depend on the client width, so a resize forces a
        ' redraw of the page.
        m_bPageDirty = True
    End Sub

    ''' <summary>The width of the column of page keys on the right (none without ShowScrollKeys).</summary>
    Private ReadOnly Property KeysWidth As Integer
        Get
            ' A sixth of the width, capped at 60: 300 pixels gives 50, and 600 or more gives 60.
            Return If(ShowScrollKeys, Math.Min(60, Me.ClientSize.Width \ 6), 0)
        End Get
    End Property

    ''' <summary>The page up key over the page down key, on the right.</summary>
    Private Function KeyRect(ByVal bUp As Boolean) As Rectangle
        Dim iHeight As Integer = Me.ClientSize.Height \ 2
        ' Each key is half the height, inset 2 pixels; in a 300 by 200 area with 50-pixel keys,
        ' the up key is at x 252, y 2, 46 wide and 96 high.
        Return New Rectangle(Me.ClientSize.Width - KeysWidth + 2, If(bUp, 0, iHeight) + 2, Math.Max(1, KeysWidth - 4), Math.Max(1, iHeight - 4))
    End Function

    Private Sub DrawKeys(ByVal g As Graphics)
        If KeysWidth = 0 Then Exit Sub
        g.FillRectangle(SystemBrushes.Control, Me.ClientSize.Width - KeysWidth, 0, KeysWidth, Me.ClientSize.Height)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        For Each bUp As Boolean In {True, False}
            Dim objRect As Rectangle = KeyRect(bUp)
            FillRoundedRectangle(SystemBrushes.ControlLight, 6, objRect, g)
            ' The triangle is a quarter of the key's width, at least 2; the up key's apex points
            ' up and the down key's points down.
            Dim iSize As Integer = Math.Max(2, objRect.Width \ 4)
            Dim iX As Integer = objRect.Left + objRect.Width \ 2
            Dim iY As Integer = objRect.Top + objRect.Height \ 2
            g.FillPolygon(SystemBrushes.ControlText, If(bUp, {New Point(iX - iSize, iY + iSize \ 2), New Point(iX + iSize, iY + iSize \ 2), New Point(iX, iY - iSize \ 2)},
                                                           {New Point(iX - iSize, iY - iSize \ 2), New Point(iX + iSize, iY - iSize \ 2), New Point(iX, iY + iSize \ 2)}))
        Next
    End Sub

    ''' <summary>
    ''' A page key: with PageKeysTriggerEvents the screen is told (OnPageUpPressed,
    ''' OnPageDownPressed), else the report moves a page and OnScroll is raised.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' Only clicks inside the key strip act; other clicks pass no further.
        If KeysWidth = 0 OrElse e.X < Me.ClientSize.Width - KeysWidth Then Exit Sub
        ' The upper half of the strip is page up and the lower half is page down.
        Dim bUp As Boolean = e.Y < Me.ClientSize.Height \ 2
        If Not BeepDisabled Then Sounds.KeyClick()
        If PageKeysTriggerEvents Then
            If bUp Then RaiseEvent OnPageUpPressed(Me, EventArgs.Empty) Else RaiseEvent OnPageDownPressed(Me, EventArgs.Empty)
            Exit Sub
        End If
        ' The scroll position reads as negative, so it is negated; a page is the client height
        ' less 20, so with 400 pixels one press down from the top moves to 380 and 20 pixels stay
        ' in view.
        Dim iTop As Integer = -Me.AutoScrollPosition.Y + If(bUp, -1, 1) * Math.Max(1, Me.ClientSize.Height - 20)
        Me.AutoScrollPosition = New Point(0, Math.Max(0, iTop))
        Invalidate()
        RaiseEvent OnScroll(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The scrollbar only needs a repaint, since the page bitmap stays valid and is just shifted.
    ''' </summary>
    Private Sub ReportView_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles MyBase.Scroll
        Invalidate()
        RaiseEvent OnScroll(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' The wheel scroll is handled by the base class first; this only repaints and reports it
        ' like the other scrolls.
        Invalidate()
        RaiseEvent OnScroll(Me, EventArgs.Empty)
    End Sub
End Class
