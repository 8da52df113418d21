''' <summary>
''' A hand-drawn sales journal with three parts: a header showing mode, transaction and bill
''' details, a scrolling list of CJournalItem lines, and a footer holding a message, the sub totals,
''' two scroll keys and up to four user keys. Callers push transaction lines by key through AddItem,
''' RemoveItem and UpDateTotalValue. Each journal line groups one or more keyed transaction lines
''' and, when drawn, sums the ones that are not corrected. Selection lives as a HiLighted flag on
''' every line plus the line last selected. Layout is recomputed on each call from the font,
''' HeaderSize, BorderGap and the footer parts shown, so drawing, hit-testing and scrolling all
''' agree on where rows and keys lie.
''' </summary>
Public Class CustomJournal
    Inherits cBufferedControl
    Public Enum eJournalMode
        eJournalModeText
        xAuditRoll
        Normal
        eSale
        Main
        eCheckPrint
    End Enum

    ' A line's kind at the number of the transaction line it shows (cTransItem.eLineTypes), as 003 passes the one for the
    ' other: a sold item's line is 1 under its three names, the Pepper customer's 1138; the journal's own kinds lie clear of those.
    Public Enum eLineTypes
        ''' <summary>
        ''' Three names share the value 1 (eitemLine, ePlu, eitem), so IsPluLine's three tests all
        ''' come to LineType = 1. MOP is 4, so ALTTOTAL is 5, and after ltLoyaltyCard = 6 comes
        ''' ltNewPrice at 7.
        ''' </summary>
        eitemLine = 1
        eTotalLine = 2
        ePlu = eitemLine
        MOP = 4
        ALTTOTAL
        ltPepperCustomer = 1138
        ltLoyaltyCard = 6
        ltNewPrice
        eitem = eitemLine
    End Enum

    Public Enum eTransType
        eNoTransaction
        Normal
        Sale
    End Enum

    Public Enum enumFormat
        eImagesBackColourOnTotals
        Detailed
        eFontFormat
    End Enum

    ''' <summary>
    ''' One line of the journal: a sale's item, payment, total or message, with what it shows. The
    ''' transaction lines under it (Items, by their key in the transaction) give its quantity and
    ''' value; the last one added is the visible one.
    ''' </summary>
    Public Class CJournalItem
        Public Enum eJournalLineType
            eStandardFont
            TransLine
        End Enum

        ''' <summary>
        ''' One keyed transaction line under a journal line. AddItem always stores Qty and Value as
        ''' Double, and the totals read them through Val.
        ''' </summary>
        Public Class cItem
            Public Property Key As String
            Public Property Qty As Object
            Public Property Value As Object
            Public Property ErrorCorrected As Boolean
        End Class

        Public Property JournalLineType As eJournalLineType
        Public Property FontName As String
        Public Property FontSize As Single
        Public Property FontColour As Object
        Public Property BackColour As Object
        Public Property Description As String
        Public Property LineType As eLineTypes
        Public Property CompCode As Object
        Public Property SoldAsCondiment As Boolean
        Public Property CurrencySymbol As String
        Public Property JournalWritten As Boolean
        Public Property Offset As Long
        Public Property FormatValueAsLong As Boolean
        Public Property ValueColoumHidden As Boolean
        Public Property QuantityColoumHidden As Boolean
        Public Property AltDescription As String
        Public Property SizeDescriptionOnJournal As String
        Public Property AdjustedTimes As Integer
        Public Property DateTimeSold As Date
        Public Property LinkedPluModGUID As String
        Public Property HiLighted As Boolean
        Public Property ItemHeld As Boolean
        Public Property SentToKPKV As Boolean
        ''' <summary>The transaction lines this journal line shows, each a cItem by its key.</summary>
        Public ReadOnly Property Items As New Specialized.OrderedDictionary
        ''' <summary>The key of the transaction line shown (the last one added).</summary>
        Public Property VisibleKey As String = String.Empty

        ''' <summary>
        ''' Every argument is optional, so a caller can name only the settings it needs. Any other
        ''' line type must be passed explicitly, because the default is the item line (1).
        ''' </summary>
        Public Sub New(Optional ByVal eJournalLineType As eJournalLineType = eJournalLineType.eStandardFont, Optional ByVal szFontName As String = "",
                       Optional ByVal sFontSize As Single = 0, Optional ByVal objFontColour As Object = Nothing, Optional ByVal objBackColour As Object = Nothing,
                       Optional ByVal szDescription As String = "", Optional ByVal eLineType As eLineTypes = eLineTypes.eitemLine,
                       Optional ByVal objCompCode As Object = Nothing, Optional ByVal bSoldAsCondiment As Boolean = False, Optional ByVal szCurrencySymbol As String = "",
                       Optional ByVal bJournalWritten As Boolean = False, Optional ByVal lOffset As Long = 0, Optional ByVal bFormatValueAsLong As Boolean = False,
                       Optional ByVal bValueColumnHidden As Boolean = False, Optional ByVal bQuantityColumnHidden As Boolean = False,
                       Optional ByVal szAltDescription As String = "", Optional ByVal szSizeDescription As String = "", Optional ByVal iAdjustedTimes As Integer = 0,
                       Optional ByVal bItemHeld As Boolean = False, Optional ByVal dtSold As Date = Nothing, Optional ByVal bSentToKPKV As Boolean = False,
                       Optional ByVal szLinkedPluModGUID As String = "")
            JournalLineType = eJournalLineType
            FontName = szFontName
            FontSize = sFontSize
            FontColour = objFontColour
            BackColour = objBackColour
            ' The text fields are turned from Nothing to empty here, because DrawControl reads
            ' SizeDescriptionOnJournal.Length without a null check. FontName is left as given, and
            ' the drawing code treats an empty one as the journal's font.
            Description = If(szDescription, String.Empty)
            LineType = eLineType
            CompCode = objCompCode
            SoldAsCondiment = bSoldAsCondiment
            CurrencySymbol = If(szCurrencySymbol, String.Empty)
            JournalWritten = bJournalWritten
            Offset = lOffset
            FormatValueAsLong = bFormatValueAsLong
            ValueColoumHidden = bValueColumnHidden
            QuantityColoumHidden = bQuantityColumnHidden
            AltDescription = If(szAltDescription, String.Empty)
            SizeDescriptionOnJournal = If(szSizeDescription, String.Empty)
            AdjustedTimes = iAdjustedTimes
            ItemHeld = bItemHeld
            DateTimeSold = dtSold
            SentToKPKV = bSentToKPKV
            LinkedPluModGUID = If(szLinkedPluModGUID, String.Empty)
        End Sub

        ''' <summary>The transaction line of that key, or Nothing.</summary>
        Public Function GetItem(ByVal szKey As String) As cItem
            ' A Nothing key finds no line rather than reaching the dictionary lookup.
            If szKey Is Nothing Then Return Nothing
            ' Indexing an OrderedDictionary by a String key gives Nothing for a key it does not
            ' hold, so a missing key returns Nothing, not an error.
            Return CType(Items(szKey), cItem)
        End Function

        ''' <summary>True when the visible transaction line has been error corrected.</summary>
        Public ReadOnly Property ErrorCorrected As Boolean
            Get
                ' Only the visible transaction line counts here. The totals below skip every
                ' corrected line, so a line can be struck through while still showing the sum of
                ' its other lines.
                Dim objItem As cItem = GetItem(VisibleKey)
                Return objItem IsNot Nothing AndAlso objItem.ErrorCorrected
            End Get
        End Property

        ''' <summary>A condiment moves with the item it belongs to, not on its own, when a bill is split.</summary>
        Public ReadOnly Property AllowSplitItemMove As Boolean
            Get
                Return Not SoldAsCondiment
            End Get
        End Property

        ''' <summary>
        ''' The sum of Qty over every transaction line not marked ErrorCorrected. For example, lines
        ''' with 2 (kept) and 1 (corrected) give 2.
        ''' </summary>
        Friend ReadOnly Property TotalQty As Double
            Get
                Dim dQty As Double = 0
                For Each objItem As cItem In Items.Values
                    If Not objItem.ErrorCorrected Then dQty += Val(objItem.Qty)
                Next
                Return dQty
            End Get
        End Property

        ''' <summary>
        ''' The same sum as TotalQty, over Value. For example, 5.00 kept plus 2.50 corrected gives
        ''' 5.00, which DrawControl shows through FormatValue.
        ''' </summary>
        Friend ReadOnly Property TotalValue As Double
            Get
                Dim dValue As Double = 0
                For Each objItem As cItem In Items.Values
                    If Not objItem.ErrorCorrected Then dValue += Val(objItem.Value)
                Next
                Return dValue
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A handler sets Redraw to True to have the journal invalidated after a line's click or
    ''' double-click event returns.
    ''' </summary>
    Public Class CustomJournalEventArgs
        Inherits EventArgs
        Public Property JournalItem As CJournalItem
        Public Property Redraw As Boolean
    End Class

    Public Class cKeyPressEventArgs
        Inherits EventArgs
        Public Property ItemData As Object
    End Class

    Public Class cTransactionChangeEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' True when the right-hand header key ("&gt;") was pressed, and False for the left-hand
        ''' one ("&lt;").
        ''' </summary>
        Public Property NextItem As Boolean
    End Class

    ''' <summary>
    ''' OnJournalItemClicked, OnJournalItemDoubleClicked, OnJournalAreaPressed and
    ''' OnTransactionChange are raised only while EnableRaisingEvents is True. OnJournalScroll and
    ''' OnUserKeyPress are raised from the footer keys without that check.
    ''' </summary>
    Public Event OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalItemClicked(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalItemDoubleClicked(ByVal sender As Object, ByVal e As CustomJournalEventArgs)
    Public Event OnJournalScroll(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnTransactionChange(ByVal sender As Object, ByVal e As cTransactionChangeEventArgs)
    Public Event OnUserKeyPress(ByVal sender As Object, ByVal e As cKeyPressEventArgs)

    Public Property AltSubTotalCurrencyString As String = String.Empty
    ''' <summary>
    ''' The divisor for AltSubTotal: the base sub total is divided by this rate to give the other
    ''' currency's figure.
    ''' </summary>
    Public Property AltSubTotalExchRate As Double
    Public Property BackGroundColour As Color = Color.White
    Public Property BillText As String = "Bill"
    Public Property BorderGap As Integer = 2
    Public Property ChangeCurrencySymbol As String = String.Empty
    Public Property CHANGEText As String = "Change"
    Public Property CoversText As String = String.Empty
    Public Property EnableRaisingEvents As Boolean = True
    Public Property EngineerModeText As String = String.Empty
    Public Property HeaderBackColour As Color = Color.Silver
    Public Property HeaderFontName As String
    Public Property HeaderFontSize As Single
    Public Property HeaderFontStyle As FontStyle
    ''' <summary>
    ''' The header's height in pixels. When ShowTransactionSelector is on, it is also the width of
    ''' each square "&lt;" and "&gt;" key at the header's two ends.
    ''' </summary>
    Public Property HeaderSize As Integer = 24
    Public Property HeaderTextColour As Color = Color.Black
    ''' <summary>
    ''' When True, no value column is measured, and the description runs to the right edge of the
    ''' row.
    ''' </summary>
    Public Property HideRunningTotals As Boolean
    Public Property IsHandHeld As Boolean
    ''' <summary>
    ''' Extra pixels added to each row's height. A negative value counts as 0.
    ''' </summary>
    Public Property ItemSpace As Integer
    Public Property JournalFormat As enumFormat
    ''' <summary>
    ''' Either a Color or a numeric colour value, read through ToColour. When it is unset or zero,
    ''' the system highlight colour is used.
    ''' </summary>
    Public Property JournalHilightColour As Object
    Public Property JournalTextColour As Color = Color.Black
    Public Property KioskMode As Boolean
    Public Property LocalModeText As String = String.Empty
    Public Property Mode As eJournalMode
    Public Property MultiSelectMode As Boolean
    Public Property NoTransactionText As String = String.Empty
    Public Property SeatingArea As String = String.Empty
    Public Property SelectionSelectsCondiments As Boolean
    ''' <summary>
    ''' Replaces a line's text colour once the line is marked SentToKPKV. When it is unset, the
    ''' line's own colour stays.
    ''' </summary>
    Public Property SentToKPColour As Object
    Public Property SHORTText As String = "Short"
    Public Property ShowAdjustedTimes As Boolean
    Public Property ShowAltSubTotal As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property ShowSubTotal As Boolean = True
    Public Property ShowTransactionSelector As Boolean
    Public Property SideInfoWidth As Integer
    Public Property SubTotalAsChange As Boolean
    Public Property SubTotalCurrencyString As String = String.Empty
    Public Property SubTotalFontSize As Single
    Public Property SubTotalIsShortMedia As Boolean
    ''' <summary>
    ''' While True, SafeInvalidate does no redraw. The flash timer and the scroll keys call
    ''' Invalidate directly, so they still redraw.
    ''' </summary>
    Public Property SuspendUpdate As Boolean
    Public Property TableText As String = String.Empty
    Public Property TabText As String = String.Empty
    Public Property Training As Boolean
    Public Property TrainingTransactionText As String = String.Empty
    Public Property TransactionName As String = String.Empty
    Public Property TransactionOffsetNo As Long
    Public Property TransactionType As eTransType

    ''' <summary>A key under the journal that a screen defines (UserKey1 to 4).</summary>
    Private Class cUserKey
        Public m_szText As String
        Public m_objButtonColour As Color
        Public m_objTextColour As Color
        Public m_bVisible As Boolean
        Public m_bEnabled As Boolean
        Public m_objItemData As Object
    End Class

    ''' <summary>
    ''' The journal lines in display order, each a CJournalItem. AddItem keeps any object from
    ''' appearing twice.
    ''' </summary>
    Private m_arrItems As New ArrayList
    Private m_dSubTotal As Double
    Private m_lBillNo As Long
    Private m_szModeText As String = String.Empty
    Private m_szMessage As String = String.Empty
    Private m_bMessageFlash As Boolean
    Private m_bFlashOn As Boolean = True
    ''' <summary>
    ''' The index of the line drawn in the first row. The scroll methods, ClampTop and
    ''' SafeInvalidate move it, and DrawControl and HitLine both read it.
    ''' </summary>
    Private m_iTopIndex As Integer
    ''' <summary>
    ''' The line most recently selected, so SelectedItem can prefer it in multi-select mode. It is
    ''' cleared when the line is removed or the lines are emptied.
    ''' </summary>
    Private m_objLastSelected As CJournalItem
    ''' <summary>
    ''' Four slots (indexes 0 to 3), one for each of UserKey1 to UserKey4. A slot stays Nothing
    ''' until its key is set, and a Nothing slot is not drawn.
    ''' </summary>
    Private m_arrUserKeys(3) As cUserKey
    Private m_eTheme As fsButton.Themes
    Private m_objKeyColour As Color = Color.LightGray
    ''' <summary>
    ''' Toggles the message's visibility every 500 ms while a flashing message is shown.
    ''' </summary>
    Private WithEvents m_objFlashTimer As New Timer With {.Interval = 500}

    Public Sub New()
        ' Painting goes to an off-screen buffer first, so frequent redraws during scrolling and
        ' flashing do not flicker.
        Me.DoubleBuffered = True
    End Sub

#Region "Lines"
    ''' <summary>The journal's lines, top first.</summary>
    Public ReadOnly Property Items As ArrayList
        Get
            Return m_arrItems
        End Get
    End Property

    Public ReadOnly Property ItemCount As Integer
        Get
            Return m_arrItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Shows transaction line szKey (quantity, value, whether it is corrected) on a journal line,
    ''' adding the journal line when it is not shown yet; the key becomes the line's visible one.
    ''' With bScrollToLast the end of the journal is shown, with bSelect the line is selected.
    ''' </summary>
    Public Sub AddItem(ByVal objItem As CJournalItem, ByVal szKey As String, ByVal dQty As Double, ByVal dValue As Double, ByVal bErrorCorrected As Boolean,
                       ByVal bScrollToLast As Boolean, ByVal bRedraw As Boolean, ByVal bSelect As Boolean)
        If objItem Is Nothing Then Exit Sub
        ' A Nothing key is stored as the empty string, so the line can still be found and removed
        ' by that key.
        szKey = If(szKey, String.Empty)
        ' Assigning to an existing key replaces that entry in place, keeping its position, while a
        ' new key is appended at the end. Re-sending a transaction line therefore updates it
        ' rather than duplicating it.
        objItem.Items(szKey) = New CJournalItem.cItem With {.Key = szKey, .Qty = dQty, .Value = dValue, .ErrorCorrected = bErrorCorrected}
        ' The key just written becomes the one whose ErrorCorrected state decides the
        ' strike-through.
        objItem.VisibleKey = szKey
        ' Contains compares by object, so passing the same CJournalItem again updates it in place
        ' rather than adding a second row.
        If Not m_arrItems.Contains(objItem) Then m_arrItems.Add(objItem)
        If bSelect Then DoSelect(objItem, True)
        ' This runs after the selection, so when both are asked, the scroll to the end overrides
        ' the scroll that DoSelect made to bring the selected line into view.
        If bScrollToLast Then ScrollToLast(False)
        If bRedraw Then SafeInvalidate(False)
    End Sub

    Public Sub RemoveItem(ByVal objItem As CJournalItem)
        m_arrItems.Remove(objItem)
        ' Forgets the removed line, so SelectedItem cannot hand it back later.
        If m_objLastSelected Is objItem Then m_objLastSelected = Nothing
        ' Keeps the top index inside the shorter list, so rows after a removal near the end are
        ' not left blank.
        ClampTop()
        SafeInvalidate(False)
    End Sub

    ''' <summary>Takes transaction line szKey off the journal; a journal line left with no transaction line goes.</summary>
    Public Sub RemoveItem(ByVal szKey As String)
        Dim objItem As CJournalItem = FindByKey(szKey)
        If objItem Is Nothing Then Exit Sub
        ' Only this key goes. Any other transaction lines on the same journal line remain.
        objItem.Items.Remove(szKey)
        If objItem.Items.Count = 0 Then
            RemoveItem(objItem)
        Else
            ' An Integer index selects the OrderedDictionary entry by position, so the last
            ' remaining entry becomes the visible one. For example, removing key "B" from A, B
            ' leaves A visible.
            objItem.VisibleKey = CType(objItem.Items(objItem.Items.Count - 1), CJournalItem.cItem).Key
            SafeInvalidate(False)
        End If
    End Sub

    ''' <summary>Empties the lines; the total shown is a subtotal again (not the change or short of the sale before).</summary>
    Public Sub ClearItems()
        m_arrItems.Clear()
        ' Both flags are reset, so the next sale's footer is labelled "Sub Total" rather than the
        ' change or short text.
        SubTotalAsChange = False
        SubTotalIsShortMedia = False
        m_objLastSelected = Nothing
        m_iTopIndex = 0
        SafeInvalidate(False)
    End Sub

    ''' <summary>Empties the header: the mode, transaction, table, tab, covers, seating area and bill number shown.</summary>
    Public Sub ClearAllHeaders()
        ' Setting the property rather than its field also triggers a redraw. The training text is
        ' left alone, because it is shown from the Training flag.
        ModeText = String.Empty
        TransactionName = String.Empty
        TableText = String.Empty
        TabText = String.Empty
        CoversText = String.Empty
        SeatingArea = String.Empty
        ' A bill number of 0 hides the bill entry in the header.
        m_lBillNo = 0
        SafeInvalidate(False)
    End Sub

    Private Function FindByKey(ByVal szKey As String) As CJournalItem
        If szKey Is Nothing Then Return Nothing
        For Each objItem As CJournalItem In m_arrItems
            ' Returns the first journal line holding the key, searching from the top. Contains
            ' checks the OrderedDictionary's keys.
            If objItem.Items.Contains(szKey) Then Return objItem
        Next
        Return Nothing
    End Function

    ''' <summary>Shows a new value for transaction line szKey.</summary>
    Public Sub UpDateTotalValue(ByVal szKey As String, ByVal dValue As Double)
        Dim objItem As CJournalItem = FindByKey(szKey)
        If objItem Is Nothing Then Exit Sub
        ' Only the stored value changes, and the line's total is re-summed at the next paint.
        ' SubTotal is not touched.
        objItem.GetItem(szKey).Value = dValue
        SafeInvalidate(False)
    End Sub

    ''' <summary>
    ''' The header shows this number as BillText, a space and the number (for example "Bill 12")
    ''' only when it is above 0.
    ''' </summary>
    Public Property BillNo As Long
        Get
            Return m_lBillNo
        End Get
        Set(ByVal lValue As Long)
            m_lBillNo = lValue
            SafeInvalidate(False)
        End Set
    End Property

    Public Property ModeText As String
        Get
            Return m_szModeText
        End Get
        Set(ByVal szValue As String)
            m_szModeText = szValue
            SafeInvalidate(False)
        End Set
    End Property

    Public Property SubTotal As Double
        Get
            Return m_dSubTotal
        End Get
        Set(ByVal dValue As Double)
            m_dSubTotal = dValue
            SafeInvalidate(False)
        End Set
    End Property

    ''' <summary>The sub total in the other currency (the base sub total / AltSubTotalExchRate), to two places.</summary>
    Public ReadOnly Property AltSubTotal As Double
        Get
            ' For example, a sub total of 10 at a rate of 0.8 gives 12.5, drawn as 12.50.
            Return Math.Round(m_dSubTotal / AltSubTotalExchRate, 2)
        End Get
    End Property

    ''' <summary>Shows a message over the sub total; with bFlash it flashes.</summary>
    Public Sub SetMessage(ByVal bFlash As Boolean, ByVal szText As String)
        m_szMessage = If(szText, String.Empty)
        ' Empty text never flashes, so clearing the message also stops the timer.
        m_bMessageFlash = bFlash AndAlso m_szMessage.Length > 0
        ' The message starts in its visible phase, so it appears at once rather than after the
        ' first tick.
        m_bFlashOn = True
        ' The timer is switched on the control's own thread. From another thread it is posted with
        ' BeginInvoke, and if the handle does not exist yet the timer is left as it is.
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(Sub() m_objFlashTimer.Enabled = m_bMessageFlash))
        Else
            m_objFlashTimer.Enabled = m_bMessageFlash
        End If
        SafeInvalidate(False)
    End Sub

    ''' <summary>The message shown over the sub total; setting it flashes it when bFlash is True.</summary>
    Public Property Message(ByVal bFlash As Boolean) As String
        Get
            Return m_szMessage
        End Get
        Set(ByVal szValue As String)
            SetMessage(bFlash, szValue)
        End Set
    End Property

    Private Sub m_objFlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objFlashTimer.Tick
        ' Each tick flips the visible phase. DrawControl skips the text in the hidden phase but
        ' still keeps its row.
        m_bFlashOn = Not m_bFlashOn
        Invalidate()
    End Sub
#End Region

#Region "Selection"
    ''' <summary>The selected line (the last one selected), or Nothing.</summary>
    Public Function SelectedItem() As CJournalItem
        ' The last line selected is preferred while it is still highlighted and still in the list.
        ' This matters in multi-select mode, where several lines are highlighted.
        If m_objLastSelected IsNot Nothing AndAlso m_objLastSelected.HiLighted AndAlso m_arrItems.Contains(m_objLastSelected) Then Return m_objLastSelected
        ' Otherwise the first highlighted line from the top is used, for example after selectALL,
        ' which does not record a last selection.
        For Each objItem As CJournalItem In m_arrItems
            If objItem.HiLighted Then Return objItem
        Next
        Return Nothing
    End Function

    ''' <summary>Every selected line, top first.</summary>
    Public Function SelectedItems() As ArrayList
        Dim arrSelected As New ArrayList
        For Each objItem As CJournalItem In m_arrItems
            If objItem.HiLighted Then arrSelected.Add(objItem)
        Next
        Return arrSelected
    End Function

    ''' <summary>True when the selected line is the last line that is not a condiment (the item last sold).</summary>
    Public ReadOnly Property LastItemSelected As Boolean
        Get
            Dim objSelected As CJournalItem = SelectedItem()
            If objSelected Is Nothing Then Return False
            ' Scans upward for the first line that is neither a condiment nor corrected, of any
            ' line type. A payment or total line below the last item therefore makes this False.
            For iIndex As Integer = m_arrItems.Count - 1 To 0 Step -1
                Dim objItem As CJournalItem = CType(m_arrItems(iIndex), CJournalItem)
                If Not objItem.SoldAsCondiment AndAlso Not objItem.ErrorCorrected Then Return objItem Is objSelected
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Selects a line or takes it off the selection. Without MultiSelectMode a selected line is
    ''' the only one; with SelectionSelectsCondiments its condiments below it follow it.
    ''' </summary>
    Public Sub DoSelect(ByVal objItem As CJournalItem, ByVal bSelect As Boolean)
        If objItem Is Nothing Then Exit Sub
        ' In single-select mode, selecting a line clears every other line first. Deselecting a
        ' line leaves the rest as they are.
        If bSelect AndAlso Not MultiSelectMode Then
            For Each objOther As CJournalItem In m_arrItems
                objOther.HiLighted = False
            Next
        End If
        objItem.HiLighted = bSelect
        If SelectionSelectsCondiments AndAlso Not objItem.SoldAsCondiment Then
            ' Walks down from the item, highlighting or clearing the run of condiment lines
            ' directly below it. For example, with rows 3 (item), 4 and 5 (condiments) and 6
            ' (item), selecting row 3 also highlights rows 4 and 5.
            For iIndex As Integer = m_arrItems.IndexOf(objItem) + 1 To m_arrItems.Count - 1
                Dim objNext As CJournalItem = CType(m_arrItems(iIndex), CJournalItem)
                If Not objNext.SoldAsCondiment Then Exit For
                objNext.HiLighted = bSelect
            Next
        End If
        ' Only a selection updates the last-selected line. After a deselect it may still point
        ' here, but SelectedItem also checks HiLighted.
        If bSelect Then m_objLastSelected = objItem
        ' True scrolls the selected line into view before the redraw.
        SafeInvalidate(True)
    End Sub

    ''' <summary>Selects the line showing transaction line szKey.</summary>
    Public Sub SelectItem(ByVal szKey As String)
        DoSelect(FindByKey(szKey), True)
    End Sub

    ''' <summary>Selects the line with transaction line szKey, the same as SelectItem (the screens' name for it).</summary>
    Public Sub HiLight(ByVal szKey As String)
        SelectItem(szKey)
    End Sub

    ''' <summary>Selects the line above the one showing transaction line szKey.</summary>
    Public Sub SelectAbove(ByVal szKey As String)
        ' IndexOf(Nothing) gives -1 for an unknown key, and index 0 has no line above it. In both
        ' cases nothing changes.
        Dim iIndex As Integer = m_arrItems.IndexOf(FindByKey(szKey))
        If iIndex > 0 Then DoSelect(CType(m_arrItems(iIndex - 1), CJournalItem), True)
    End Sub

    ''' <summary>Selects the first line; with bRaiseEvent the screen is told as if it were pressed.</summary>
    Public Sub SelectTopItem(ByVal bRaiseEvent As Boolean)
        If m_arrItems.Count = 0 Then Exit Sub
        Dim objItem As CJournalItem = CType(m_arrItems(0), CJournalItem)
        DoSelect(objItem, True)
        ' The view returns to the top, so the selected first line is shown.
        m_iTopIndex = 0
        ' Only the clicked event is raised, not OnJournalAreaPressed as a real press would also
        ' raise.
        If bRaiseEvent AndAlso EnableRaisingEvents Then RaiseEvent OnJournalItemClicked(Me, New CustomJournalEventArgs With {.JournalItem = objItem})
    End Sub

    ''' <summary>Adds every line of a type to the selection.</summary>
    Public Sub selectALL(ByVal eLineType As eLineTypes)
        For Each objItem As CJournalItem In m_arrItems
            ' Adds to the existing selection without clearing the other lines and without setting
            ' a last-selected line.
            If objItem.LineType = eLineType Then objItem.HiLighted = True
        Next
        SafeInvalidate(False)
    End Sub

    Public Sub UnselectAll()
        For Each objItem As CJournalItem In m_arrItems
            objItem.HiLighted = False
        Next
        m_objLastSelected = Nothing
        SafeInvalidate(False)
    End Sub

    Private Shared Function IsPluLine(ByVal objItem As CJournalItem) As Boolean
        ' All three line-type names equal 1, so this is a non-condiment, uncorrected line of type
        ' 1.
        Return (objItem.LineType = eLineTypes.ePlu OrElse objItem.LineType = eLineTypes.eitem OrElse objItem.LineType = eLineTypes.eitemLine) AndAlso
               Not objItem.SoldAsCondiment AndAlso Not objItem.ErrorCorrected
    End Function

    ''' <summary>
    ''' The item a condiment goes with: the selected item, or the item above a selected
    ''' condiment; Nothing when no item is selected.
    ''' </summary>
    Public Function FindMainPlu() As CJournalItem
        Dim objSelected As CJournalItem = SelectedItem()
        If objSelected Is Nothing Then Return Nothing
        ' Walks up from the selected line and returns the first item line met. A selected item
        ' returns itself, and a selected condiment returns its item above it. For example, with
        ' rows 2 (item), 3 and 4 (condiments) and row 4 selected, it returns row 2.
        For iIndex As Integer = m_arrItems.IndexOf(objSelected) To 0 Step -1
            Dim objItem As CJournalItem = CType(m_arrItems(iIndex), CJournalItem)
            If IsPluLine(objItem) Then Return objItem
            ' The walk stops at any line that is neither a condiment nor an item line, such as a
            ' total or a corrected item, and then returns Nothing.
            If Not objItem.SoldAsCondiment Then Exit For
        Next
        Return Nothing
    End Function

    ''' <summary>Selects the last item sold (not a condiment) and gives it back, or Nothing.</summary>
    Public Function selectLastPlu() As CJournalItem
        ' Searches from the bottom, so the most recent item line wins. Condiments and corrected
        ' lines are skipped.
        For iIndex As Integer = m_arrItems.Count - 1 To 0 Step -1
            Dim objItem As CJournalItem = CType(m_arrItems(iIndex), CJournalItem)
            If IsPluLine(objItem) Then
                DoSelect(objItem, True)
                Return objItem
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Scrolling, keys and theme"
    ''' <summary>Shows the end of the journal, or with bToTop (the till does not scroll to the last line) its top.</summary>
    Public Sub ScrollToLast(ByVal bToTop As Boolean)
        m_iTopIndex = If(bToTop, 0, Math.Max(0, m_arrItems.Count - VisibleLines))
        SafeInvalidate(False)
    End Sub

    Public Sub ScrollToTop()
        m_iTopIndex = 0
        SafeInvalidate(False)
    End Sub

    Private Sub ClampTop()
        ' Clamps the top index to 0 through Count - 1. An empty list gives Min(top, -1) and then
        ' Max(0, ...) = 0.
        m_iTopIndex = Math.Max(0, Math.Min(m_iTopIndex, m_arrItems.Count - 1))
    End Sub

    ''' <summary>The size of one character of the journal's font at fSize (-1: the journal's size) and style.</summary>
    Public Function GetCharHeightSize(ByVal fSize As Single, ByVal eStyle As FontStyle) As SizeF
        ' A size of 0 or below falls back to the control's font size, so -1 means the journal's
        ' own size.
        Dim objFont As Font = cFonts.SharedFont(Me.Font.Name, If(fSize > 0, fSize, Me.Font.Size), eStyle)
        ' A Graphics is created only to measure, and the Using block disposes it even on return.
        Using objGraphics As Graphics = Me.CreateGraphics()
            Return objGraphics.MeasureString("X", objFont)
        End Using
    End Function

    ''' <summary>The theme and colour of the journal's own keys (scroll and user keys).</summary>
    Public Sub InitTheme(ByVal eTheme As fsButton.Themes, ByVal objButtonColour As Color)
        m_eTheme = eTheme
        ' The scroll keys are filled with this colour. User keys keep their own button colours.
        m_objKeyColour = objButtonColour
        SafeInvalidate(False)
    End Sub

    Private Sub SetUserKey(ByVal iKey As Integer, ByVal szText As String, ByVal objButtonColour As Color, ByVal objTextColour As Color,
                           ByVal bVisible As Boolean, ByVal bEnabled As Boolean, ByVal objItemData As Object)
        ' The whole slot is replaced, so each call must give every setting. A Nothing text is
        ' stored as empty.
        m_arrUserKeys(iKey) = New cUserKey With {.m_szText = If(szText, String.Empty), .m_objButtonColour = objButtonColour, .m_objTextColour = objTextColour,
                                                 .m_bVisible = bVisible, .m_bEnabled = bEnabled, .m_objItemData = objItemData}
        SafeInvalidate(False)
    End Sub

    ''' <summary>The first key under the journal: its text, colours, whether it is shown and works, and the data OnUserKeyPress gives.</summary>
    Public Sub UserKey1(ByVal szText As String, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bVisible As Boolean,
                        ByVal bEnabled As Boolean, ByVal objItemData As Object)
        SetUserKey(0, szText, objButtonColour, objTextColour, bVisible, bEnabled, objItemData)
    End Sub

    Public Sub UserKey2(ByVal szText As String, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bVisible As Boolean,
                        ByVal bEnabled As Boolean, ByVal objItemData As Object)
        SetUserKey(1, szText, objButtonColour, objTextColour, bVisible, bEnabled, objItemData)
    End Sub

    Public Sub UserKey3(ByVal szText As String, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bVisible As Boolean,
                        ByVal bEnabled As Boolean, ByVal objItemData As Object)
        SetUserKey(2, szText, objButtonColour, objTextColour, bVisible, bEnabled, objItemData)
    End Sub

    Public Sub UserKey4(ByVal szText As String, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bVisible As Boolean,
                        ByVal bEnabled As Boolean, ByVal objItemData As Object)
        SetUserKey(3, szText, objButtonColour, objTextColour, bVisible, bEnabled, objItemData)
    End Sub

    ''' <summary>Redraws the journal from any thread; with bShowSelected the selected line is scrolled into view.</summary>
    Public Sub SafeInvalidate(ByVal bShowSelected As Boolean)
        ' Nothing is done once the control has been disposed.
        If Me.IsDisposed Then Exit Sub
        If bShowSelected Then
            ' IndexOf(Nothing) is -1 when nothing is selected, so no scrolling happens then.
            Dim iIndex As Integer = m_arrItems.IndexOf(SelectedItem())
            If iIndex >= 0 AndAlso (iIndex < m_iTopIndex OrElse iIndex >= m_iTopIndex + VisibleLines) Then m_iTopIndex = Math.Max(0, iIndex - VisibleLines + 1)
        End If
        ' The scroll position above is updated even while SuspendUpdate holds the redraw back.
        If Not SuspendUpdate Then InvalidateSafely(Me)
    End Sub

    ''' <summary>Redraws the journal at once, from any thread.</summary>
    Public Sub SafeUpdate()
        If Me.IsDisposed Then Exit Sub
        If Me.InvokeRequired Then
            ' Invoke waits until the UI thread has repainted. It is skipped when no handle exists
            ' yet.
            If Me.IsHandleCreated Then Me.Invoke(New MethodInvoker(AddressOf Me.Refresh))
        Else
            Me.Refresh()
        End If
    End Sub

#End Region

#Region "Drawing and mouse"
    Private ReadOnly Property LineHeight As Integer
        Get
            ' For example, a font height of 15 with ItemSpace 3 gives 20 pixels per row.
            Return CInt(Me.Font.GetHeight()) + Math.Max(0, ItemSpace) + 2
        End Get
    End Property

    Private ReadOnly Property FooterKeysHeight As Integer
        Get
            ' The key strip is shown if the scroll keys are on or any user key is visible.
            Dim bKeys As Boolean = ShowScrollKeys OrElse m_arrUserKeys.Any(Function(k) k IsNot Nothing AndAlso k.m_bVisible)
            ' The key strip is at least 30 pixels high, or two rows when that is taller. For
            ' example, 20-pixel rows give 40.
            Return If(bKeys, Math.Max(30, LineHeight * 2), 0)
        End Get
    End Property

    Private ReadOnly Property FooterLines As Integer
        Get
            ' The footer reserves one row each for a non-empty message, the sub total and the
            ' other-currency sub total.
            Return If(m_szMessage.Length > 0, 1, 0) + If(ShowSubTotal, 1, 0) + If(ShowAltSubTotal, 1, 0)
        End Get
    End Property

    Private ReadOnly Property LinesArea As Rectangle
        Get
            ' The lines start below the header and the border gap. For example, HeaderSize 24 plus
            ' BorderGap 2 gives 26.
            Dim iTop As Integer = Math.Max(0, HeaderSize) + BorderGap
            ' For example, a client height of 400, a key strip of 40, one footer row of 20 and a
            ' gap of 2 gives a bottom of 338.
            Dim iBottom As Integer = Me.ClientSize.Height - FooterKeysHeight - FooterLines * LineHeight - BorderGap
            ' The width and height are held to at least 1, so a very small control still yields a
            ' usable area and VisibleLines never divides by zero.
            Return New Rectangle(BorderGap, iTop, Math.Max(1, Me.ClientSize.Width - 2 * BorderGap), Math.Max(1, iBottom - iTop))
        End Get
    End Property

    Private ReadOnly Property VisibleLines As Integer
        Get
            ' Whole rows only, at least 1. For example, a 312-pixel area with 20-pixel rows gives
            ' 15 rows.
            Return Math.Max(1, LinesArea.Height \ Math.Max(1, LineHeight))
        End Get
    End Property

    Private Function FormatValue(ByVal objItem As CJournalItem, ByVal dValue As Double) As String
        ' For example, with symbol "$", 12.5 shows as "$12.50", or as "$12" when FormatValueAsLong
        ' is set, since CLng rounds a half to the even number.
        Return objItem.CurrencySymbol & If(objItem.FormatValueAsLong, CLng(dValue).ToString(), dValue.ToString("0.00"))
    End Function

    Private Shared Function ToColour(ByVal objValue As Object, ByVal objDefault As Color) As Color
        ' A stored Color is used as it is, unless it is Color.Empty, which falls back to the
        ' default.
        If TypeOf objValue Is Color Then Return If(CType(objValue, Color).IsEmpty, objDefault, CType(objValue, Color))
        ' Nothing, non-numeric values and 0 all mean "not set" and give the default.
        If objValue Is Nothing OrElse Not IsNumeric(objValue) OrElse CLng(objValue) = 0 Then Return objDefault
        ' Any other number is read as a packed ARGB value, with alpha, red, green and blue in its
        ' four bytes.
        Return Color.FromArgb(CInt(objValue))
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        ' The whole surface is cleared to the background first, so only rows whose colour differs
        ' need their own fill.
        g.Clear(BackGroundColour)
        Dim iWidth As Integer = Me.ClientSize.Width
        Using objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap},
              objText As New SolidBrush(JournalTextColour)
            ' Header: the mode or transaction on the left, the bill, table and covers on the right.
            If HeaderSize > 0 Then
                Dim objHeader As New Rectangle(0, 0, iWidth, HeaderSize)
                Using objBrush As New SolidBrush(HeaderBackColour), objHeaderText As New SolidBrush(HeaderTextColour)
                    g.FillRectangle(objBrush, objHeader)
                    If ShowTransactionSelector Then
                        ' The keys that move to the bill before and after, at either end of the header.
                        Dim objKeyFont As Font = cFonts.SharedFont(Me.Font.Name, Me.Font.Size, FontStyle.Bold)
                        ' One StringFormat is shared by every draw here, so each change of
                        ' alignment is set back to Near straight after use. A missed reset would
                        ' shift the text drawn next.
                        objFormat.Alignment = StringAlignment.Center
                        g.DrawString("<", objKeyFont, objHeaderText, New Rectangle(0, 0, HeaderSize, HeaderSize), objFormat)
                        g.DrawString(">", objKeyFont, objHeaderText, New Rectangle(iWidth - HeaderSize, 0, HeaderSize, HeaderSize), objFormat)
                        objFormat.Alignment = StringAlignment.Near
                        ' The header's text is confined between the two selector keys.
                        objHeader = New Rectangle(HeaderSize, 0, Math.Max(1, iWidth - 2 * HeaderSize), HeaderSize)
                    End If
                    Dim objFont As Font = cFonts.SharedFont(If(HeaderFontName, Me.Font.Name), If(HeaderFontSize > 0, HeaderFontSize, Me.Font.Size), HeaderFontStyle)
                    ' The left header text joins only the non-empty parts: the training text
                    ' (while Training is on), the mode, the transaction name and the seating area.
                    Dim szLeft As String = String.Join(" ", {If(Training, TrainingTransactionText, String.Empty), ModeText, TransactionName, SeatingArea}.Where(Function(s) Not String.IsNullOrEmpty(s)))
                    ' The no-transaction text appears only when there is nothing else to show on
                    ' the left and the journal is empty.
                    If szLeft.Length = 0 AndAlso m_arrItems.Count = 0 Then szLeft = NoTransactionText
                    ' For example, table "T5" with bill 12 and covers "4" reads "T5 Bill 12 4". A
                    ' bill number of 0 and empty parts are left out.
                    Dim szRight As String = String.Join(" ", {TableText, TabText, If(m_lBillNo > 0, BillText & " " & m_lBillNo, String.Empty), CoversText}.Where(Function(s) Not String.IsNullOrEmpty(s)))
                    g.DrawString(szLeft, objFont, objHeaderText, objHeader, objFormat)
                    ' The right-hand text is drawn in the same rectangle but aligned to the far
                    ' edge.
                    objFormat.Alignment = StringAlignment.Far
                    g.DrawString(szRight, objFont, objHeaderText, objHeader, objFormat)
                    objFormat.Alignment = StringAlignment.Near
                End Using
            End If
            ' Lines: quantity, description and value; corrected lines struck through.
            Dim objArea As Rectangle = LinesArea
            ' The quantity column is as wide as "9999 " in the journal's font.
            Dim iQtyWidth As Integer = CInt(g.MeasureString("9999 ", Me.Font).Width)
            ' A value column of width 0 both hides the values and widens the description.
            Dim iValueWidth As Integer = If(HideRunningTotals, 0, CInt(g.MeasureString("000000.00 ", Me.Font).Width))
            Dim objHilight As Color = ToColour(JournalHilightColour, SystemColors.Highlight)
            ' Only rows that fit are drawn, starting at the top index. The loop stops early at the
            ' end of the list.
            For iLine As Integer = 0 To VisibleLines - 1
                Dim iIndex As Integer = m_iTopIndex + iLine
                If iIndex >= m_arrItems.Count Then Exit For
                Dim objItem As CJournalItem = CType(m_arrItems(iIndex), CJournalItem)
                Dim objRow As New Rectangle(objArea.Left, objArea.Top + iLine * LineHeight, objArea.Width, LineHeight)
                ' Highlighting takes priority over the line's own back colour.
                Dim objBack As Color = If(objItem.HiLighted, objHilight, ToColour(objItem.BackColour, BackGroundColour))
                ' A row coloured like the background needs no fill, because the surface was just
                ' cleared to that colour.
                If objBack <> BackGroundColour Then
                    Using objBrush As New SolidBrush(objBack)
                        g.FillRectangle(objBrush, objRow)
                    End Using
                End If
                Dim objFore As Color = ToColour(objItem.FontColour, JournalTextColour)
                ' The sent colour applies only when it is set. Otherwise the colour chosen above
                ' stays.
                If objItem.SentToKPKV Then objFore = ToColour(SentToKPColour, objFore)
                ' A corrected visible line is struck through even when it is also held; a held
                ' line is otherwise italic.
                Dim objFont As Font = cFonts.SharedFont(If(String.IsNullOrEmpty(objItem.FontName), Me.Font.Name, objItem.FontName),
                                                     If(objItem.FontSize > 0, objItem.FontSize, Me.Font.Size),
                                                     If(objItem.ErrorCorrected, FontStyle.Strikeout, If(objItem.ItemHeld, FontStyle.Italic, FontStyle.Regular)))
                Using objBrush As New SolidBrush(objFore)
                    ' The quantity is drawn only for a line holding transaction lines, formatted
                    ' with up to three decimals, so 1.5 shows "1.5" and 2 shows "2".
                    If Not objItem.QuantityColoumHidden AndAlso objItem.Items.Count > 0 Then
                        g.DrawString(objItem.TotalQty.ToString("0.###"), objFont, objBrush, New Rectangle(objRow.Left, objRow.Top, iQtyWidth, objRow.Height), objFormat)
                    End If
                    ' Condiments are indented by two spaces under their item. The size text
                    ' follows, and with ShowAdjustedTimes a count such as " x3" is added.
                    Dim szDesc As String = If(objItem.SoldAsCondiment, "  ", String.Empty) & objItem.Description
                    If objItem.SizeDescriptionOnJournal.Length > 0 Then szDesc &= " " & objItem.SizeDescriptionOnJournal
                    If ShowAdjustedTimes AndAlso objItem.AdjustedTimes > 0 Then szDesc &= " x" & objItem.AdjustedTimes
                    g.DrawString(szDesc, objFont, objBrush, New Rectangle(objRow.Left + iQtyWidth, objRow.Top, objRow.Width - iQtyWidth - iValueWidth, objRow.Height), objFormat)
                    ' A value is drawn only when the column exists, the line does not hide it and
                    ' the line holds transaction lines.
                    If iValueWidth > 0 AndAlso Not objItem.ValueColoumHidden AndAlso objItem.Items.Count > 0 Then
                        objFormat.Alignment = StringAlignment.Far
                        g.DrawString(FormatValue(objItem, objItem.TotalValue), objFont, objBrush, New Rectangle(objRow.Right - iValueWidth, objRow.Top, iValueWidth, objRow.Height), objFormat)
                        objFormat.Alignment = StringAlignment.Near
                    End If
                End Using
            Next
            ' Footer: the message, the sub total (as change or short when so set) and the other currency's.
            Dim iTop As Integer = objArea.Bottom
            ' The footer text is bold, at SubTotalFontSize when that is above 0 and at the
            ' journal's size otherwise.
            Dim objBold As Font = cFonts.SharedFont(Me.Font.Name, If(SubTotalFontSize > 0, SubTotalFontSize, Me.Font.Size), FontStyle.Bold)
            If m_szMessage.Length > 0 Then
                ' In the hidden flash phase the text is skipped, but its row is still counted
                ' below so the sub totals do not jump.
                If m_bFlashOn Then
                    objFormat.Alignment = StringAlignment.Center
                    g.DrawString(m_szMessage, objBold, objText, New Rectangle(0, iTop, iWidth, LineHeight), objFormat)
                End If
                iTop += LineHeight
            End If
            If ShowSubTotal Then
                ' The change label wins over the short label, and "Sub Total" is used when neither
                ' flag is set.
                Dim szLabel As String = If(SubTotalAsChange, CHANGEText, If(SubTotalIsShortMedia, SHORTText, "Sub Total"))
                ' The change symbol replaces the sub-total symbol only while the total is shown as
                ' change and that symbol is not empty.
                Dim szSymbol As String = If(SubTotalAsChange AndAlso ChangeCurrencySymbol.Length > 0, ChangeCurrencySymbol, SubTotalCurrencyString)
                objFormat.Alignment = StringAlignment.Near
                g.DrawString(szLabel, objBold, objText, New Rectangle(BorderGap, iTop, iWidth, LineHeight), objFormat)
                objFormat.Alignment = StringAlignment.Far
                g.DrawString(szSymbol & m_dSubTotal.ToString("0.00"), objBold, objText, New Rectangle(0, iTop, iWidth - BorderGap, LineHeight), objFormat)
                iTop += LineHeight
            End If
            If ShowAltSubTotal Then
                objFormat.Alignment = StringAlignment.Far
                g.DrawString(AltSubTotalCurrencyString & AltSubTotal.ToString("0.00"), objBold, objText, New Rectangle(0, iTop, iWidth - BorderGap, LineHeight), objFormat)
            End If
            objFormat.Alignment = StringAlignment.Center
            ' The same list that the click handler tests is used here, so the drawn keys and the
            ' pressed keys always match.
            For Each objPair As KeyValuePair(Of Object, Rectangle) In FooterKeyRects()
                Dim objKey As cUserKey = TryCast(objPair.Key, cUserKey)
                Using objBrush As New SolidBrush(If(objKey Is Nothing, m_objKeyColour, objKey.m_objButtonColour)),
                      objKeyText As New SolidBrush(If(objKey Is Nothing, JournalTextColour, If(objKey.m_bEnabled, objKey.m_objTextColour, Color.Gray)))
                    ' A scroll key carries its glyph as a String and a user key carries a
                    ' cUserKey. TryCast tells them apart, and a disabled user key keeps its button
                    ' colour but gets grey text.
                    FillRoundedRectangle(objBrush, 4, objPair.Value, g)
                    g.DrawString(If(objKey Is Nothing, CStr(objPair.Key), objKey.m_szText), Me.Font, objKeyText, objPair.Value, objFormat)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The keys under the journal: the scroll keys ("^" and "v") and the user keys shown, with their rectangles.</summary>
    Private Function FooterKeyRects() As List(Of KeyValuePair(Of Object, Rectangle))
        Dim arrKeys As New List(Of Object)
        ' The scroll keys come first, then the visible user keys in slot order, so hiding a key
        ' shifts the later keys left.
        If ShowScrollKeys Then arrKeys.AddRange({"^", "v"})
        For Each objKey As cUserKey In m_arrUserKeys
            If objKey IsNot Nothing AndAlso objKey.m_bVisible Then arrKeys.Add(objKey)
        Next
        Dim arrRects As New List(Of KeyValuePair(Of Object, Rectangle))
        If arrKeys.Count = 0 Then Return arrRects
        Dim iHeight As Integer = FooterKeysHeight
        ' Each key takes an equal share of the width.
        Dim iWidth As Integer = Me.ClientSize.Width \ arrKeys.Count
        For iKey As Integer = 0 To arrKeys.Count - 1
            ' Each key is inset by BorderGap on all sides. For example, a width of 300 with four
            ' keys gives keys at x = 2, 77, 152 and 227, each 71 wide.
            arrRects.Add(New KeyValuePair(Of Object, Rectangle)(arrKeys(iKey), New Rectangle(iKey * iWidth + BorderGap, Me.ClientSize.Height - iHeight + BorderGap,
                                                                                             iWidth - 2 * BorderGap, iHeight - 2 * BorderGap)))
        Next
        Return arrRects
    End Function

    Private Function HitLine(ByVal objPoint As Point) As CJournalItem
        Dim objArea As Rectangle = LinesArea
        ' Points in the header, footer or border belong to no line.
        If Not objArea.Contains(objPoint) Then Return Nothing
        ' For example, with a top index of 5, an area top of 26, rows of 20 and y = 75, the row is
        ' 49 \ 20 = 2, so the line index is 7.
        Dim iIndex As Integer = m_iTopIndex + (objPoint.Y - objArea.Top) \ Math.Max(1, LineHeight)
        ' A click in empty rows below the last line finds nothing.
        If iIndex >= m_arrItems.Count Then Return Nothing
        Return CType(m_arrItems(iIndex), CJournalItem)
    End Function

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' A press in the header's end squares moves between transactions and goes no further. For
        ' example, with a width of 300 and HeaderSize 24, x = 290 means the next transaction and x
        ' = 10 the one before.
        If ShowTransactionSelector AndAlso e.Y < HeaderSize AndAlso (e.X < HeaderSize OrElse e.X >= Me.ClientSize.Width - HeaderSize) Then
            If EnableRaisingEvents Then RaiseEvent OnTransactionChange(Me, New cTransactionChangeEventArgs With {.NextItem = e.X >= HeaderSize})
            Exit Sub
        End If
        ' Key presses are checked before lines, and a press on a key ends the handling there.
        For Each objPair As KeyValuePair(Of Object, Rectangle) In FooterKeyRects()
            If objPair.Value.Contains(e.Location) Then
                Dim objKey As cUserKey = TryCast(objPair.Key, cUserKey)
                If objKey Is Nothing Then
                    m_iTopIndex = If(CStr(objPair.Key) = "^", Math.Max(0, m_iTopIndex - VisibleLines), Math.Max(0, Math.Min(m_arrItems.Count - 1, m_iTopIndex + VisibleLines)))
                    Invalidate()
                    RaiseEvent OnJournalScroll(Me, EventArgs.Empty)
                ElseIf objKey.m_bEnabled Then
                    RaiseEvent OnUserKeyPress(Me, New cKeyPressEventArgs With {.ItemData = objKey.m_objItemData})
                End If
                Exit Sub
            End If
        Next
        ' Any other press is tested against the line rows.
        Dim objItem As CJournalItem = HitLine(e.Location)
        If objItem IsNot Nothing Then
            ' In multi-select mode a press on a highlighted line clears it; otherwise the line is
            ' selected.
            DoSelect(objItem, Not (MultiSelectMode AndAlso objItem.HiLighted))
            Dim objArgs As New CustomJournalEventArgs With {.JournalItem = objItem}
            ' The selection has already changed before handlers run, so SelectedItem reflects this
            ' press.
            If EnableRaisingEvents Then RaiseEvent OnJournalItemClicked(Me, objArgs)
            ' A handler may set Redraw to ask for a repaint after it changes the line.
            If objArgs.Redraw Then Invalidate()
        End If
        ' A press on the lines is a press of the area, with the item pressed (its selection already changed) or none.
        If EnableRaisingEvents Then RaiseEvent OnJournalAreaPressed(Me, New CustomJournalEventArgs With {.JournalItem = objItem})
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        ' A double-click outside the line rows does nothing here.
        Dim objItem As CJournalItem = HitLine(e.Location)
        If objItem Is Nothing OrElse Not EnableRaisingEvents Then Exit Sub
        Dim objArgs As New CustomJournalEventArgs With {.JournalItem = objItem}
        ' No selection change happens here. The handler gets the line under the pointer and may
        ' set Redraw.
        RaiseEvent OnJournalItemDoubleClicked(Me, objArgs)
        If objArgs.Redraw Then Invalidate()
    End Sub
#End Region
End Class
