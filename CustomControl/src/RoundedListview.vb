Public Class RoundedListview
    Inherits UserControl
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

    Public Enum enumDataType
        eString
        eValue
        eNumeric
        eDate
    End Enum

    Public Class RoundedListViewItem
        Public Enum eSortOrder
            Ascending
            eDateLongTime
            eAscending
        End Enum

        Public Property DisableItemToggle As Boolean
        Public Property FlashLine As Boolean
        Public Property ItemData As Object
        Public Property ItemData2 As Object
        Public Property ItemData3 As Object
        Public Property OriginalToggleState As Object
        Public Property SelectAllItem As Boolean
        Public Property ToggleState As Boolean

        ''' <summary>The text of each cell, keyed by column and line (a row can be several lines high).</summary>
        Private m_objCells As New Dictionary(Of Long, Object)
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

        Public ReadOnly Property LongItemData As Long
            Get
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
    Public Property AllowSort As Boolean
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonTheme As fsButton.Themes
    Public Property CancelButtonText As String
    Public Property ClearBufferDelay As Integer
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DisableDoubleClick As Boolean
    Public Property EnableKineticScroll As Boolean
    Public Property HeaderHeight As Integer
    Public Property HilightBackColour As Color
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property NoRecordsText As String
    Public Property OKButtonText As String
    Public Property ResizeColNo As Integer
    Public Property SearchCol As Integer
    Public Property SelectedIndex As Integer
    Public Property ShowFooters As Boolean
    Public Property ShowHeaders As Boolean
    Public Property ShowOkCancelKeys As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property TopIndex As Long
    Public Property UseFilteredSearch As Boolean
    Public Property WantGraphicToggle As Boolean

    ''' <summary>One column: its position, the sample text that sets its width, alignment and heading.</summary>
    Public Class cColumn
        Public m_iCol As Integer
        Public m_iLine As Integer
        Public m_szSizeText As String
        Public m_eAlign As StringAlignment
        Public m_szHeader As String
        Public m_eDataType As enumDataType
        Public m_eColType As eColType
        Public m_iWidth As Integer
        Public m_bFixedWidth As Boolean
    End Class

    Private m_arrItems As New ArrayList
    Private m_arrCols As New ArrayList
    Private m_objFooterItem As RoundedListViewItem = Nothing
    Private m_iToggleCol As Integer = 0
    Private m_szToggleOn As String = String.Empty
    Private m_szToggleOff As String = String.Empty
    Private m_iSizeToCols As Integer = 0
    Private m_szSearchChars As String = String.Empty

    Public ReadOnly Property Items As ArrayList
        Get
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

    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal szSizeText As String, ByVal eAlign As StringAlignment, ByVal szHeader As String,
                      Optional ByVal eDataType As enumDataType = enumDataType.eString, Optional ByVal eType As eColType = eColType.eNormal)
        Dim objCol As New cColumn
        objCol.m_iCol = iCol
        objCol.m_iLine = iLine
        objCol.m_szSizeText = szSizeText
        objCol.m_eAlign = eAlign
        objCol.m_szHeader = szHeader
        objCol.m_eDataType = eDataType
        objCol.m_eColType = eType
        objCol.m_iWidth = TextRenderer.MeasureText(szSizeText, Me.Font).Width
        m_arrCols.Add(objCol)
    End Sub

    ''' <summary>Adds a text column of the kind eType (an entry, spin button or number column ...).</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal szSizeText As String, ByVal eAlign As StringAlignment, ByVal szHeader As String,
                      ByVal eType As eColType)
        AddCol(iCol, iLine, szSizeText, eAlign, szHeader, enumDataType.eString, eType)
    End Sub

    ''' <summary>Adds a column iWidth pixels wide; fitting the columns to the view keeps that width.</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iLine As Integer, ByVal iWidth As Integer, ByVal eAlign As StringAlignment, ByVal szHeader As String)
        AddCol(iCol, iLine, String.Empty, eAlign, szHeader)
        SetColSize(iCol, iWidth)
        FixedColWidth(iCol)
    End Sub

    Private Function FindCol(ByVal iCol As Integer) As cColumn
        For Each objCol As cColumn In m_arrCols
            If objCol.m_iCol = iCol Then Return objCol
        Next
        Return Nothing
    End Function

    Public Sub ClearCols()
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
        Dim iFixed As Integer = 0
        Dim iFree As Integer = 0
        For Each objCol As cColumn In m_arrCols
            Dim iSample As Integer = TextRenderer.MeasureText(objCol.m_szSizeText, Me.Font).Width
            If objCol.m_bFixedWidth Then iFixed += objCol.m_iWidth Else iFree += iSample
        Next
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

    Public Sub AddFooterItem(ByVal objItem As RoundedListViewItem)
        m_objFooterItem = objItem
        SafeInvalidate()
    End Sub

    Public Sub RemoveItem(ByVal objItem As RoundedListViewItem)
        Dim iIndex As Integer = m_arrItems.IndexOf(objItem)
        If iIndex < 0 Then Exit Sub
        m_arrItems.RemoveAt(iIndex)
        If SelectedIndex >= m_arrItems.Count Then SelectedIndex = m_arrItems.Count - 1
        SafeInvalidate()
    End Sub

    Public Sub ClearItems()
        m_arrItems.Clear()
        m_objFooterItem = Nothing
        SelectedIndex = -1
        TopIndex = 0
        SafeInvalidate()
    End Sub

    Public Function GetItems() As ArrayList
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
        If MultiSelectMode Then Return GetSelectedToggledItems()
        If SelectedItem IsNot Nothing Then arrSelected.Add(SelectedItem)
        Return arrSelected
    End Function

    Private Sub SelectIndex(ByVal iIndex As Integer, ByVal bScroll As Boolean)
        SelectedIndex = iIndex
        If bScroll AndAlso iIndex >= 0 Then TopIndex = iIndex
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
            If objValue IsNot Nothing AndAlso objData IsNot Nothing AndAlso objValue.ToString() = objData.ToString() Then Return iLoop
        Next
        Return -1
    End Function

    Public Function SelectItemFromItemData(ByVal objData As Object) As Boolean
        Dim iIndex As Integer = IndexFromItemData(objData, False)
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
        arrToggled.Sort(New cItemComparer(iCol, eOrder))
        Return arrToggled
    End Function

    Public Sub Sort(ByVal iCol As Integer, ByVal eOrder As RoundedListViewItem.eSortOrder)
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
            m_bDescending = eOrder.ToString().IndexOf("Desc", StringComparison.OrdinalIgnoreCase) >= 0
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim objX As Object = CType(x, RoundedListViewItem).Item(m_iCol, 1)
            Dim objY As Object = CType(y, RoundedListViewItem).Item(m_iCol, 1)
            Dim iResult As Integer
            Dim dX, dY As Double
            Dim dtX, dtY As Date
            If Double.TryParse(CStr(objX), dX) AndAlso Double.TryParse(CStr(objY), dY) Then
                iResult = dX.CompareTo(dY)
            ElseIf Date.TryParse(CStr(objX), dtX) AndAlso Date.TryParse(CStr(objY), dtY) Then
                iResult = dtX.CompareTo(dtY)
            Else
                iResult = String.Compare(CStr(objX), CStr(objY), StringComparison.CurrentCultureIgnoreCase)
            End If
            Return If(m_bDescending, -iResult, iResult)
        End Function
    End Class

    Public Sub ScrollToTop()
        TopIndex = 0
        SafeInvalidate()
    End Sub

    Public Sub ClearSearchChars()
        m_szSearchChars = String.Empty
        RaiseEvent SearchCharsChanged(Me, m_szSearchChars)
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    Public Sub SafeSetVisible(ByVal bVisible As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SafeSetVisible), bVisible)
        Else
            Me.Visible = bVisible
        End If
    End Sub
End Class
