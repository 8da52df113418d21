''' <summary>
''' A PLU's options screen: sections, each with a title and rows of option buttons (Cols to a
''' row). At the till a press selects or unselects a button (only one of the buttons that share an
''' options group); the screen's own Cancel and OK keys, a column each at the bottom right, raise
''' OnButton (the till applies the choices on OK and leaves the screen on either). When programming, a
''' press marks buttons or a section for editing, and sections, rows, groups, defaults and sizes
''' are changed from the screen's keys.
''' </summary>
Public Class ButtonOptionsList
    Inherits UserControl
    Public Enum enumKeyTypes
        ePLU
        None
        PLU
    End Enum

    Public Class ButtonOptionEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Raised only for one of the two screen keys in m_arrScreenKeys. A handler can tell Cancel
        ''' from OK by the item's KeyText.
        ''' </summary>
        Public Property OptionsButton As cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
    End Class

    ''' <summary>A section's buttons as the till prices them: each options group with what is chosen in it.</summary>
    Public Class cButtonOptionsGroup
        Public Class cGroup
            ''' <summary>
            ''' The group's buttons in reading order. m_szGUID is empty for a lone button, and
            ''' m_objSelected is the chosen button or Nothing.
            ''' </summary>
            Public m_arrButtons As New ArrayList
            Public m_szGUID As String
            Public m_objSelected As Object
        End Class

        ''' <summary>
        ''' Must hold a cButtonOptionsListSection. Section casts it with CType, and every property
        ''' here reads through Section.
        ''' </summary>
        Public m_objSection As Object

        Private ReadOnly Property Section As cButtonOptionsListSection
            Get
                Return CType(m_objSection, cButtonOptionsListSection)
            End Get
        End Property

        ''' <summary>How many of the section's buttons are chosen by default.</summary>
        Public ReadOnly Property DefaultCount As Integer
            Get
                ' Each default button counts its m_iFactor, with 0 or less counting as 1. For
                ' example, two defaults with factors 0 and 3 give 1 + 3 = 4.
                Return Section.AllButtons().Where(Function(b) b.m_bDefault).Sum(Function(b) Math.Max(1, b.m_iFactor))
            End Get
        End Property

        ''' <summary>The chosen buttons, by their place ("row.column").</summary>
        Public ReadOnly Property SelectedItems As SortedList
            Get
                Dim arrSelected As New SortedList
                ' Keys come from PlaceKey, so the SortedList enumerates chosen buttons in reading
                ' order: row by row, then column by column within a row.
                For Each objButton In Section.AllButtons().Where(Function(b) b.m_bSelected)
                    arrSelected(Section.PlaceKey(objButton)) = objButton
                Next
                Return arrSelected
            End Get
        End Property

        ''' <summary>
        ''' The section's options groups in the order of their first button's place: the buttons
        ''' sharing a group GUID together, each button without one on its own.
        ''' </summary>
        Public ReadOnly Property SortGroups As SortedList
            Get
                ' Groups are keyed by the place of their first button in reading order, and later
                ' buttons of the same GUID join that group. For example, group "A" at 000.000, an
                ' ungrouped button at 000.001 and group "A" again at 001.000 give two entries:
                ' 000.000 holding the first and third buttons, and 000.001 holding the second.
                Dim arrGroups As New SortedList
                Dim objByGuid As New Dictionary(Of String, cGroup)
                For Each objButton In Section.AllButtons()
                    ' An OptionsGroup that is Nothing or an empty string means no group. Buttons
                    ' cleared by ResetKey, which sets String.Empty, therefore each stand alone.
                    Dim szGuid As String = If(objButton.OptionsGroup Is Nothing, String.Empty, CStr(objButton.OptionsGroup))
                    Dim objGroup As cGroup = Nothing
                    ' An ungrouped button never enters objByGuid, so it always gets a new cGroup
                    ' of its own.
                    If szGuid.Length = 0 OrElse Not objByGuid.TryGetValue(szGuid, objGroup) Then
                        objGroup = New cGroup With {.m_szGUID = szGuid}
                        arrGroups(Section.PlaceKey(objButton)) = objGroup
                        If szGuid.Length > 0 Then objByGuid(szGuid) = objGroup
                    End If
                    objGroup.m_arrButtons.Add(objButton)
                    ' When more than one button of a group is selected, m_objSelected ends on the
                    ' last of them in reading order. It stays Nothing when none is selected.
                    If objButton.m_bSelected Then objGroup.m_objSelected = objButton
                Next
                Return arrGroups
            End Get
        End Property
    End Class

    Public Class cButtonOptionsListSection
        Public Class cButtonOptionsRow
            Public Class cButtonOptionsItem
                Public Property FontName As Object
                Public Property FontSize As Object
                Public Property KeyOffset As Object
                Public Property KeyText As Object
                Public m_bDefault As Boolean
                Public m_bFontBold As Boolean
                Public m_ButtonColour As Object
                Public m_dFactorPrice As Double
                Public m_eImagePosition As Object
                Public m_iFactor As Integer
                ''' <summary>
                ''' 0 means use the control's DefaultFontSize when painting. m_szFontName falls back
                ''' to DefaultFontName in the same way when it is empty.
                ''' </summary>
                Public m_iFontSize As Integer
                Public m_iModifier As Integer
                ''' <summary>
                ''' Number of columns the button spans. Layout treats anything under 1 as 1, and
                ''' MakeBig and MakeSmall switch it between 2 and 1.
                ''' </summary>
                Public m_lKeysRight As Long = 1
                Public m_lOffset As Long
                Public m_szFontName As String
                Public m_TextColor As Object
                Public Property OptionsGroup As Object
                Public Property OverridePLUPrice As Object
                Public m_szImageFileName As String = String.Empty
                Public m_bSelected As Boolean
                Public m_lButtonNo As Long
                ''' <summary>Marked for editing while programming.</summary>
                Friend m_bMarked As Boolean

                Public ReadOnly Property ButtonColour As Color
                    Get
                        ' A colour that is not a Color, or one whose alpha is 0 (Color.Transparent
                        ' included), reads as Color.Empty. OnPaint then uses the control's
                        ' ButtonColour instead. TextColour below follows the same rule.
                        Return If(TypeOf m_ButtonColour Is Color AndAlso CType(m_ButtonColour, Color).A > 0, CType(m_ButtonColour, Color), Color.Empty)
                    End Get
                End Property

                Public ReadOnly Property TextColour As Color
                    Get
                        Return If(TypeOf m_TextColor Is Color AndAlso CType(m_TextColor, Color).A > 0, CType(m_TextColor, Color), Color.Empty)
                    End Get
                End Property

                Public ReadOnly Property ImagePosition As Object
                    Get
                        Return m_eImagePosition
                    End Get
                End Property

                Public ReadOnly Property ImageFileName As String
                    Get
                        Return m_szImageFileName
                    End Get
                End Property

                Public Property ButtonImage As Image

                ''' <summary>The button's picture: a file in the Images\Keyboard folder under the application's path.</summary>
                Public Sub SetImageFileName(ByVal szAppPath As String, ByVal szFileName As String)
                    ' A Nothing or empty file name clears ButtonImage. A Nothing application path
                    ' is combined as an empty string, so the path becomes relative. ResetKey
                    ' relies on the empty name to drop a button's picture.
                    m_szImageFileName = If(szFileName, String.Empty)
                    ButtonImage = If(m_szImageFileName.Length = 0, Nothing, cImageCache.ImageFromFile(IO.Path.Combine(If(szAppPath, String.Empty), "Images", "Keyboard", m_szImageFileName), True))
                End Sub
            End Class

            Public m_arrCols As New ArrayList

            ''' <summary>Adds a button to the row as its lButtonNo'th (rows are read in button order).</summary>
            Public Sub AddButton(ByVal objItem As cButtonOptionsItem, ByVal lButtonNo As Long)
                ' The button number is stored but the list is not sorted by it. Layout and
                ' PlaceKey use the order of the AddButton calls, so callers add buttons in their
                ' number order.
                objItem.m_lButtonNo = lButtonNo
                m_arrCols.Add(objItem)
            End Sub
        End Class

        Public Property BackColour As Object
        Public Property FontName As Object
        Public Property FontSize As Object
        Public Property FreeItems As Object
        Public Property GroupTitle As Object
        Public Property ImagePosition As Object
        Public m_bFontBold As Boolean
        Public Property OutPutNoWhenChanging As Object
        Public Property TextColor As Object
        Public Property UseSectionCounters As Object
        Public m_arrRows As New ArrayList
        Public Property ButtonImage As Image
        Private m_szImageFileName As String = String.Empty

        Public ReadOnly Property ImageFileName As String
            Get
                Return m_szImageFileName
            End Get
        End Property

        ''' <summary>The section's picture: a file in the Images\Keyboard folder under the application's path.</summary>
        Public Sub SetImageFileName(ByVal szAppPath As String, ByVal szFileName As String)
            m_szImageFileName = If(szFileName, String.Empty)
            ButtonImage = If(m_szImageFileName.Length = 0, Nothing, cImageCache.ImageFromFile(IO.Path.Combine(If(szAppPath, String.Empty), "Images", "Keyboard", m_szImageFileName), True))
        End Sub

        Public Sub AddRow(ByVal objRow As cButtonOptionsRow)
            m_arrRows.Add(objRow)
        End Sub

        Friend Function AllButtons() As List(Of cButtonOptionsRow.cButtonOptionsItem)
            Dim arrButtons As New List(Of cButtonOptionsRow.cButtonOptionsItem)
            For Each objRow As cButtonOptionsRow In m_arrRows
                ' Returns a new list of the same item objects, so changing flags through it
                ' changes the section's buttons, but adding to or removing from the list does not.
                arrButtons.AddRange(objRow.m_arrCols.Cast(Of cButtonOptionsRow.cButtonOptionsItem))
            Next
            Return arrButtons
        End Function

        ''' <summary>A button's place in the section as "row.column", both three digits, so places sort in reading order.</summary>
        Friend Function PlaceKey(ByVal objButton As cButtonOptionsRow.cButtonOptionsItem) As String
            For iRow As Integer = 0 To m_arrRows.Count - 1
                ' IndexOf finds the button by reference. For example, row 2 and column 10 give
                ' "002.010"; the padding keeps string order equal to reading order up to 999 rows
                ' and columns.
                Dim iCol As Integer = CType(m_arrRows(iRow), cButtonOptionsRow).m_arrCols.IndexOf(objButton)
                If iCol >= 0 Then Return iRow.ToString("000") & "." & iCol.ToString("000")
            Next
            ' A button not in the section gets a key that sorts after every real place.
            Return "999.999"
        End Function
    End Class

    Public Class cGetSelectedResult
        Public m_arrSelected As New ArrayList
        Public m_objSelectedSection As Object
    End Class

    Public Event OnButton(ByVal sender As Object, ByVal e As ButtonOptionEventArgs)

    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color = Color.LightGray
    Public Property ButtonTextColour As Color = Color.Black
    Public Property ButtonTheme As fsButton.Themes
    Public Property ButtonWidth As Integer
    Public Property Cols As Integer = 8
    Public Property DefaultFontBold As Boolean
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property HeaderItemHeight As Single = 20
    Public Property HilightForeColour As Color = SystemColors.Highlight
    Public Property ItemPadding As Integer = 2
    Public Property ListItemHeight As Single = 40
    Public Property ProgramMode As Boolean
    Public Property ScrollButtonSize As Integer
    Public Property TopIndex As Long
    Private m_arrSections As New ArrayList
    ''' <summary>
    ''' Set by the programming AddSection and by clicking a section header. It is cleared by
    ''' clicking a button, by a second click on the same header, by DeleteRow emptying a section,
    ''' and by Clear.
    ''' </summary>
    Private m_objMarkedSection As cButtonOptionsListSection
    ''' <summary>
    ''' Two items that belong to no section. Layout adds them only outside programming, and
    ''' OnMouseClick recognises them by reference. Their colours are unset, so they paint in the
    ''' control's ButtonColour and ButtonTextColour.
    ''' </summary>
    Private ReadOnly m_arrScreenKeys As cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem() = {
        New cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem With {.KeyText = "Cancel"},
        New cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem With {.KeyText = "OK"}}

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

#Region "Sections, rows and buttons"
    ''' <summary>The sections, first shown first.</summary>
    Public ReadOnly Property SectionsArray As ArrayList
        Get
            Return m_arrSections
        End Get
    End Property

    ''' <summary>Adds a section; its default buttons start chosen.</summary>
    Public Sub AddSection(ByVal objSection As cButtonOptionsListSection)
        ' Every default starts selected, even when two defaults share an options group.
        ' PressButton only sorts out a group once something in it is pressed.
        For Each objButton In objSection.AllButtons()
            If objButton.m_bDefault Then objButton.m_bSelected = True
        Next
        m_arrSections.Add(objSection)
        SafeInvalidate()
    End Sub

    ''' <summary>Programming: adds a new section with one row of blank buttons and marks it.</summary>
    Public Sub AddSection()
        ' Numbered from the section count. With two sections the title is "Section 3". Marking the
        ' new section makes it the target of AddRow and DeleteRow.
        Dim objSection As New cButtonOptionsListSection With {.GroupTitle = "Section " & (m_arrSections.Count + 1), .BackColour = Me.BackColor,
                                                               .TextColor = ButtonTextColour, .FontName = DefaultFontName, .FontSize = DefaultFontSize}
        objSection.AddRow(NewRow())
        m_arrSections.Add(objSection)
        m_objMarkedSection = objSection
        SafeInvalidate()
    End Sub

    Private Function NewRow() As cButtonOptionsListSection.cButtonOptionsRow
        Dim objRow As New cButtonOptionsListSection.cButtonOptionsRow
        ' Cols of 0 or less still gives one button, numbered from 1. CInt rounds the font size to
        ' even on a half, so 10.5 becomes 10 and 11.5 becomes 12.
        For iCol As Integer = 1 To Math.Max(1, Cols)
            objRow.AddButton(New cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem With {
                             .KeyText = String.Empty, .m_ButtonColour = ButtonColour, .m_TextColor = ButtonTextColour,
                             .m_szFontName = DefaultFontName, .m_iFontSize = CInt(DefaultFontSize), .m_bFontBold = DefaultFontBold}, iCol)
        Next
        Return objRow
    End Function

    ''' <summary>The section being edited: the one marked, else the one holding the first marked button, else the last.</summary>
    Private Function WorkSection() As cButtonOptionsListSection
        ' The order matters because the marked section must win. Clicking a button clears
        ' m_objMarkedSection, which hands the choice to the section of the first marked button in
        ' the section order.
        If m_objMarkedSection IsNot Nothing Then Return m_objMarkedSection
        For Each objSection As cButtonOptionsListSection In m_arrSections
            If objSection.AllButtons().Any(Function(b) b.m_bMarked) Then Return objSection
        Next
        If m_arrSections.Count = 0 Then Return Nothing
        Return CType(m_arrSections(m_arrSections.Count - 1), cButtonOptionsListSection)
    End Function

    ''' <summary>Programming: adds a row of blank buttons to the section being edited.</summary>
    Public Sub AddRow()
        Dim objSection As cButtonOptionsListSection = WorkSection()
        If objSection Is Nothing Then Exit Sub
        objSection.AddRow(NewRow())
        SafeInvalidate()
    End Sub

    ''' <summary>Programming: removes the row of the first marked button (or the edited section's last row); an emptied section goes.</summary>
    Public Sub DeleteRow()
        Dim objSection As cButtonOptionsListSection = WorkSection()
        If objSection Is Nothing OrElse objSection.m_arrRows.Count = 0 Then Exit Sub
        ' Defaults to the last row. The loop replaces it with the first row, in reading order,
        ' that has a marked button, and any other marked buttons in that row go with it.
        Dim objRow As Object = objSection.m_arrRows(objSection.m_arrRows.Count - 1)
        For Each objCandidate As cButtonOptionsListSection.cButtonOptionsRow In objSection.m_arrRows
            If objCandidate.m_arrCols.Cast(Of cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem).Any(Function(b) b.m_bMarked) Then
                objRow = objCandidate
                Exit For
            End If
        Next
        objSection.m_arrRows.Remove(objRow)
        ' A section left with no rows is removed. Clearing m_objMarkedSection here keeps it from
        ' pointing at a section that is no longer in m_arrSections.
        If objSection.m_arrRows.Count = 0 Then
            m_arrSections.Remove(objSection)
            m_objMarkedSection = Nothing
        End If
        SafeInvalidate()
    End Sub

    ''' <summary>Removes every section.</summary>
    Public Sub Clear(ByVal bRedraw As Boolean)
        m_arrSections.Clear()
        m_objMarkedSection = Nothing
        If bRedraw Then SafeInvalidate()
    End Sub

    Private Function MarkedButtons() As List(Of cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)
        Dim arrMarked As New List(Of cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)
        For Each objSection As cButtonOptionsListSection In m_arrSections
            ' Marked buttons across all sections, in section order and then reading order.
            ' AddGrouping, MakeBig, ResetKey and the other editing methods act on this list.
            arrMarked.AddRange(objSection.AllButtons().Where(Function(b) b.m_bMarked))
        Next
        Return arrMarked
    End Function

    ''' <summary>Programming: the marked buttons, or the marked section when no button is.</summary>
    Public Function GetSelected() As cGetSelectedResult
        Dim objResult As New cGetSelectedResult
        objResult.m_arrSelected.AddRange(MarkedButtons())
        objResult.m_objSelectedSection = m_objMarkedSection
        Return objResult
    End Function

    ''' <summary>Programming: the marked buttons become one options group (a new group GUID), so only one of them can be chosen.</summary>
    Public Sub AddGrouping()
        ' Each call makes a new GUID. The group can span sections because MarkedButtons does, and
        ' PressButton also clears across all sections. SortGroups, however, only joins buttons
        ' within one section. With nothing marked, nothing changes, and marks are left in place.
        Dim szGuid As String = Guid.NewGuid().ToString()
        For Each objButton In MarkedButtons()
            objButton.OptionsGroup = szGuid
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>Programming: the first marked button becomes its group's default (the others in the group lose it).</summary>
    Public Sub SetDefaultInGroup()
        Dim objButton = MarkedButtons().FirstOrDefault()
        If objButton Is Nothing Then Exit Sub
        Dim szGuid As String = If(objButton.OptionsGroup Is Nothing, String.Empty, CStr(objButton.OptionsGroup))
        If szGuid.Length > 0 Then
            For Each objSection As cButtonOptionsListSection In m_arrSections
                For Each objOther In objSection.AllButtons().Where(Function(b) CStr(If(b.OptionsGroup, String.Empty)) = szGuid)
                    objOther.m_bDefault = False
                Next
            Next
        End If
        ' In a group, every member's default was just cleared, so the expression is always True
        ' and this button becomes the one default. An ungrouped button has its default toggled
        ' instead: True becomes False, and False becomes True.
        objButton.m_bDefault = Not objButton.m_bDefault OrElse szGuid.Length > 0
        SafeInvalidate()
    End Sub

    Public ReadOnly Property BigKeysSelected As Boolean
        Get
            ' True when at least one marked button spans more than one column. Buttons that are
            ' not marked are not considered.
            Return MarkedButtons().Any(Function(b) b.m_lKeysRight > 1)
        End Get
    End Property

    ''' <summary>Programming: each marked button is made two columns wide.</summary>
    Public Sub MakeBig()
        For Each objButton In MarkedButtons()
            ' Layout does not narrow the rest of the row. A full row of Cols buttons with one of
            ' them made big is therefore one column wider than the control.
            objButton.m_lKeysRight = 2
        Next
        SafeInvalidate()
    End Sub

    Public Sub MakeSmall()
        For Each objButton In MarkedButtons()
            objButton.m_lKeysRight = 1
        Next
        SafeInvalidate()
    End Sub

    Public Sub ResetAllSizes()
        For Each objSection As cButtonOptionsListSection In m_arrSections
            For Each objButton In objSection.AllButtons()
                objButton.m_lKeysRight = 1
            Next
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>Programming: the marked buttons become blank buttons again.</summary>
    Public Sub ResetKey()
        ' Text, offsets, factor, price, modifier, default, group and picture are cleared. Span,
        ' colours, fonts and the mark stay.
        For Each objButton In MarkedButtons()
            objButton.KeyText = String.Empty
            objButton.KeyOffset = 0
            objButton.m_lOffset = 0
            objButton.m_iFactor = 0
            objButton.m_dFactorPrice = 0
            objButton.m_iModifier = 0
            objButton.m_bDefault = False
            objButton.OptionsGroup = String.Empty
            objButton.SetImageFileName(String.Empty, String.Empty)
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>At the till: every section with the options groups in it, by the section's place.</summary>
    Public Function GetGroups() As SortedList
        Dim arrGroups As New SortedList
        For iSection As Integer = 0 To m_arrSections.Count - 1
            ' Keyed by the section's index. Each entry only wraps the section, so SortGroups,
            ' SelectedItems and DefaultCount show the choices as they are when read, not when
            ' GetGroups was called.
            arrGroups(iSection) = New cButtonOptionsGroup With {.m_objSection = m_arrSections(iSection)}
        Next
        Return arrGroups
    End Function

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub
#End Region

#Region "Drawing and pressing"
    ''' <summary>Every section header and button on screen with its rectangle, top first.</summary>
    Private Function Layout() As List(Of KeyValuePair(Of Object, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of Object, Rectangle))
        ' The column width stays a Double and dLeft adds it up, so rounding is not compounded
        ' across a row. For example, a width of 1001 with 3 columns starts the columns at 0,
        ' 333.67 and 667.33, and CInt gives left edges 0, 334 and 667 before padding.
        Dim dWidth As Double = Me.ClientSize.Width / Math.Max(1, Cols)
        Dim iTop As Integer = 0
        For Each objSection As cButtonOptionsListSection In m_arrSections
            arrRects.Add(New KeyValuePair(Of Object, Rectangle)(objSection, New Rectangle(0, iTop, Me.ClientSize.Width, CInt(HeaderItemHeight))))
            iTop += CInt(HeaderItemHeight)
            For Each objRow As cButtonOptionsListSection.cButtonOptionsRow In objSection.m_arrRows
                Dim dLeft As Double = 0
                For Each objButton As cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem In objRow.m_arrCols
                    Dim iSpan As Integer = CInt(Math.Max(1, objButton.m_lKeysRight))
                    ' ItemPadding is taken off every side of the cell. Width and height never drop
                    ' below 1, even when the padding is larger than the cell.
                    arrRects.Add(New KeyValuePair(Of Object, Rectangle)(objButton, New Rectangle(CInt(dLeft) + ItemPadding, iTop + ItemPadding,
                                 Math.Max(1, CInt(iSpan * dWidth) - 2 * ItemPadding), Math.Max(1, CInt(ListItemHeight) - 2 * ItemPadding))))
                    dLeft += iSpan * dWidth
                Next
                iTop += CInt(ListItemHeight)
            Next
        Next
        If Not ProgramMode Then
            For iKey As Integer = 0 To m_arrScreenKeys.Length - 1
                ' The keys fill the last columns of a band one item high at the bottom. For
                ' example, a width of 800 with 8 columns puts Cancel at x 600 and OK at x 700,
                ' each plus the padding, at y Height - ListItemHeight. They come after every
                ' section item in the list, so they are painted over anything sharing the band.
                arrRects.Add(New KeyValuePair(Of Object, Rectangle)(m_arrScreenKeys(iKey), New Rectangle(CInt(Me.ClientSize.Width - (m_arrScreenKeys.Length - iKey) * dWidth) + ItemPadding,
                             CInt(Me.ClientSize.Height - ListItemHeight) + ItemPadding, Math.Max(1, CInt(dWidth) - 2 * ItemPadding), Math.Max(1, CInt(ListItemHeight) - 2 * ItemPadding))))
            Next
        End If
        Return arrRects
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            For Each objPair As KeyValuePair(Of Object, Rectangle) In Layout()
                Dim objSection As cButtonOptionsListSection = TryCast(objPair.Key, cButtonOptionsListSection)
                If objSection IsNot Nothing Then
                    ' An unset or transparent section colour falls back to Silver for the back and
                    ' Black for the title text.
                    Using objBrush As New SolidBrush(If(TypeOf objSection.BackColour Is Color AndAlso CType(objSection.BackColour, Color).A > 0, CType(objSection.BackColour, Color), Color.Silver)),
                          objText As New SolidBrush(If(TypeOf objSection.TextColor Is Color AndAlso CType(objSection.TextColor, Color).A > 0, CType(objSection.TextColor, Color), Color.Black))
                        g.FillRectangle(objBrush, objPair.Value)
                        If objSection Is m_objMarkedSection Then g.DrawRectangle(New Pen(HilightForeColour, 3), objPair.Value)
                        g.DrawString(CStr(If(objSection.GroupTitle, String.Empty)), cFonts.SharedFont(DefaultFontName, DefaultFontSize, If(objSection.m_bFontBold, FontStyle.Bold, FontStyle.Regular)),
                                     objText, objPair.Value, objFormat)
                    End Using
                    Continue For
                End If
                Dim objButton = CType(objPair.Key, cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)
                Dim objColour As Color = If(objButton.ButtonColour.IsEmpty, ButtonColour, objButton.ButtonColour)
                ' Choices are only shown outside programming, blended with HilightForeColour.
                ' While programming, marks and defaults are outlined instead.
                If objButton.m_bSelected AndAlso Not ProgramMode Then objColour = OpacityMix(objColour, HilightForeColour, 60)
                Using objBrush As New SolidBrush(objColour), objText As New SolidBrush(If(objButton.TextColour.IsEmpty, ButtonTextColour, objButton.TextColour))
                    FillRoundedRectangle(objBrush, 5, objPair.Value, g)
                    ' A marked button is outlined in HilightForeColour. A default is outlined in
                    ' green, only while programming and only when it is not marked.
                    If objButton.m_bMarked OrElse (ProgramMode AndAlso objButton.m_bDefault) Then
                        Using objPen As New Pen(If(objButton.m_bMarked, HilightForeColour, Color.Green), 3)
                            g.DrawRectangle(objPen, objPair.Value)
                        End Using
                    End If
                    Dim objTextRect As Rectangle = objPair.Value
                    If objButton.ButtonImage IsNot Nothing Then
                        ' The picture takes a square as high as the button at its left edge, and
                        ' the text is centred in the rest. For example, a 120×36 button gives a
                        ' 36×36 picture and an 84-wide text area.
                        DrawImageScale(objButton.ButtonImage, New Rectangle(objTextRect.Left, objTextRect.Top, objTextRect.Height, objTextRect.Height), g)
                        objTextRect = New Rectangle(objTextRect.Left + objTextRect.Height, objTextRect.Top, Math.Max(1, objTextRect.Width - objTextRect.Height), objTextRect.Height)
                    End If
                    Dim objFont As Font = cFonts.SharedFont(If(String.IsNullOrEmpty(objButton.m_szFontName), DefaultFontName, objButton.m_szFontName),
                                                         If(objButton.m_iFontSize > 0, objButton.m_iFontSize, DefaultFontSize), If(objButton.m_bFontBold, FontStyle.Bold, FontStyle.Regular))
                    g.DrawString(CStr(If(objButton.KeyText, String.Empty)), objFont, objText, objTextRect, objFormat)
                End Using
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' Only the first item in Layout order that contains the point is handled. Section headers
        ' and buttons come before the screen keys, so a section item overlapping the bottom band
        ' takes the click even though the key is painted over it.
        For Each objPair As KeyValuePair(Of Object, Rectangle) In Layout()
            If Not objPair.Value.Contains(e.Location) Then Continue For
            Dim objSection As cButtonOptionsListSection = TryCast(objPair.Key, cButtonOptionsListSection)
            ' While programming, clicking a header toggles it as the marked section. Clicking a
            ' button toggles its mark and drops the section mark. The screen keys are not laid out
            ' in this mode, so they cannot be hit.
            If ProgramMode Then
                If objSection IsNot Nothing Then
                    m_objMarkedSection = If(m_objMarkedSection Is objSection, Nothing, objSection)
                Else
                    Dim objButton = CType(objPair.Key, cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)
                    objButton.m_bMarked = Not objButton.m_bMarked
                    m_objMarkedSection = Nothing
                End If
                SafeInvalidate()
            ElseIf Array.IndexOf(m_arrScreenKeys, objPair.Key) >= 0 Then
                If Not BeepDisabled Then Sounds.KeyClick()
                RaiseEvent OnButton(Me, New ButtonOptionEventArgs With {.OptionsButton = CType(objPair.Key, cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)})
            ElseIf objSection Is Nothing Then
                PressButton(CType(objPair.Key, cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem))
            End If
            Exit For
        Next
    End Sub

    ''' <summary>At the till: a button is chosen or unchosen (choosing one of an options group unchooses the rest).</summary>
    Private Sub PressButton(ByVal objButton As cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem)
        If Not BeepDisabled Then Sounds.KeyClick()
        Dim szGuid As String = CStr(If(objButton.OptionsGroup, String.Empty))
        ' Only choosing a grouped button clears its group, in every section. For example, with X
        ' chosen in group A, pressing Y leaves only Y chosen, and pressing Y again leaves nothing
        ' in A chosen. An ungrouped button simply toggles.
        If Not objButton.m_bSelected AndAlso szGuid.Length > 0 Then
            For Each objSection As cButtonOptionsListSection In m_arrSections
                For Each objOther In objSection.AllButtons().Where(Function(b) CStr(If(b.OptionsGroup, String.Empty)) = szGuid)
                    objOther.m_bSelected = False
                Next
            Next
        End If
        objButton.m_bSelected = Not objButton.m_bSelected
        SafeInvalidate()
    End Sub
#End Region
End Class
