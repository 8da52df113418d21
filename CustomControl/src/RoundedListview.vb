''' <summary>
''' A list of items drawn row by row: each row one or more lines of columns, with headings, a
''' footer row, a toggle column, quantity columns, and keys under it to scroll and for OK and
''' Cancel. A press selects (or toggles) a row; typing searches the search column.
''' </summary>
Public Class RoundedListview
    Inherits cBufferedControl
    ''' <summary>
    ''' SpinButton and eFonticBox are both drawn and pressed as spin columns with - and + keys.
    ''' NumberCol and eEntry are drawn boxed and open a keypad when pressed. eNormal is plain text.
    ''' </summary>
    Public Enum eColType
        eEntry
        SpinButton
        NumberCol
        eNormal
        eFonticBox
    End Enum

    ''' <summary>How a list shows its items: plain, or as pictures 500 by 75 one across.</summary>
    Public Enum eListViewType
        eNone
        ePic500_75_1Hor
    End Enum

    ''' <summary>
    ''' Kept on each column as m_eDataType, but sorting does not read it: the comparer decides
    ''' between number, date and text by parsing the two cells.
    ''' </summary>
    Public Enum enumDataType
        eString
        eValue
        eNumeric
        eDate
    End Enum

    Public Class RoundedListViewItem
        ''' <summary>
        ''' The comparer treats only names containing "Desc" as descending, so Ascending,
        ''' eDateLongTime and eAscending all sort the same way, smallest first.
        ''' </summary>
        Public Enum eSortOrder
            Ascending
            eDateLongTime
            eAscending
            Descending
        End Enum

        ''' <summary>
        ''' ToggleAll and a press on the row both leave ToggleState alone while this is set.
        ''' unselectAll still clears it.
        ''' </summary>
        Public Property DisableItemToggle As Boolean
        ''' <summary>
        ''' While a shown row has this set, the flash timer runs and the row's highlight is inverted
        ''' on every other tick.
        ''' </summary>
        Public Property FlashLine As Boolean
        Public Property ItemData As Object
        Public Property ItemData2 As Object
        Public Property ItemData3 As Object
        Public Property OriginalToggleState As Object
        ''' <summary>
        ''' Pressing this row sets every item (except those with DisableItemToggle) to the opposite
        ''' of this row's own toggle state.
        ''' </summary>
        Public Property SelectAllItem As Boolean
        Public Property ToggleState As Boolean

        ''' <summary>The text of each cell, keyed by column and line (a row can be several lines high).</summary>
        Private m_objCells As New Dictionary(Of Long, Object)
        ''' <summary>
        ''' Colours and bold are keyed by line alone, so a setting covers every column on that line
        ''' of the row.
        ''' </summary>
        Private m_objRowColours As New Dictionary(Of Integer, Color)
        Private m_objRowBold As New Dictionary(Of Integer, Boolean)
        Private m_objMaxVals As New Dictionary(Of Long, Object)
        Private m_objMinVals As New Dictionary(Of Long, Object)

        Private Shared Function CellKey(ByVal iCol As Integer, ByVal iLine As Integer) As Long
            Return CLng(iCol) * 1000L + iLine
        End Function

        Public Sub SetItem(ByVal iCol As Integer, ByVal iLine As Integer, ByVal objValue As Object)
            m_objCells(CellKey(iCol, iLine)) = objValue
        End Sub

        ''' <summary>
        ''' A cell never set gives String.Empty rather than Nothing, so callers can pass the result
        ''' to CStr and string methods without a check. Only a cell set to Nothing gives Nothing
        ''' back.
        ''' </summary>
        Public Function Item(ByVal iCol As Integer, ByVal iLine As Integer) As Object
            Dim objValue As Object = Nothing
            If m_objCells.TryGetValue(CellKey(iCol, iLine), objValue) Then Return objValue
            Return String.Empty
        End Function

        Public Sub SetRowColour(ByVal iLine As Integer, ByVal objColour As Color)
            m_objRowColours(iLine) = objColour
        End Sub

        Public Sub SetRowBold(ByVal iLine As Integer, ByVal bBold As Boolean)
            m_objRowBold(iLine) = bBold
        End Sub

        ''' <summary>The highest value a spin cell may be set to.</summary>
        Public Sub SetMaxVal(ByVal iCol As Integer, ByVal iLine As Integer, ByVal objValue As Object)
            m_objMaxVals(CellKey(iCol, iLine)) = objValue
        End Sub

        ''' <summary>The lowest value a spin cell may be set to.</summary>
        Public Sub SetMinVal(ByVal iCol As Integer, ByVal iLine As Integer, ByVal objValue As Object)
            m_objMinVals(CellKey(iCol, iLine)) = objValue
        End Sub

        ''' <summary>The text colour of a line, or objDefault when none was set.</summary>
        Friend Function RowColour(ByVal iLine As Integer, ByVal objDefault As Color) As Color
            Dim objColour As Color
            If m_objRowColours.TryGetValue(iLine, objColour) Then Return objColour
            Return objDefault
        End Function

        Friend Function RowBold(ByVal iLine As Integer) As Boolean
            Dim bBold As Boolean
            ' False both when no value was set for the line and when it was set to False.
            Return m_objRowBold.TryGetValue(iLine, bBold) AndAlso bBold
        End Function

        ''' <summary>The bounds a spin cell keeps within: the values set, else 0 and no top.</summary>
        Friend Function MinVal(ByVal iCol As Integer, ByVal iLine As Integer) As Double
            Dim objValue As Object = Nothing
            ' A value that is missing or not numeric gives 0, so by default a quantity cannot go
            ' below zero. MaxVal falls back to Double.MaxValue in the same way, so there is no
            ' top.
            If m_objMinVals.TryGetValue(CellKey(iCol, iLine), objValue) AndAlso IsNumeric(objValue) Then Return CDbl(objValue)
            Return 0
        End Function

        Friend Function MaxVal(ByVal iCol As Integer, ByVal iLine As Integer) As Double
            Dim objValue As Object = Nothing
            If m_objMaxVals.TryGetValue(CellKey(iCol, iLine), objValue) AndAlso IsNumeric(objValue) Then Return CDbl(objValue)
            Return Double.MaxValue
        End Function

        Public ReadOnly Property LongItemData As Long
            Get
                ' Converts with CLng, so ItemData must be a number or numeric text. IntItemData
                ' below does the same with CInt.
                Return CLng(ItemData)
            End Get
        End Property

        Public ReadOnly Property IntItemData As Integer
            Get
                Return CInt(ItemData)
            End Get
        End Property

        Public ReadOnly Property StringItemData As String
            Get
                If ItemData Is Nothing Then Return String.Empty
                Return CStr(ItemData)
            End Get
        End Property
    End Class

    Public Class RoundedListViewSortArgs
        Inherits EventArgs
        Public Property SortCol As Integer
        Public Property SortOrder As RoundedListViewItem.eSortOrder
    End Class

    ''' <summary>
    ''' The handler of OnItemQtyChanged can set Cancel to keep the old value, or replace NewValue;
    ''' ChangeQty stores whatever NewValue holds after the event. ColSelected is a position in the
    ''' column list, not a column number, and is -1 when no column was hit.
    ''' </summary>
    Public Class RoundedListviewEventArgs
        Inherits EventArgs
        Public Property Item As RoundedListViewItem
        Public Property ColSelected As Integer
        Public Property NewValue As String
        Public Property Cancel As Boolean
    End Class

    Public Event ItemClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnButton(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnCancelPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemDoubleClicked(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemQtyChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnItemSelChanged(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnOkPressed(ByVal sender As Object, ByVal e As RoundedListviewEventArgs)
    Public Event OnSort(ByVal sender As Object, ByVal e As RoundedListViewSortArgs)
    Public Event SearchCharsChanged(ByVal sender As Object, ByVal e As String)

    Public Property AllowHilightItem As Boolean
    ''' <summary>A press on a heading sorts the list by that column (on unless a screen turns it off).</summary>
    Public Property AllowSort As Boolean = True
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property CancelButtonText As String
    ''' <summary>
    ''' Seconds without a key after which typing starts a new search. Zero or less keeps the typed
    ''' text for good.
    ''' </summary>
    Public Property ClearBufferDelay As Integer
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DisableDoubleClick As Boolean
    ''' <summary>A finger drawn up or down the rows scrolls them with it.</summary>
    Public Property EnableKineticScroll As Boolean
    ''' <summary>
    ''' Only a minimum: the heading is always at least one line height for each line of a row.
    ''' </summary>
    Public Property HeaderHeight As Integer
    Public Property HilightBackColour As Color = SystemColors.Highlight
    Public Property HilightForeColour As Color = SystemColors.HighlightText
    ''' <summary>
    ''' Added once to each row's height; half of it goes above the first line and the rest below the
    ''' last.
    ''' </summary>
    Public Property ItemPadding As Integer
    ''' <summary>
    ''' With either of these two modes on, a press toggles the row. When no toggle column is set,
    ''' toggled rows are drawn highlighted.
    ''' </summary>
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property NoRecordsText As String
    Public Property OKButtonText As String
    ''' <summary>The column (by its number) that takes the width the view leaves after the other columns of its line.</summary>
    Public Property ResizeColNo As Integer
    Public Property SearchCol As Integer
    ''' <summary>
    ''' An index into Items (not into the rows shown after filtering); -1 means no row is selected.
    ''' </summary>
    Public Property SelectedIndex As Integer
    Public Property ShowFooters As Boolean
    Public Property ShowHeaders As Boolean
    Public Property ShowOkCancelKeys As Boolean
    Public Property ShowScrollKeys As Boolean
    ''' <summary>
    ''' The position, among the rows shown, of the first row drawn. Each paint pulls it back into
    ''' range.
    ''' </summary>
    Public Property TopIndex As Long
    ''' <summary>
    ''' When set, only rows whose search column contains the typed text are shown. Without it,
    ''' typing only moves the selection.
    ''' </summary>
    Public Property UseFilteredSearch As Boolean
    ''' <summary>
    ''' Draws the toggle column as a box with a tick instead of the on and off texts.
    ''' </summary>
    Public Property WantGraphicToggle As Boolean

    ''' <summary>One column: its position, the sample text that sets its width, alignment and heading.</summary>
    Public Class cColumn
        ''' <summary>
        ''' The column's number, which cells are keyed by. More than one column can share a number
        ''' on different lines.
        ''' </summary>
        Public m_iCol As Integer
        ''' <summary>
        ''' A line number counted from 1; a 0 is drawn on the first line.
        ''' </summary>
        Public m_iLine As Integer
        Public m_szSizeText As String
        Public m_eAlign As StringAlignment
        Public m_szHeader As String
        Public m_eDataType As enumDataType
        Public m_eColType As eColType
        ''' <summary>
        ''' Width in pixels; the resize column can be drawn wider than this.
        ''' </summary>
        Public m_iWidth As Integer
        Public m_bFixedWidth As Boolean
    End Class

    ''' <summary>
    ''' The order of this list is the order in which rows are shown; Sort reorders it in place.
    ''' </summary>
    Private m_arrItems As New ArrayList
    ''' <summary>
    ''' Columns of one line are laid out left to right in the order of this list, not by column
    ''' number.
    ''' </summary>
    Private m_arrCols As New ArrayList
    Private m_objFooterItem As RoundedListViewItem = Nothing
    ''' <summary>
    ''' 0 means the list has no toggle column.
    ''' </summary>
    Private m_iToggleCol As Integer = 0
    Private m_szToggleOn As String = String.Empty
    Private m_szToggleOff As String = String.Empty
    ''' <summary>
    ''' While above 0, OnResize fits the column widths again. AutoSetColWidths itself works over
    ''' every column in the list.
    ''' </summary>
    Private m_iSizeToCols As Integer = 0
    Private m_szSearchChars As String = String.Empty

    Public ReadOnly Property Items As ArrayList
        Get
            ' Returns the list itself, so items added or removed through it are not drawn until
            ' something else repaints the control.
            Return m_arrItems
        End Get
    End Property

    Public ReadOnly Property ItemsCount As Integer
        Get
            Return m_arrItems.Count
        End Get
    End Property

    Public ReadOnly Property FooterItem As RoundedListViewItem
        Get
            Return m_objFooterItem
        End Get
    End Property

    ''' <summary>The width that the columns share: the control's width less its border.</summary>
    Public ReadOnly Property ViewWidth As Integer
        Get
            Return Math.Max(0, Me.ClientSize.Width - 2)
        End Get
    End Property

    ''' <summary>Adds a column; one with the number and line of a column already there takes its place.</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal szSizeText As String, ByVal eAlign As StringAlignment, ByVal szHeader As String,
                      Optional ByVal eDataType As enumDataType = enumDataType.eString, Optional ByVal eType As eColType = eColType.eNormal)
        ' The width comes from the sample text measured in the control's Font, not in ListFont. A
        ' replacement keeps the old column's place in the list, so the layout order does not
        ' change.
        Dim objCol As New cColumn
        objCol.m_iCol = iCol
        objCol.m_iLine = iLine
        objCol.m_szSizeText = szSizeText
        objCol.m_eAlign = eAlign
        objCol.m_szHeader = szHeader
        objCol.m_eDataType = eDataType
        objCol.m_eColType = eType
        objCol.m_iWidth = TextRenderer.MeasureText(szSizeText, Me.Font).Width
        For iLoop As Integer = 0 To m_arrCols.Count - 1
            Dim objOld As cColumn = CType(m_arrCols(iLoop), cColumn)
            If objOld.m_iCol = iCol AndAlso objOld.m_iLine = iLine Then
                m_arrCols(iLoop) = objCol
                Exit Sub
            End If
        Next
        m_arrCols.Add(objCol)
    End Sub

    ''' <summary>Adds a text column of the kind eType (an entry, spin button or number column ...).</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal szSizeText As String, ByVal eAlign As StringAlignment, ByVal szHeader As String,
                      ByVal eType As eColType)
        AddCol(iCol, iLine, szSizeText, eAlign, szHeader, enumDataType.eString, eType)
    End Sub

    ''' <summary>Adds a column iWidth pixels wide; fitting the columns to the view keeps that width.</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal iWidth As Integer, ByVal eAlign As StringAlignment, ByVal szHeader As String)
        ' The sample text is empty, so fitting the columns to the view would give this column no
        ' share; marking it fixed keeps iWidth.
        AddCol(iCol, iLine, String.Empty, eAlign, szHeader)
        SetColSize(iCol, iWidth)
        FixedColWidth(iCol)
    End Sub

    ''' <summary>
    ''' Matches by number alone, whatever the line, and returns the first match; with one number on
    ''' two lines, the setters below only reach the column added first.
    ''' </summary>
    Private Function FindCol(ByVal iCol As Integer) As cColumn
        For Each objCol As cColumn In m_arrCols
            If objCol.m_iCol = iCol Then Return objCol
        Next
        Return Nothing
    End Function

    Public Sub ClearCols()
        ' Leaves the items and their cell values in place; only the layout is lost.
        m_arrCols.Clear()
        SafeInvalidate()
    End Sub

    Public Sub SetHeaderText(ByVal iCol As Integer, ByVal szText As String)
        Dim objCol As cColumn = FindCol(iCol)
        If objCol IsNot Nothing Then objCol.m_szHeader = szText
        SafeInvalidate()
    End Sub

    Public Sub SetColSize(ByVal iCol As Integer, ByVal iWidth As Integer)
        Dim objCol As cColumn = FindCol(iCol)
        If objCol IsNot Nothing Then objCol.m_iWidth = iWidth
        SafeInvalidate()
    End Sub

    Public Sub ResizeCol(ByVal iCol As Integer, ByVal iWidth As Integer)
        SetColSize(iCol, iWidth)
    End Sub

    ''' <summary>Keeps the column's width as it is when the other columns are fitted to the view.</summary>
    Public Sub FixedColWidth(ByVal iCol As Integer)
        Dim objCol As cColumn = FindCol(iCol)
        If objCol IsNot Nothing Then objCol.m_bFixedWidth = True
    End Sub

    ''' <summary>Fits the first iCols columns to the width of the view.</summary>
    Public Sub SizeToCols(ByVal iCols As Integer)
        m_iSizeToCols = iCols
        AutoSetColWidths()
    End Sub

    ''' <summary>Shares the view's width out over the columns in proportion to their sample text.</summary>
    Public Sub AutoSetColWidths()
        ' Fixed columns keep their widths and the rest share what is left in proportion to their
        ' sample text. For example, with a view 400 wide, one fixed column of 100 and samples of
        ' 60 and 90, the scale is 300 / 150 = 2, giving 120 and 180. Columns on different lines
        ' draw on one shared total.
        Dim iFixed As Integer = 0
        Dim iFree As Integer = 0
        For Each objCol As cColumn In m_arrCols
            Dim iSample As Integer = TextRenderer.MeasureText(objCol.m_szSizeText, Me.Font).Width
            If objCol.m_bFixedWidth Then iFixed += objCol.m_iWidth Else iFree += iSample
        Next
        ' When no free column has sample text (all fixed, or every sample empty), widths stay as
        ' they are, which also avoids dividing by zero.
        If iFree > 0 Then
            Dim dScale As Double = Math.Max(0, ViewWidth - iFixed) / iFree
            For Each objCol As cColumn In m_arrCols
                If Not objCol.m_bFixedWidth Then objCol.m_iWidth = CInt(TextRenderer.MeasureText(objCol.m_szSizeText, Me.Font).Width * dScale)
            Next
        End If
        SafeInvalidate()
    End Sub

    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        m_iToggleCol = iCol
        m_szToggleOn = szToggleOn
        m_szToggleOff = szToggleOff
        SafeInvalidate()
    End Sub

    Public Sub AddItem(ByVal objItem As RoundedListViewItem)
        m_arrItems.Add(objItem)
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' A list has at most one footer; a new one replaces the old. It is drawn only while
    ''' ShowFooters is set.
    ''' </summary>
    Public Sub AddFooterItem(ByVal objItem As RoundedListViewItem)
        m_objFooterItem = objItem
        SafeInvalidate()
    End Sub

    Public Sub RemoveItem(ByVal objItem As RoundedListViewItem)
        Dim iIndex As Integer = m_arrItems.IndexOf(objItem)
        If iIndex < 0 Then Exit Sub
        m_arrItems.RemoveAt(iIndex)
        ' Keeps the selection inside the list: removing the last item moves it to the new last
        ' item, or to -1 when the list is empty. OnItemSelChanged is not raised.
        If SelectedIndex >= m_arrItems.Count Then SelectedIndex = m_arrItems.Count - 1
        SafeInvalidate()
    End Sub

    Public Sub ClearItems()
        m_arrItems.Clear()
        m_objFooterItem = Nothing
        ' Removes the footer as well and resets the selection and scroll position, without raising
        ' OnItemSelChanged.
        SelectedIndex = -1
        TopIndex = 0
        SafeInvalidate()
    End Sub

    Public Function GetItems() As ArrayList
        ' A new list holding the same item objects, so the caller can reorder or filter it without
        ' touching the control.
        Return New ArrayList(m_arrItems)
    End Function

    Public Function HasIndex(ByVal iIndex As Integer) As Boolean
        Return iIndex >= 0 AndAlso iIndex < m_arrItems.Count
    End Function

    Public Property SelectedItem As RoundedListViewItem
        Get
            If HasIndex(SelectedIndex) Then Return CType(m_arrItems(SelectedIndex), RoundedListViewItem)
            Return Nothing
        End Get
        Set(ByVal value As RoundedListViewItem)
            SelectItemFromItem(value)
        End Set
    End Property

    ''' <summary>The items that are selected (in multi-select mode, every toggled item).</summary>
    Public Function SelectedItems() As ArrayList
        Dim arrSelected As New ArrayList
        ' In multi-select mode the result is the toggled items only, and is empty when nothing is
        ' toggled, even if a row is selected.
        If MultiSelectMode Then Return GetSelectedToggledItems()
        If SelectedItem IsNot Nothing Then arrSelected.Add(SelectedItem)
        Return arrSelected
    End Function

    ''' <summary>
    ''' Raises OnItemSelChanged on every call, even when the index is unchanged. An index of -1 (an
    ''' item not in the list) clears the selection and raises the event with no item.
    ''' </summary>
    Private Sub SelectIndex(ByVal iIndex As Integer, ByVal bScroll As Boolean)
        SelectedIndex = iIndex
        If bScroll AndAlso iIndex >= 0 Then EnsureVisible(iIndex)
        SafeInvalidate()
        RaiseEvent OnItemSelChanged(Me, New RoundedListviewEventArgs With {.Item = SelectedItem})
    End Sub

    Public Sub SelectItemFromItem(ByVal objItem As RoundedListViewItem)
        SelectIndex(m_arrItems.IndexOf(objItem), True)
    End Sub

    Public Sub SelectItemFromItem_NoScroll(ByVal objItem As RoundedListViewItem)
        SelectIndex(m_arrItems.IndexOf(objItem), False)
    End Sub

    Private Function IndexFromItemData(ByVal objData As Object, ByVal bData2 As Boolean) As Integer
        For iLoop As Integer = 0 To m_arrItems.Count - 1
            Dim objItem As RoundedListViewItem = CType(m_arrItems(iLoop), RoundedListViewItem)
            Dim objValue As Object = If(bData2, objItem.ItemData2, objItem.ItemData)
            ' Compares the text of both values, so the Integer 5 matches "5". Nothing on either
            ' side never matches. The first match wins.
            If objValue IsNot Nothing AndAlso objData IsNot Nothing AndAlso objValue.ToString() = objData.ToString() Then Return iLoop
        Next
        Return -1
    End Function

    Public Function SelectItemFromItemData(ByVal objData As Object) As Boolean
        Dim iIndex As Integer = IndexFromItemData(objData, False)
        ' When nothing matches, the selection is left as it was and False is returned.
        If iIndex >= 0 Then SelectIndex(iIndex, True)
        Return iIndex >= 0
    End Function

    Public Function SelectItemFromItemDataNoScroll(ByVal objData As Object) As Boolean
        Dim iIndex As Integer = IndexFromItemData(objData, False)
        If iIndex >= 0 Then SelectIndex(iIndex, False)
        Return iIndex >= 0
    End Function

    Public Function SelectItemFromItemData2NoScroll(ByVal objData As Object) As Boolean
        Dim iIndex As Integer = IndexFromItemData(objData, True)
        If iIndex >= 0 Then SelectIndex(iIndex, False)
        Return iIndex >= 0
    End Function

    Public Function HasItemData(ByVal objData As Object) As Boolean
        Return IndexFromItemData(objData, False) >= 0
    End Function

    Public Sub HilightFirstItem()
        If m_arrItems.Count > 0 Then SelectIndex(0, True)
    End Sub

    ''' <summary>
    ''' Clears toggles even on items with DisableItemToggle, unlike ToggleAll, and raises no event.
    ''' </summary>
    Public Sub unselectAll()
        SelectedIndex = -1
        For Each objItem As RoundedListViewItem In m_arrItems
            objItem.ToggleState = False
        Next
        SafeInvalidate()
    End Sub

    Public Sub SelectAll()
        ToggleAll(True)
    End Sub

    Public Sub ToggleAll(ByVal bState As Boolean)
        For Each objItem As RoundedListViewItem In m_arrItems
            If Not objItem.DisableItemToggle Then objItem.ToggleState = bState
        Next
        SafeInvalidate()
    End Sub

    Public Function GetSelectedToggledItems() As ArrayList
        Dim arrToggled As New ArrayList
        For Each objItem As RoundedListViewItem In m_arrItems
            If objItem.ToggleState Then arrToggled.Add(objItem)
        Next
        Return arrToggled
    End Function

    Public Function GetSelectedToggledItemsSorted(ByVal iCol As Integer, ByVal eOrder As RoundedListViewItem.eSortOrder) As ArrayList
        Dim arrToggled As ArrayList = GetSelectedToggledItems()
        ' Sorts only the returned list; Items keeps its order.
        arrToggled.Sort(New cItemComparer(iCol, eOrder))
        Return arrToggled
    End Function

    Public Sub Sort(ByVal iCol As Integer, ByVal eOrder As RoundedListViewItem.eSortOrder)
        ' The selected item is found again after sorting, so the selection follows the item rather
        ' than its old position. ArrayList.Sort is not stable, so items that compare equal can
        ' change places.
        Dim objSelected As RoundedListViewItem = SelectedItem
        m_arrItems.Sort(New cItemComparer(iCol, eOrder))
        SelectedIndex = m_arrItems.IndexOf(objSelected)
        SafeInvalidate()
    End Sub

    ''' <summary>Orders items by the first line of a column: numbers and dates by value, the rest as text.</summary>
    Private Class cItemComparer
        Implements IComparer

        Private m_iCol As Integer
        Private m_bDescending As Boolean

        Public Sub New(ByVal iCol As Integer, ByVal eOrder As RoundedListViewItem.eSortOrder)
            m_iCol = iCol
            ' The order is decided from the member's name, so only names containing "Desc" sort
            ' descending.
            m_bDescending = eOrder.ToString().IndexOf("Desc", StringComparison.OrdinalIgnoreCase) >= 0
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim objX As Object = CType(x, RoundedListViewItem).Item(m_iCol, 1)
            Dim objY As Object = CType(y, RoundedListViewItem).Item(m_iCol, 1)
            Dim iResult As Integer
            Dim dX, dY As Double
            Dim dtX, dtY As Date
            ' Both cells must parse as numbers to be compared as numbers, so "10" comes after "9";
            ' if either does not, dates are tried, and then case-insensitive text, where "10"
            ' comes before "9".
            If Double.TryParse(CStr(objX), dX) AndAlso Double.TryParse(CStr(objY), dY) Then
                iResult = dX.CompareTo(dY)
            ElseIf Date.TryParse(CStr(objX), dtX) AndAlso Date.TryParse(CStr(objY), dtY) Then
                iResult = dtX.CompareTo(dtY)
            Else
                iResult = String.Compare(CStr(objX), CStr(objY), StringComparison.CurrentCultureIgnoreCase)
            End If
            ' Negating the result reverses every comparison, so the descending order is the exact
            ' mirror of the ascending one.
            Return If(m_bDescending, -iResult, iResult)
        End Function
    End Class

    Public Sub ScrollToTop()
        TopIndex = 0
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Raises SearchCharsChanged but does not repaint; the filtered rows change on the next paint.
    ''' </summary>
    Public Sub ClearSearchChars()
        m_szSearchChars = String.Empty
        RaiseEvent SearchCharsChanged(Me, m_szSearchChars)
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    ''' <summary>
    ''' From another thread the call is moved to the control's own thread with Invoke and waits
    ''' there.
    ''' </summary>
    Public Sub SafeSetVisible(ByVal bVisible As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SafeSetVisible), bVisible)
        Else
            Me.Visible = bVisible
        End If
    End Sub

#Region "Drawing and pressing"
    ''' <summary>
    ''' Each key under the list is known by one of these strings; KeyText turns OK and CANCEL into
    ''' the captions shown, and the arrows are drawn as they stand.
    ''' </summary>
    Private Const KEY_UP As String = "^"
    Private Const KEY_DOWN As String = "v"
    Private Const KEY_OK As String = "OK"
    Private Const KEY_CANCEL As String = "CANCEL"
    ''' <summary>
    ''' 0 until a heading is pressed; it is set only by a heading press, so sorting from code shows
    ''' no marker on a heading.
    ''' </summary>
    Private m_iSortCol As Integer
    Private m_eSortOrder As RoundedListViewItem.eSortOrder
    Private m_dtLastSearchKey As Date
    Private m_bFlashOn As Boolean = True
    ''' <summary>
    ''' Each tick flips m_bFlashOn and repaints. DrawControl switches the timer on only while a
    ''' drawn row flashes.
    ''' </summary>
    Private WithEvents m_objFlashTimer As New Timer With {.Interval = 500}

    Public Sub New()
        Me.DoubleBuffered = True
        ' Selectable lets the control take focus when pressed, so the keys in OnKeyDown and
        ' OnKeyPress reach it.
        Me.SetStyle(ControlStyles.Selectable, True)
    End Sub

    Private ReadOnly Property ListFont As Font
        Get
            ' DefaultFontName and DefaultFontSize replace the control's font name and size only
            ' when set: an empty name or a size of 0 or less falls back.
            Return cFonts.SharedFont(If(String.IsNullOrEmpty(DefaultFontName), Me.Font.Name, DefaultFontName), If(DefaultFontSize > 0, DefaultFontSize, Me.Font.Size), FontStyle.Regular)
        End Get
    End Property

    Private ReadOnly Property LineHeight As Integer
        Get
            ' Four pixels are added to the font height as room between lines.
            Return ListFont.Height + 4
        End Get
    End Property

    Private ReadOnly Property LinesPerRow As Integer
        Get
            Dim iLines As Integer = 1
            For Each objCol As cColumn In m_arrCols
                iLines = Math.Max(iLines, objCol.m_iLine)
            Next
            Return iLines
        End Get
    End Property

    Private ReadOnly Property RowHeight As Integer
        Get
            ' For example, with a font 16 high, lines are 20, so two lines with a padding of 6
            ' give rows of 46.
            Return LinesPerRow * LineHeight + Math.Max(0, ItemPadding)
        End Get
    End Property

    Private ReadOnly Property KeyBarHeight As Integer
        Get
            ' The key bar takes room only when some keys are shown, and then at least 40 pixels or
            ' two lines.
            If Not (ShowOkCancelKeys OrElse ShowScrollKeys) Then Return 0
            Return Math.Max(40, LineHeight * 2)
        End Get
    End Property

    Private ReadOnly Property HeaderArea As Rectangle
        Get
            If Not ShowHeaders Then Return New Rectangle(0, 0, Me.ClientSize.Width, 0)
            ' Never shorter than a row's lines, so each heading sits on the same line as the
            ' column it names.
            Return New Rectangle(0, 0, Me.ClientSize.Width, Math.Max(If(HeaderHeight > 0, HeaderHeight, LineHeight), LinesPerRow * LineHeight))
        End Get
    End Property

    Private ReadOnly Property FooterArea As Rectangle
        Get
            ' The footer takes a row's height and sits just above the key bar; without a footer
            ' item it has no height.
            Dim iHeight As Integer = If(ShowFooters AndAlso m_objFooterItem IsNot Nothing, RowHeight, 0)
            Return New Rectangle(0, Me.ClientSize.Height - KeyBarHeight - iHeight, Me.ClientSize.Width, iHeight)
        End Get
    End Property

    Private ReadOnly Property RowsArea As Rectangle
        Get
            Dim iTop As Integer = HeaderArea.Bottom
            ' The rows fill what lies between the heading and the footer; a control too short for
            ' both gives a height of 0.
            Return New Rectangle(0, iTop, Me.ClientSize.Width, Math.Max(0, FooterArea.Top - iTop))
        End Get
    End Property

    Private ReadOnly Property VisibleRows As Integer
        Get
            ' Only whole rows count, and never fewer than 1: a rows area of 300 with rows of 46
            ' gives 6.
            Return Math.Max(1, RowsArea.Height \ Math.Max(1, RowHeight))
        End Get
    End Property

    ''' <summary>The items shown: all of them, or with a filtered search those whose search column holds the typed text.</summary>
    Private Function ShownItems() As List(Of RoundedListViewItem)
        Dim arrShown As New List(Of RoundedListViewItem)
        For Each objItem As RoundedListViewItem In m_arrItems
            ' Filters only with UseFilteredSearch and some typed text, keeping rows whose search
            ' column contains it anywhere, ignoring case. The footer item is never in this list.
            If Not UseFilteredSearch OrElse m_szSearchChars.Length = 0 OrElse
               CStr(objItem.Item(SearchCol, 1)).IndexOf(m_szSearchChars, StringComparison.CurrentCultureIgnoreCase) >= 0 Then arrShown.Add(objItem)
        Next
        Return arrShown
    End Function

    ''' <summary>Scrolls so that item iIndex (of Items) is in view.</summary>
    Private Sub EnsureVisible(ByVal iIndex As Integer)
        If iIndex < 0 OrElse iIndex >= m_arrItems.Count Then Exit Sub
        ' The position is found among the rows shown, so an item hidden by the filter leaves the
        ' scroll position as it was.
        Dim iPos As Integer = ShownItems().IndexOf(CType(m_arrItems(iIndex), RoundedListViewItem))
        If iPos < 0 Then Exit Sub
        If iPos < TopIndex Then TopIndex = iPos
        If iPos >= TopIndex + VisibleRows Then TopIndex = iPos - VisibleRows + 1
    End Sub

    ''' <summary>Moves the first row shown by iRows, within the list.</summary>
    Private Sub ScrollBy(ByVal iRows As Integer)
        ' Clamped so the last page stays full: with 20 rows shown and 6 visible, TopIndex stops at
        ' 14. With fewer rows than fit, it stays 0.
        TopIndex = Math.Max(0, Math.Min(TopIndex + iRows, ShownItems().Count - VisibleRows))
        SafeInvalidate()
    End Sub

    ''' <summary>The rectangle of each column of a row whose top is iTop, one band of iLineHeight a line.</summary>
    Private Function ColRects(ByVal iTop As Integer, ByVal iLineHeight As Integer) As List(Of KeyValuePair(Of cColumn, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of cColumn, Rectangle))
        Dim objLefts As New Dictionary(Of Integer, Integer)
        For Each objCol As cColumn In m_arrCols
            Dim iLeft As Integer = 2
            If objLefts.ContainsKey(objCol.m_iLine) Then iLeft = objLefts(objCol.m_iLine)
            arrRects.Add(New KeyValuePair(Of cColumn, Rectangle)(objCol, New Rectangle(iLeft, iTop + (Math.Max(1, objCol.m_iLine) - 1) * iLineHeight, ColWidth(objCol), iLineHeight)))
            objLefts(objCol.m_iLine) = iLeft + ColWidth(objCol)
        Next
        Return arrRects
    End Function

    ''' <summary>A column's width as drawn: the one ResizeColNo names takes what the view leaves after the other columns on its line.</summary>
    Private Function ColWidth(ByVal objCol As cColumn) As Integer
        ' For example, with a view 400 wide and other columns of 100 and 80 on its line, the
        ' resize column is drawn 220 wide, unless its own width is larger.
        If ResizeColNo < 1 OrElse objCol.m_iCol <> ResizeColNo Then Return objCol.m_iWidth
        Dim iOthers As Integer = 0
        For Each objOther As cColumn In m_arrCols
            If objOther IsNot objCol AndAlso objOther.m_iLine = objCol.m_iLine Then iOthers += objOther.m_iWidth
        Next
        Return Math.Max(objCol.m_iWidth, ViewWidth - iOthers)
    End Function

    Private Shared Function IsSpinCol(ByVal objCol As cColumn) As Boolean
        Return objCol.m_eColType = eColType.SpinButton OrElse objCol.m_eColType = eColType.eFonticBox
    End Function

    ''' <summary>The keys under the list: scroll keys on the left, OK and Cancel on the right.</summary>
    Private Function KeyRects() As List(Of KeyValuePair(Of String, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of String, Rectangle))
        Dim iHeight As Integer = KeyBarHeight
        If iHeight = 0 Then Return arrRects
        ' Each key is a quarter of the width, at most 160: a width of 600 gives 150. Scroll keys
        ' take the two left quarters, OK and Cancel the two right ones, each inset by 3 pixels.
        Dim iWidth As Integer = Math.Min(160, Me.ClientSize.Width \ 4)
        Dim iTop As Integer = Me.ClientSize.Height - iHeight + 3
        If ShowScrollKeys Then
            arrRects.Add(New KeyValuePair(Of String, Rectangle)(KEY_UP, New Rectangle(3, iTop, iWidth - 6, iHeight - 6)))
            arrRects.Add(New KeyValuePair(Of String, Rectangle)(KEY_DOWN, New Rectangle(iWidth + 3, iTop, iWidth - 6, iHeight - 6)))
        End If
        If ShowOkCancelKeys Then
            arrRects.Add(New KeyValuePair(Of String, Rectangle)(KEY_OK, New Rectangle(Me.ClientSize.Width - 2 * iWidth + 3, iTop, iWidth - 6, iHeight - 6)))
            arrRects.Add(New KeyValuePair(Of String, Rectangle)(KEY_CANCEL, New Rectangle(Me.ClientSize.Width - iWidth + 3, iTop, iWidth - 6, iHeight - 6)))
        End If
        Return arrRects
    End Function

    Private Function KeyText(ByVal szKey As String) As String
        Select Case szKey
            Case KEY_OK : Return If(String.IsNullOrEmpty(OKButtonText), "OK", OKButtonText)
            ' Without a caption set, the keys read OK and ESC.
            Case KEY_CANCEL : Return If(String.IsNullOrEmpty(CancelButtonText), "ESC", CancelButtonText)
        End Select
        Return szKey
    End Function

    ''' <summary>Black or white, whichever reads on the colour.</summary>
    Private Shared Function TextOn(ByVal objBack As Color) As Color
        ' GetBrightness runs from 0 to 1, so dark colours get white text and light ones black.
        Return If(objBack.GetBrightness() < 0.5, Color.White, Color.Black)
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        ' A colour with alpha 0, including the default Color.Empty, means no colour was set, so
        ' the window colour is used.
        Dim objBack As Color = If(BackGroundColour.A = 0, SystemColors.Window, BackGroundColour)
        g.Clear(objBack)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim objFont As Font = ListFont
        Dim objFore As Color = TextOn(objBack)
        Using objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap},
              objLine As New Pen(OpacityMix(objBack, objFore, 30))
            If ShowHeaders Then
                Dim objHeader As Rectangle = HeaderArea
                Dim objBold As Font = cFonts.SharedFont(objFont.Name, objFont.Size, FontStyle.Bold)
                Using objBrush As New SolidBrush(OpacityMix(objBack, objFore, 15)), objText As New SolidBrush(objFore)
                    g.FillRectangle(objBrush, objHeader)
                    ' Headings are laid out by ColRects like the rows, with one line of the
                    ' heading's height for each line of a row.
                    For Each objPair As KeyValuePair(Of cColumn, Rectangle) In ColRects(objHeader.Top, objHeader.Height \ LinesPerRow)
                        objFormat.Alignment = objPair.Key.m_eAlign
                        Dim szHeader As String = If(objPair.Key.m_szHeader, String.Empty)
                        ' The marker follows the heading text: " v" for descending and " ^" for
                        ' ascending.
                        If m_iSortCol > 0 AndAlso objPair.Key.m_iCol = m_iSortCol Then szHeader &= If(m_eSortOrder = RoundedListViewItem.eSortOrder.Descending, " v", " ^")
                        g.DrawString(szHeader, objBold, objText, objPair.Value, objFormat)
                    Next
                End Using
            End If
            Dim arrShown As List(Of RoundedListViewItem) = ShownItems()
            Dim objArea As Rectangle = RowsArea
            ' Pulled back on each paint so that, after rows are removed or filtered out, the last
            ' page stays full and TopIndex never points past the end.
            TopIndex = Math.Max(0, Math.Min(TopIndex, arrShown.Count - VisibleRows))
            ' The text sits in the middle of the rows area and only when no row is shown; the rows
            ' loop then draws nothing.
            If arrShown.Count = 0 AndAlso Not String.IsNullOrEmpty(NoRecordsText) Then
                objFormat.Alignment = StringAlignment.Center
                Using objText As New SolidBrush(objFore)
                    g.DrawString(NoRecordsText, objFont, objText, objArea, objFormat)
                End Using
            End If
            Dim bFlash As Boolean = False
            For iRow As Integer = 0 To VisibleRows - 1
                Dim iPos As Integer = CInt(TopIndex) + iRow
                If iPos >= arrShown.Count Then Exit For
                Dim objItem As RoundedListViewItem = arrShown(iPos)
                bFlash = bFlash OrElse objItem.FlashLine
                ' A row is highlighted when it is the selected one and AllowHilightItem is set, or
                ' when it is toggled in a multi mode while the list has no toggle column to show
                ' its state.
                Dim bHilight As Boolean = (AllowHilightItem AndAlso objItem Is SelectedItem) OrElse
                                          (objItem.ToggleState AndAlso m_iToggleCol = 0 AndAlso (MultiToggleMode OrElse MultiSelectMode))
                ' During the off half of the flash, a flashing row swaps between highlighted and
                ' plain.
                If objItem.FlashLine AndAlso Not m_bFlashOn Then bHilight = Not bHilight
                DrawRow(g, objItem, objArea.Top + iRow * RowHeight, bHilight, objFore, objFormat)
                ' A separator is drawn on the bottom pixel of each row, inside its height.
                g.DrawLine(objLine, 0, objArea.Top + (iRow + 1) * RowHeight - 1, Me.ClientSize.Width, objArea.Top + (iRow + 1) * RowHeight - 1)
            Next
            ' Only rows drawn in this pass count, so the timer stops once the flashing rows scroll
            ' out of view.
            If bFlash <> m_objFlashTimer.Enabled Then m_objFlashTimer.Enabled = bFlash
            If FooterArea.Height > 0 Then
                Using objBrush As New SolidBrush(OpacityMix(objBack, objFore, 15))
                    g.FillRectangle(objBrush, FooterArea)
                End Using
                ' The footer is never highlighted, and DrawRow leaves its toggle column as plain
                ' text.
                DrawRow(g, m_objFooterItem, FooterArea.Top, False, objFore, objFormat)
            End If
            objFormat.Alignment = StringAlignment.Center
            For Each objPair As KeyValuePair(Of String, Rectangle) In KeyRects()
                Using objBrush As New SolidBrush(SystemColors.Control), objText As New SolidBrush(SystemColors.ControlText)
                    FillRoundedRectangle(objBrush, 6, objPair.Value, g)
                    g.DrawString(KeyText(objPair.Key), objFont, objText, objPair.Value, objFormat)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Draws one row (a highlighted one in the highlight colours, over its row colour): each column's text (or image), the toggle column's text or box, and a spin column's - and + keys.</summary>
    Private Sub DrawRow(ByVal g As Graphics, ByVal objItem As RoundedListViewItem, ByVal iTop As Integer, ByVal bHilight As Boolean,
                        ByVal objFore As Color, ByVal objFormat As StringFormat)
        ' A highlight fills the whole width of the row and replaces the text colour for every
        ' column.
        If bHilight Then
            Using objBrush As New SolidBrush(HilightBackColour)
                g.FillRectangle(objBrush, New Rectangle(0, iTop, Me.ClientSize.Width, RowHeight))
            End Using
            objFore = HilightForeColour
        End If
        ' Lines start half the padding below the row's top; OnMouseClick uses the same offset to
        ' find the column pressed.
        For Each objPair As KeyValuePair(Of cColumn, Rectangle) In ColRects(iTop + Math.Max(0, ItemPadding) \ 2, LineHeight)
            Dim objCol As cColumn = objPair.Key
            Dim objRect As Rectangle = objPair.Value
            ' The line's bold setting picks the font for every column on that line.
            Dim objFont As Font = cFonts.SharedFont(ListFont.Name, ListFont.Size, If(objItem.RowBold(objCol.m_iLine), FontStyle.Bold, FontStyle.Regular))
            If TypeOf objItem.Item(objCol.m_iCol, objCol.m_iLine) Is Image Then
                ' An image cell (a photo, a note's picture) is drawn whole, centred, as large as its column and the row's height let it be.
                Dim objImage As Image = CType(objItem.Item(objCol.m_iCol, objCol.m_iLine), Image)
                Dim iPadding As Integer = Math.Max(0, ItemPadding)
                ' The scale fits the image into the column's width and into the line's height plus
                ' the padding. For example, a 200 by 52 image in a column 100 by 20 with padding 6
                ' scales by min(0.5, 26/52) = 0.5, giving 100 by 26, centred and spreading into
                ' the padding.
                Dim dScale As Double = Math.Min(objRect.Width / objImage.Width, (objRect.Height + iPadding) / objImage.Height)
                Dim objSize As New Size(CInt(objImage.Width * dScale), CInt(objImage.Height * dScale))
                g.DrawImage(objImage, New Rectangle(objRect.Left + (objRect.Width - objSize.Width) \ 2, objRect.Top - iPadding \ 2 + (objRect.Height + iPadding - objSize.Height) \ 2, objSize.Width, objSize.Height))
                Continue For
            End If
            Dim szText As String = CStr(If(objItem.Item(objCol.m_iCol, objCol.m_iLine), String.Empty))
            ' The row colour of a line is used only when the row is not highlighted.
            Using objText As New SolidBrush(If(bHilight, objFore, objItem.RowColour(objCol.m_iLine, objFore))), objPen As New Pen(objFore)
                objFormat.Alignment = objCol.m_eAlign
                ' The footer is kept out so its cells in the toggle column show their own text.
                If m_iToggleCol > 0 AndAlso objCol.m_iCol = m_iToggleCol AndAlso objItem IsNot m_objFooterItem Then
                    If WantGraphicToggle Then
                        ' The box is the smaller side of the cell less 6, at least 4, and the tick
                        ' is a line through three points inside it.
                        Dim iSize As Integer = Math.Max(4, Math.Min(objRect.Height, objRect.Width) - 6)
                        Dim objBox As New Rectangle(objRect.Left + 3, objRect.Top + (objRect.Height - iSize) \ 2, iSize, iSize)
                        g.DrawRectangle(objPen, objBox)
                        If objItem.ToggleState Then g.DrawLines(objPen, {New Point(objBox.Left + 2, objBox.Top + iSize \ 2), New Point(objBox.Left + iSize \ 2 - 1, objBox.Bottom - 3), New Point(objBox.Right - 2, objBox.Top + 2)})
                        Continue For
                    End If
                    szText = If(objItem.ToggleState, m_szToggleOn, m_szToggleOff)
                ElseIf IsSpinCol(objCol) Then
                    ' Each key is square when there is room: a cell 90 wide and 20 high gets keys
                    ' 20 wide, leaving 50 for the value between them. OnMouseClick reckons key
                    ' width the same way.
                    Dim iKey As Integer = Math.Min(objRect.Height, objRect.Width \ 3)
                    g.DrawRectangle(objPen, objRect.Left, objRect.Top + 1, iKey - 1, objRect.Height - 3)
                    g.DrawRectangle(objPen, objRect.Right - iKey, objRect.Top + 1, iKey - 1, objRect.Height - 3)
                    objFormat.Alignment = StringAlignment.Center
                    g.DrawString("-", objFont, objText, New Rectangle(objRect.Left, objRect.Top, iKey, objRect.Height), objFormat)
                    g.DrawString("+", objFont, objText, New Rectangle(objRect.Right - iKey, objRect.Top, iKey, objRect.Height), objFormat)
                    ' The value is then drawn only between the two keys, centred.
                    objRect = New Rectangle(objRect.Left + iKey, objRect.Top, Math.Max(1, objRect.Width - 2 * iKey), objRect.Height)
                ElseIf objCol.m_eColType = eColType.NumberCol OrElse objCol.m_eColType = eColType.eEntry Then
                    g.DrawRectangle(objPen, objRect.Left, objRect.Top + 1, Math.Max(1, objRect.Width - 4), objRect.Height - 3)
                End If
                g.DrawString(szText, objFont, objText, objRect, objFormat)
            End Using
        Next
    End Sub

    Private Sub m_objFlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objFlashTimer.Tick
        m_bFlashOn = Not m_bFlashOn
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Widths are fitted again only after SizeToCols has set a count; otherwise the columns keep
    ''' their widths.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If m_iSizeToCols > 0 Then AutoSetColWidths()
        SafeInvalidate()
    End Sub

    ''' <summary>The position among the items shown of the row at a point, or -1.</summary>
    Private Function HitRow(ByVal objPoint As Point) As Integer
        Dim objArea As Rectangle = RowsArea
        If Not objArea.Contains(objPoint) Then Return -1
        ' Integer division maps a point to the row under it, counted from TopIndex; a point in the
        ' empty space below the last row gives -1.
        Dim iPos As Integer = CInt(TopIndex) + (objPoint.Y - objArea.Top) \ Math.Max(1, RowHeight)
        Return If(iPos < ShownItems().Count, iPos, -1)
    End Function

    ''' <summary>The column (and its rectangle) at a point of a row or heading whose top is iTop.</summary>
    Private Function HitCol(ByVal iTop As Integer, ByVal iLineHeight As Integer, ByVal objPoint As Point, ByRef objRect As Rectangle) As cColumn
        For Each objPair As KeyValuePair(Of cColumn, Rectangle) In ColRects(iTop, iLineHeight)
            If objPair.Value.Contains(objPoint) Then
                objRect = objPair.Value
                Return objPair.Key
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' m_iDragY is -1 when no drag can begin; m_lDragTop is the TopIndex when the press began, so
    ''' the move is measured from there and not added up step by step.
    ''' </summary>
    Private m_iDragY As Integer = -1
    Private m_lDragTop As Long
    Private m_bDragged As Boolean

    ''' <summary>With EnableKineticScroll a press on the rows may begin a drag that scrolls them.</summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        m_bDragged = False
        ' Only a press inside the rows area can start a drag.
        m_iDragY = If(EnableKineticScroll AndAlso RowsArea.Contains(e.Location), e.Y, -1)
        m_lDragTop = TopIndex
    End Sub

    ''' <summary>The rows follow the finger, a row for each row height it has moved.</summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If m_iDragY < 0 OrElse e.Button <> MouseButtons.Left Then Exit Sub
        ' Integer division scrolls a row for each full row height moved: with rows of 46, moving
        ' up 100 pixels scrolls down 2 rows.
        Dim iRows As Integer = (m_iDragY - e.Y) \ Math.Max(1, RowHeight)
        ' Once the finger has moved a full row, m_bDragged stays set until the next press, so
        ' coming back to the start still does not count as a click.
        If iRows = 0 AndAlso Not m_bDragged Then Exit Sub
        m_bDragged = True
        ' Clamped like ScrollBy so the drag cannot scroll past either end.
        Dim lTop As Long = Math.Max(0, Math.Min(m_lDragTop + iRows, ShownItems().Count - VisibleRows))
        If lTop <> TopIndex Then
            TopIndex = lTop
            SafeInvalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_iDragY = -1
    End Sub

    ''' <summary>A press on a key, heading or row (not the end of a drag that scrolled the rows).</summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' A press that ended a drag does nothing more, so scrolling does not also select or toggle
        ' a row.
        If m_bDragged Then Exit Sub
        ' Taking focus here lets typing and the arrow keys reach this control after a press.
        Me.Focus()
        Dim objRect As Rectangle
        ' Keys are checked first; they lie below the footer, so they never overlap a row.
        For Each objPair As KeyValuePair(Of String, Rectangle) In KeyRects()
            If objPair.Value.Contains(e.Location) Then
                PressKey(objPair.Key)
                Exit Sub
            End If
        Next
        If HeaderArea.Contains(e.Location) Then
            ' The heading's columns are found with the same top and line height that DrawControl
            ' used to draw them.
            Dim objHeaderCol As cColumn = HitCol(0, HeaderArea.Height \ LinesPerRow, e.Location, objRect)
            If AllowSort AndAlso objHeaderCol IsNot Nothing Then
                If Not BeepDisabled Then Sounds.KeyClick()
                ' For example, pressing column 2 twice sorts it ascending and then descending;
                ' pressing column 3 next sorts that one ascending.
                m_eSortOrder = If(m_iSortCol = objHeaderCol.m_iCol AndAlso m_eSortOrder <> RoundedListViewItem.eSortOrder.Descending,
                                  RoundedListViewItem.eSortOrder.Descending, RoundedListViewItem.eSortOrder.Ascending)
                m_iSortCol = objHeaderCol.m_iCol
                Sort(m_iSortCol, m_eSortOrder)
                RaiseEvent OnSort(Me, New RoundedListViewSortArgs With {.SortCol = m_iSortCol, .SortOrder = m_eSortOrder})
            End If
            Exit Sub
        End If
        Dim iPos As Integer = HitRow(e.Location)
        If iPos < 0 Then Exit Sub
        Dim objItem As RoundedListViewItem = ShownItems()(iPos)
        If Not BeepDisabled Then Sounds.KeyClick()
        ' The row's top is worked out as DrawRow placed it, with half the padding added, so HitCol
        ' finds the cell that was drawn under the finger.
        Dim iRowTop As Integer = RowsArea.Top + (iPos - CInt(TopIndex)) * RowHeight + Math.Max(0, ItemPadding) \ 2
        Dim objCol As cColumn = HitCol(iRowTop, LineHeight, e.Location, objRect)
        ' The row is selected before anything else happens, without scrolling, and
        ' OnItemSelChanged is raised.
        SelectIndex(m_arrItems.IndexOf(objItem), False)
        If objCol IsNot Nothing AndAlso IsSpinCol(objCol) Then
            Dim iKey As Integer = Math.Min(objRect.Height, objRect.Width \ 3)
            ' Val reads the number at the start of the text: "3 x" gives 3 and text with no number
            ' gives 0.
            Dim dValue As Double = Val(CStr(objItem.Item(objCol.m_iCol, objCol.m_iLine)))
            ' Only the left key subtracts 1 and only the right key adds 1; a press on the value
            ' between them changes nothing.
            If e.X < objRect.Left + iKey Then ChangeQty(objItem, objCol, dValue - 1)
            If e.X >= objRect.Right - iKey Then ChangeQty(objItem, objCol, dValue + 1)
        ElseIf objCol IsNot Nothing AndAlso (objCol.m_eColType = eColType.NumberCol OrElse objCol.m_eColType = eColType.eEntry) Then
            ' The keypad opens on the cell's current text; a result of Nothing leaves the cell as
            ' it was.
            Dim szValue As String = InputBox.ShowKeypadPopup(Me, objCol.m_szHeader, CStr(objItem.Item(objCol.m_iCol, objCol.m_iLine)), 0,
                                                                SystemColors.Control, SystemColors.ControlLight, SystemColors.ControlText, ButtonTheme, BeepDisabled)
            If szValue IsNot Nothing Then ChangeQty(objItem, objCol, Val(szValue))
        ElseIf (MultiToggleMode OrElse MultiSelectMode OrElse m_iToggleCol > 0) AndAlso Not objItem.DisableItemToggle Then
            If objItem.SelectAllItem Then ToggleAll(Not objItem.ToggleState) Else objItem.ToggleState = Not objItem.ToggleState
            SafeInvalidate()
        End If
        ' Raised after every press on a row, whatever the press did.
        RaiseEvent ItemClicked(Me, New RoundedListviewEventArgs With {.Item = objItem, .ColSelected = m_arrCols.IndexOf(objCol)})
    End Sub

    ''' <summary>A quantity cell set to a new value within its bounds, unless the screen cancels the change.</summary>
    Private Sub ChangeQty(ByVal objItem As RoundedListViewItem, ByVal objCol As cColumn, ByVal dValue As Double)
        ' The new value is clamped to the cell's bounds: with a minimum of 0, pressing - on a cell
        ' holding 0 asks for -1, clamps to 0, and since that equals the cell's text, nothing is
        ' raised.
        dValue = Math.Max(objItem.MinVal(objCol.m_iCol, objCol.m_iLine), Math.Min(objItem.MaxVal(objCol.m_iCol, objCol.m_iLine), dValue))
        Dim objArgs As New RoundedListviewEventArgs With {.Item = objItem, .ColSelected = m_arrCols.IndexOf(objCol), .NewValue = dValue.ToString()}
        ' Values are compared as text, so a cell holding "2.0" set to 2 counts as a change ("2").
        If objArgs.NewValue = CStr(objItem.Item(objCol.m_iCol, objCol.m_iLine)) Then Exit Sub
        RaiseEvent OnItemQtyChanged(Me, objArgs)
        ' The cell gets NewValue as the handler left it, which lets a screen store a value other
        ' than the one asked for.
        If Not objArgs.Cancel Then objItem.SetItem(objCol.m_iCol, objCol.m_iLine, objArgs.NewValue)
        SafeInvalidate()
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim iPos As Integer = HitRow(e.Location)
        ' Double clicks on rows only; the item comes from the shown rows, so a filtered list gives
        ' the row under the pointer.
        If Not DisableDoubleClick AndAlso iPos >= 0 Then RaiseEvent OnItemDoubleClicked(Me, New RoundedListviewEventArgs With {.Item = ShownItems()(iPos)})
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Each notch of the wheel moves three rows: upwards (a positive delta) shows earlier rows.
        ScrollBy(If(e.Delta > 0, -3, 3))
    End Sub

    ''' <summary>The keys under the list: a page up or down, OK and Cancel (with the selected item).</summary>
    Private Sub PressKey(ByVal szKey As String)
        If Not BeepDisabled Then Sounds.KeyClick()
        Select Case szKey
            ' The scroll keys move a page of visible rows without changing the selection.
            Case KEY_UP : ScrollBy(-VisibleRows)
            Case KEY_DOWN : ScrollBy(VisibleRows)
            ' OK and Cancel pass the selected item, which is Nothing when no row is selected.
            Case KEY_OK : RaiseEvent OnOkPressed(Me, New RoundedListviewEventArgs With {.Item = SelectedItem})
            Case KEY_CANCEL : RaiseEvent OnCancelPressed(Me, New RoundedListviewEventArgs With {.Item = SelectedItem})
        End Select
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            ' Returning True makes these keys reach OnKeyDown instead of being used by the form to
            ' move focus or press its buttons.
            Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Enter, Keys.Escape : Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>Up and down move the selection, Enter is OK and Escape is Cancel.</summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim arrShown As List(Of RoundedListViewItem) = ShownItems()
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown
                If arrShown.Count = 0 Then Exit Sub
                Dim iStep As Integer = If(e.KeyCode = Keys.Up, -1, If(e.KeyCode = Keys.Down, 1, If(e.KeyCode = Keys.PageUp, -VisibleRows, VisibleRows)))
                ' With no row selected IndexOf gives -1, so Down selects the first row and
                ' PageDown the row at VisibleRows - 1. The result is clamped to the shown rows.
                Dim iPos As Integer = Math.Max(0, Math.Min(arrShown.Count - 1, arrShown.IndexOf(SelectedItem) + iStep))
                SelectIndex(m_arrItems.IndexOf(arrShown(iPos)), True)
            Case Keys.Enter : PressKey(KEY_OK)
            Case Keys.Escape : PressKey(KEY_CANCEL)
        End Select
    End Sub

    ''' <summary>
    ''' A typed character adds to the search text (begun afresh after ClearBufferDelay seconds
    ''' without a key) and selects the first item whose search column begins with it.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' Control characters such as Backspace and Enter are left out of the search text.
        If Char.IsControl(e.KeyChar) Then Exit Sub
        ' The gap is measured since the last key typed; the first key ever typed always counts as
        ' a long gap.
        If ClearBufferDelay > 0 AndAlso (Date.Now - m_dtLastSearchKey).TotalSeconds > ClearBufferDelay Then m_szSearchChars = String.Empty
        m_dtLastSearchKey = Date.Now
        m_szSearchChars &= e.KeyChar
        RaiseEvent SearchCharsChanged(Me, m_szSearchChars)
        ' Scrolls back to the top before searching; SelectItemFromItem then scrolls the found row
        ' into view.
        TopIndex = 0
        For Each objItem As RoundedListViewItem In ShownItems()
            ' The selection looks for text the cell begins with, while the filter in ShownItems
            ' keeps text found anywhere in the cell.
            If CStr(objItem.Item(SearchCol, 1)).StartsWith(m_szSearchChars, StringComparison.CurrentCultureIgnoreCase) Then
                SelectItemFromItem(objItem)
                Exit For
            End If
        Next
        SafeInvalidate()
        ' Marks the key as used so no other handler takes the same character.
        e.Handled = True
    End Sub
#End Region
End Class
