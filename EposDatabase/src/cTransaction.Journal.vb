' Keeps the journal control and status bar in step with the sale. FillJournal and
' FillJournalForSeat rebuild the journal list through FillWith from the sale's lines, and the
' RECalc methods recompute only the subtotal. The modifier, prefix and suffix methods set the
' sale's current value and echo it in the journal message. The price level has a current value and
' a base: SetPriceLevel sets the current level, and the base too unless the change is once-only.
' CheckRevertBack, run after an item is sold, reports the level the item was sold at and then
' restores the base.
Partial Public Class cTransaction

    ' The price level set for one item only: it goes back to the base level after it.
    <Newtonsoft.Json.JsonProperty> Private m_bPriceLevelOnceOnly As Boolean

#Region "The journal"
    ' Shows the bill's lines on the journal (emptied first unless the same list is kept).
    Public Sub FillJournal(ByVal objJournal As CustomControl.CustomJournal, Optional ByVal bClear As Boolean = True, Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByVal bSelectLast As Boolean = False,
                           Optional ByVal eAddType As eJournalAddTypes = eJournalAddTypes.eNone, Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing)
        If objJournal Is Nothing Then Exit Sub
        ' Lines hidden on the journal are skipped. The list is cleared only when bClear is True
        ' and the add type is not KeepSameList; with KeepSameList the lines are added without
        ' clearing.
        FillWith(objJournal, Lines.Where(Function(o) Not o.HiddenOnJournal), bClear AndAlso eAddType <> eJournalAddTypes.KeepSameList)
        objJournal.SubTotal = TotalToPay()
        ' Wastage text takes the place of refund text when the sale is wastage.
        objJournal.ModeText = If(WastageFlags.IsWastage, WastageFlags.JournalText, RefundFlags.JournalText)
        ' The selection goes by the key of the sale's last line.
        If bSelectLast AndAlso Lines.Count > 0 Then objJournal.SelectItem(Lines.Last.Key)
        ' The journal is now up to date, so no refresh is waiting.
        RefreshJournalOnNextKey = False
    End Sub

    ' The lines of one seat on a journal of its own (splitting by seat).
    Public Sub FillJournalForSeat(ByVal objJournal As CustomControl.CustomJournal, ByVal objThisEcr As cECRRec, ByVal iSeatNo As Integer, ByVal eAddType As eJournalAddTypes,
                                  ByVal objRearForm As CustomControl.frmRearScreen)
        If objJournal Is Nothing Then Exit Sub
        ' Only the seat's visible lines are shown, always after clearing, and the subtotal is the
        ' seat's value rather than the whole sale's.
        FillWith(objJournal, Lines.Where(Function(o) Not o.HiddenOnJournal AndAlso o.SeatNo = iSeatNo), True)
        objJournal.SubTotal = SeatItemValue(iSeatNo)
    End Sub

    Private Shared Sub FillWith(ByVal objJournal As CustomControl.CustomJournal, ByVal arrLines As IEnumerable(Of cTransItem), ByVal bClear As Boolean)
        If bClear Then objJournal.ClearItems()
        For Each objLine As cTransItem In arrLines
            ' Each row carries the quantity, the total ignoring comps and the error-corrected
            ' state.
            objJournal.AddItem(JournalItem(objLine), objLine.Key, objLine.Quantity, objLine.TotalValueIgnoreComps, objLine.ErrorCorrected, True, False, False)
        Next
        ' The journal is invalidated once, after all rows are in.
        objJournal.SafeInvalidate(False)
    End Sub

    ' An empty journal for a new sale.
    Public Sub ClearJournalForSale(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                   ByVal objThisEcr As cECRRec, ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast,
                                   ByVal objRearForm As CustomControl.frmRearScreen)
        If objJournal Is Nothing Then Exit Sub
        ' Only the journal is emptied; the sale's lines are untouched.
        objJournal.ClearItems()
        objJournal.SubTotal = 0
        objJournal.SetMessage(False, String.Empty)
    End Sub

    Public Sub RECalcSubtotal(ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen)
        If objJournal IsNot Nothing Then objJournal.SubTotal = TotalToPay()
    End Sub

    Public Sub RECalcSubtotalForSeat(ByVal objJournal As CustomControl.CustomJournal, ByVal iSeatNo As Integer, ByVal eAddType As eJournalAddTypes)
        If objJournal IsNot Nothing Then objJournal.SubTotal = SeatItemValue(iSeatNo)
    End Sub

    ' The items on the journal that may be held or resumed.
    Public Function GetJournalItems(ByVal objJournal As CustomControl.CustomJournal, ByVal objRearForm As CustomControl.frmRearScreen) As ArrayList
        ' The result is a new ArrayList of the visible item lines, separate from Lines.
        Return New ArrayList(ItemLines(False).Where(Function(o) Not o.HiddenOnJournal).ToList)
    End Function

    ' Holds (or resumes) the kitchen items of a print group (-1: every group) not yet sent; the
    ' number of items changed.
    Public Function HoldResumeOrder(ByVal objJournal As CustomControl.CustomJournal, ByVal iPrinterGroup As Integer, ByVal iType As Integer,
                                    ByVal objRearForm As CustomControl.frmRearScreen) As Integer
        Dim iChanged As Integer = 0
        For Each objLine As cTransItem In ItemLines(False)
            ' A group of -1 takes lines from every group.
            If iPrinterGroup <> -1 AndAlso objLine.PrinterGroup <> iPrinterGroup Then Continue For
            Dim bHold As Boolean
            Select Case CType(iType, FunctionFlags.cHoldResume.eHoldType)
                Case FunctionFlags.cHoldResume.eHoldType.eHold : bHold = True
                Case FunctionFlags.cHoldResume.eHoldType.eResume : bHold = False
                ' Any type other than hold or resume toggles each line on its own.
                Case Else : bHold = Not objLine.ItemHeld
            End Select
            ' A line already sent to the kitchen is never put on hold but can still be resumed.
            ' Toggling a sent line that isn't held skips it; toggling a held sent line resumes it.
            If objLine.ItemHeld <> bHold AndAlso Not (bHold AndAlso objLine.SentToKPKV) Then
                objLine.ItemHeld = bHold
                iChanged += 1
            End If
        Next
        ' The journal is refilled only when something changed.
        If iChanged > 0 Then FillJournal(objJournal, True, Nothing, False, eJournalAddTypes.eNone, objRearForm)
        Return iChanged
    End Function
#End Region

#Region "Modifier, prefix, suffix and price level"
    ' Back to no modifier; True when one was set.
    Public Function ResetModifier(ByVal objJournal As CustomControl.CustomJournal) As Boolean
        ' A modifier number of 0 means none, so the False result tells the caller that nothing was
        ' cleared.
        If CurrentModifier.ModifierNo = 0 Then Return False
        CurrentModifier.ModifierNo = 0
        CurrentModifier.UserKeyPress = False
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, String.Empty)
        Return True
    End Function

    Public Sub SetPreFix(ByVal objJournal As CustomControl.CustomJournal, ByVal szPrefix As String)
        CurrentPreFix = szPrefix
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, szPrefix)
    End Sub

    Public Sub ResetPrefix(ByVal objJournal As CustomControl.CustomJournal)
        CurrentPreFix = String.Empty
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, String.Empty)
    End Sub

    Public Sub SetSuffix(ByVal objJournal As CustomControl.CustomJournal, ByVal szSuffix As String)
        CurrentSuffix = szSuffix
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, szSuffix)
    End Sub

    Public Sub ResetSuffix(ByVal objJournal As CustomControl.CustomJournal)
        CurrentSuffix = String.Empty
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, String.Empty)
    End Sub

    ' The price level items are sold at; bOnceOnly keeps it for the next item only.
    Public Sub SetPriceLevel(ByVal objStatusBar As CustomControl.StatusBarControl, ByVal bOnceOnly As Boolean, ByVal iPriceLevel As Integer,
                             Optional ByVal bTimed As Boolean = False, Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByVal bSetByUser As Boolean = False)
        PriceLevel = iPriceLevel
        PriceLevelSetByUser = bSetByUser
        ' For a once-only level the base is left alone, so CheckRevertBack can restore it. With
        ' base 1, setting 3 once gives a current level of 3 and a base of 1, and after the next
        ' item the level is back to 1.
        m_bPriceLevelOnceOnly = bOnceOnly
        If Not bOnceOnly Then
            BasePriceLevel = iPriceLevel
            BasePriceLevelIsTimed = bTimed
        End If
        UpdatePriceLevel(objStatusBar, objThisEcr)
    End Sub

    ' Shows the price level on the status bar, when it is not the till's own.
    Public Sub UpdatePriceLevel(ByVal objStatusBar As CustomControl.StatusBarControl, ByVal objThisEcr As cECRRec)
        If objStatusBar Is Nothing Then Exit Sub
        ' When there is no till record, bDefault is False and the level is always shown.
        Dim bDefault As Boolean = objThisEcr IsNot Nothing AndAlso PriceLevel = objThisEcr.DefaultPriceLevel
        objStatusBar.SetPaneText(CustomControl.StatusBarControl.eStatusTypes.eValueString1, If(bDefault, String.Empty, cUsrTxt.Txt("Price Level") & " " & PriceLevel))
    End Sub

    ' After an item sold at a once-only price level, the base level comes back.
    Public Sub CheckRevertBack(ByVal objStatusBar As CustomControl.StatusBarControl, ByVal objJournal As CustomControl.CustomJournal, ByVal objRearDisplay As cRearDisplay,
                               ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                               ByVal objCCTVDevice As cCCTVDevice, ByVal objRearForm As CustomControl.frmRearScreen, ByRef iSellPriceLevel As Integer)
        ' The caller gets the level in force before any revert, so the item is sold at the
        ' once-only level.
        iSellPriceLevel = PriceLevel
        ' The revert goes through SetPriceLevel with bSetByUser left False, so PriceLevelSetByUser
        ' becomes False.
        If m_bPriceLevelOnceOnly Then SetPriceLevel(objStatusBar, False, BasePriceLevel, BasePriceLevelIsTimed, objThisEcr)
    End Sub

    ' The item is priced again at another level: its adjustments are handed back for removal.
    Public Sub ShiftLevelProc(ByVal objThisEcr As cECRRec, ByVal objJournal As CustomControl.CustomJournal, ByVal iPriceLevel As Integer, ByVal objCurrentClerk As cClerkRec,
                              ByVal objPluRec As cPluRec, ByVal objItem As cTransItem, ByVal dPrice As Decimal, ByVal arrRemoveAdjustmentLines As ArrayList)
        objItem.PriceLevel = iPriceLevel
        objItem.ItemPrice = CDbl(dPrice)
        ' The total is rebuilt as price × quantity, e.g. 2.50 × 3 = 7.50.
        objItem.TotalValue = CDbl(dPrice) * objItem.Quantity
        For Each objTotal As cAdjustmentTotal In objItem.AdjustmentList
            ' Each adjustment line is found by its key and added to the caller's list once. The
            ' lines are not removed here.
            Dim objAdjLine As cTransItem = Item(objTotal.szKey)
            If objAdjLine IsNot Nothing AndAlso Not arrRemoveAdjustmentLines.Contains(objAdjLine) Then arrRemoveAdjustmentLines.Add(objAdjLine)
        Next
        If objJournal IsNot Nothing Then objJournal.UpDateTotalValue(objItem.Key, objItem.TotalValueIgnoreComps)
        TransactionChanged = True
    End Sub

    ' A meal deal's increase goes onto its main item.
    Public Sub ChangeTotalValue(ByVal objMainPlu As cTransItem, ByVal dIncrease As Decimal, ByVal objJournal As CustomControl.CustomJournal, ByVal bRecalcPrice As Boolean)
        objMainPlu.TotalValue += CDbl(dIncrease)
        ' The unit price is recomputed only when the quantity is not zero: a total of 9 over 3
        ' gives 3.
        If bRecalcPrice AndAlso objMainPlu.Quantity <> 0 Then objMainPlu.ItemPrice = objMainPlu.TotalValue / objMainPlu.Quantity
        If objJournal IsNot Nothing Then
            objJournal.UpDateTotalValue(objMainPlu.Key, objMainPlu.TotalValueIgnoreComps)
            objJournal.SubTotal = TotalToPay()
        End If
        TransactionChanged = True
    End Sub

    ' A line sold as part of an item goes to the item's kitchen printers and videos, with its course.
    Public Sub SetKPKVProperties(ByVal objMainPlu As cTransItem, ByVal objLine As cTransItem)
        ' The line is flagged for the same kitchen printers and videos (1 to 16) as its main item,
        ' and takes its interval, seat and held state.
        For i As Integer = 1 To 16
            objLine.WantKPSend(i) = objMainPlu.WantKPSend(i)
            objLine.WantKVSend(i) = objMainPlu.WantKVSend(i)
        Next
        objLine.IntervalNumber = objMainPlu.IntervalNumber
        objLine.SeatNo = objMainPlu.SeatNo
        objLine.ItemHeld = objMainPlu.ItemHeld
        objLine.MainPlu = objMainPlu
    End Sub

    ' The modifier the next items are sold with, shown on the journal.
    Public Sub SetModifier(ByVal objJournal As CustomControl.CustomJournal, ByVal objModifier As cModifiersRec, ByVal bUserKeyPress As Boolean)
        ' objModifier must not be Nothing.
        CurrentModifier.ModifierNo = objModifier.ModifierNo
        CurrentModifier.UserKeyPress = bUserKeyPress
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, objModifier.Description)
    End Sub

#End Region

End Class
