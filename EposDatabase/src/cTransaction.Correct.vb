' Corrects lines out of a sale and takes off groups of lines picked by where they came from.
' CorrectLine does the work: it marks one line corrected, takes the line's adjustment shares back
' off their adjustment lines, marks other lines' shares of it as corrected, and for an item
' repeats this for each condiment. Most public removers build a filter over Lines or
' AdjustmentLines and pass the result to CorrectLines, which corrects each line, refills the
' journal once and logs. ErrorCorrect can record keys in m_arrCorrectedInPayment, and
' ResetCorrectedInPayment later clears the correction flags on those lines.
Partial Public Class cTransaction

#Region "Correcting and removing lines"
    ' A line corrected out of the sale: an item takes its condiments with it and gives back its share
    ' of each adjustment; an adjustment line's shares go from its items. The corrected lines.
    Private Function CorrectLine(ByVal objLine As cTransItem, ByVal eMethod As cTransItem.eCorrectionType, ByVal lReasonCode As Long) As List(Of cTransItem)
        Dim arrRet As New List(Of cTransItem)
        ' A line that is already corrected gives an empty list and changes nothing. This stops a
        ' share from being taken off twice and ends the condiment recursion.
        If objLine.ErrorCorrected Then Return arrRet
        ' The flag is set before the shares and condiments are handled, so the recursion below, or
        ' a later pass over the same line, returns at the check above.
        objLine.ErrorCorrected = True
        objLine.CorrectedStatus = eMethod
        objLine.ErrorCorrectReason = lReasonCode
        arrRet.Add(objLine)
        ' Only shares not yet marked are handled, and each is marked as it goes. Example: a share
        ' with dValue 0.50 on an adjustment line standing at 2.00 leaves that line at 1.50;
        ' correcting the item again cannot take off another 0.50.
        For Each objTotal As cAdjustmentTotal In objLine.AdjustmentList.Where(Function(o) Not o.bCorrected)
            objTotal.bCorrected = True
            Dim objAdjLine As cTransItem = FindItem(objTotal.szKey)
            ' An adjustment line that is missing or already corrected keeps its value; the share
            ' is still marked.
            If objAdjLine IsNot Nothing AndAlso Not objAdjLine.ErrorCorrected Then objAdjLine.TotalValue -= objTotal.dValue
        Next
        ' When objLine is itself an adjustment, each line's share keyed to it is marked corrected.
        ' A later CorrectLine or RemoveItem on those items then skips those shares and does not
        ' reduce a line that has already gone.
        For Each objItem As cTransItem In AllLines
            For Each objTotal As cAdjustmentTotal In objItem.AdjustmentList.Where(Function(o) o.szKey = objLine.Key)
                objTotal.bCorrected = True
            Next
        Next
        ' Only an item takes its condiments. Each recursive call returns its own corrected lines
        ' (empty if already corrected), so the result holds the item first, then its condiments.
        If objLine.LineType = cTransItem.eLineTypes.eItem Then
            For Each objCondiment As cTransItem In GetCondiments(objLine.Key)
                arrRet.AddRange(CorrectLine(objCondiment, eMethod, lReasonCode))
            Next
        End If
        TransactionChanged = True
        Return arrRet
    End Function

    ' Lines corrected by a function (a voucher, customer or media taken off), the journal shown again.
    Private Sub CorrectLines(ByVal arrLines As IEnumerable(Of cTransItem), ByVal objJournal As CustomControl.CustomJournal, ByVal szAppPath As String, ByVal szWhy As String)
        ' The ToList takes a snapshot before any correcting. Callers often pass lazy queries that
        ' filter on ErrorCorrected, such as AdjustmentLines, and correcting would change them
        ' during the loop. Lines already corrected are dropped, so the logged count covers only
        ' the lines passed in that this call corrected, not condiments pulled in.
        Dim arrToDo As List(Of cTransItem) = arrLines.Where(Function(o) Not o.ErrorCorrected).ToList
        For Each objLine As cTransItem In arrToDo
            ' The reason code is 0, and the lines CorrectLine returns, condiments included, are
            ' not collected here.
            CorrectLine(objLine, cTransItem.eCorrectionType.eRemove, 0)
        Next
        ' When nothing needed correcting, the journal is not refilled and nothing is logged.
        If arrToDo.Count > 0 Then
            FillJournal(objJournal, True, Nothing)
            cLog.Log(szAppPath, cLog.eLogType.ePosLink, szWhy & ": " & arrToDo.Count & " lines")
        End If
    End Sub

    ' A clerk corrects a line (with its condiments); what was corrected.
    Public Function ErrorCorrect(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                 ByVal objItem As cTransItem, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                 ByVal eMethod As cTransItem.eCorrectionType, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                 ByVal objCCTVDevice As cCCTVDevice, ByVal bStored As Boolean, ByVal lReasonCode As Long, ByVal bPrintExtraReceiptWithSignature As Boolean,
                                 ByVal bPrintErrorCorrectsAfterStore As Boolean, ByVal lSecurityClerkOverride As Long, ByVal bUnattended As Boolean,
                                 ByVal bCorrectedInPayment As Boolean) As ArrayList
        ' If objItem is already corrected this list is empty. The journal and displays below still
        ' update.
        Dim arrCorrected As List(Of cTransItem) = CorrectLine(objItem, eMethod, lReasonCode)
        For Each objLine As cTransItem In arrCorrected
            objLine.ClerkManagerOverride = lSecurityClerkOverride
            ' For a stored sale or a stored line, CorrectionPrinted is False when corrections are
            ' to print after store and True otherwise. Unstored lines in an unstored sale keep
            ' their value.
            If bStored OrElse objLine.Stored Then objLine.CorrectionPrinted = Not bPrintErrorCorrectsAfterStore
            ' Every corrected line's key is kept, condiments included, so ResetCorrectedInPayment
            ' can restore them all.
            If bCorrectedInPayment Then m_arrCorrectedInPayment.Add(objLine.Key)
        Next
        If bPrintExtraReceiptWithSignature AndAlso arrCorrected.Count > 0 Then PrintExtraReceipt = True
        FillJournal(objJournal, True, objThisEcr, False, eJournalAddTypes.eNone, objRearForm)
        ' The item's own quantity and value are shown negated to show the reversal, for example 2
        ' at 5.00 shows as -2 and -5.00. Its condiments are not added in.
        ShowOnDisplays(objItem.Description, szCurrencySymbol, -objItem.Quantity, -objItem.TotalValue, objRearForm, objRearDisplay)
        cLog.Log(szAppPath, eLogType, "ErrorCorrect " & objItem.Description & " " & objItem.TotalValue & " (" & arrCorrected.Count & " lines)")
        Return New ArrayList(arrCorrected)
    End Function

    ' The till corrects an item (and its condiments, when asked) itself.
    Public Sub SystemErrorCorrectItem(ByVal objCurrentClerk As cClerkRec, ByVal objMainItem As cTransItem, ByVal bCondimentsToo As Boolean, ByVal objSalesBroadcast As cSalesBroadcast,
                                      ByVal objCCTVDevice As cCCTVDevice, ByVal objThisEcr As cECRRec, ByVal objJournal As CustomControl.CustomJournal)
        ' With condiments, the full CorrectLine path runs, shares included. Without them, only the
        ' item's two flags are set: its condiments stay and its adjustment shares stay unmarked.
        If bCondimentsToo Then
            CorrectLine(objMainItem, cTransItem.eCorrectionType.eItemCorrectedBeforeStore, 0)
        Else
            objMainItem.ErrorCorrected = True
            objMainItem.CorrectedStatus = cTransItem.eCorrectionType.eItemCorrectedBeforeStore
            TransactionChanged = True
        End If
        FillJournal(objJournal, True, objThisEcr)
    End Sub

    ' Lines corrected while paying are put back when the payment is abandoned.
    Public Sub ResetCorrectedInPayment()
        ' Keys whose line can no longer be found are skipped.
        For Each szKey As String In m_arrCorrectedInPayment
            Dim objLine As cTransItem = FindItem(szKey)
            If objLine Is Nothing Then Continue For
            ' The flags are cleared and every share on the line is unmarked, whatever marked it.
            ' The values CorrectLine took off adjustment lines are not added back here.
            objLine.ErrorCorrected = False
            objLine.CorrectedStatus = cTransItem.eCorrectionType.NotCorrected
            For Each objTotal As cAdjustmentTotal In objLine.AdjustmentList
                objTotal.bCorrected = False
            Next
        Next
        ' Clearing the list means a second call, or a later payment, does not restore these lines
        ' again.
        m_arrCorrectedInPayment.Clear()
    End Sub

    ' Every line of the bill corrected: the sale is voided.
    Public Function VOIDTransaction(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                    ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                    ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal lReasonCode As Long, ByVal lSecurityClerkOverride As Long) As ArrayList
        Dim arrRet As New ArrayList
        ' A snapshot of the lines not yet corrected. A condiment later in the list has already
        ' been corrected through its item, so its own call returns empty and no line is added
        ' twice.
        For Each objLine As cTransItem In Lines.Where(Function(o) Not o.ErrorCorrected).ToList
            arrRet.AddRange(CorrectLine(objLine, cTransItem.eCorrectionType.eVoid, lReasonCode))
        Next
        ' The sale is marked void even when no line was left to correct.
        TransactionSaleType = cTransItem.eLineSaleType.eVoid
        PrintVoidTransactionReceipt = True
        FillJournal(objJournal, True, objThisEcr, False, eJournalAddTypes.eNone, objRearForm)
        cLog.Log(szAppPath, eLogType, "VOIDTransaction " & TransactionGUID & " " & arrRet.Count & " lines, reason " & lReasonCode)
        Return arrRet
    End Function

    ' A line taken out of its bill altogether (it moved to another bill): its adjustment shares go.
    Public Sub RemoveItem(ByVal objJournal As CustomControl.CustomJournal, ByVal objItem As cTransItem, ByVal bTrack As Boolean, ByVal objRearForm As CustomControl.frmRearScreen)
        ' The item's unmarked shares come off their adjustment lines. Unlike CorrectLine, this
        ' does not check whether the adjustment line is corrected, and it does not mark shares
        ' that other lines hold of this line.
        For Each objTotal As cAdjustmentTotal In objItem.AdjustmentList.Where(Function(o) Not o.bCorrected)
            Dim objAdjLine As cTransItem = FindItem(objTotal.szKey)
            If objAdjLine IsNot Nothing Then objAdjLine.TotalValue -= objTotal.dValue
        Next
        ' The item is removed from every bill in m_colBills, whichever one holds it.
        For Each objBill As cTransactionItems In m_colBills.Values
            objBill.m_arrLines.Remove(objItem)
        Next
        TransactionChanged = True
        ' With no journal, only the sale changes; the display is left alone.
        If objJournal IsNot Nothing Then
            objJournal.RemoveItem(objItem.Key)
            objJournal.SubTotal = TotalToPay()
        End If
    End Sub

    ' An item given free (comped) in part or whole for a reason.
    Public Sub CompTransItem(ByVal szAppPath As String, Optional ByVal objCompRec As Object = Nothing, Optional ByVal objJournal As CustomControl.CustomJournal = Nothing, Optional ByVal szCurrencySymbol As String = "",
                             Optional ByVal objItem As cTransItem = Nothing, Optional ByVal lCompCodeNo As Long = 0, Optional ByVal objJournalItem As CustomControl.CustomJournal.CJournalItem = Nothing, Optional ByVal szReason As String = "",
                             Optional ByVal dCompValue As Decimal = 0, Optional ByVal objCurrentClerk As cClerkRec = Nothing, Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing,
                             Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByVal objCCTVDevice As cCCTVDevice = Nothing, Optional ByVal objRearDisplay As cRearDisplay = Nothing,
                             Optional ByVal lSecurityClerkOverride As Long = 0)
        ' The comp value is chosen from the code and the amount. Code 0 gives 0 (uncomped). A code
        ' with dCompValue 0 comps the whole value, for example 4.50 of 4.50. A code with 2.00
        ' comps 2.00. CompedItem follows from whether the result is nonzero.
        objItem.CompCode = lCompCodeNo
        objItem.CompValue = If(lCompCodeNo = 0, 0, If(dCompValue = 0, objItem.TotalValueIgnoreComps, CDbl(dCompValue)))
        objItem.CompedItem = objItem.CompValue <> 0
        objItem.AltDescription = szReason
        objItem.ClerkManagerOverride = lSecurityClerkOverride
        TransactionChanged = True
        If objJournal IsNot Nothing Then
            ' The journal shows the item's value before comps, while the subtotal comes from
            ' TotalToPay.
            objJournal.UpDateTotalValue(objItem.Key, objItem.TotalValueIgnoreComps)
            objJournal.SubTotal = TotalToPay()
        End If
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "CompTransItem " & objItem.Description & " code " & lCompCodeNo & " " & objItem.CompValue)
    End Sub

    ' An adjustment line's value goes down by the value (a share of it taken off an item).
    Public Sub ReduceItemValue(ByVal objAdjustmentLine As cTransItem, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal szCurrencySymbol As String)
        ' The result is rounded to two places, for example 3.00 - 0.333 = 2.667, which becomes
        ' 2.67. Math.Round rounds a midpoint to even by default.
        objAdjustmentLine.TotalValue = Math.Round(objAdjustmentLine.TotalValue - dValue, 2)
        TransactionChanged = True
    End Sub

    ' An item's share of an adjustment goes down by the value, and the adjustment line with it.
    Public Sub ReducePlusDiscount(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objCurrentClerk As cClerkRec, ByVal objTotal As cAdjustmentTotal,
                                  ByVal dValue As Double, ByVal objAdjustmentLine As cTransItem, ByVal objThisEcr As cECRRec)
        ' The share and the adjustment line go down by the same dValue, and each is rounded on its
        ' own, so they stay in step to the penny.
        objTotal.dValue = Math.Round(objTotal.dValue - dValue, 2)
        ReduceItemValue(objAdjustmentLine, dValue, objCurrentClerk, objThisEcr, objAdjustmentLine.CurrencySymbol)
        cLog.Log(szAppPath, eLogType, "ReducePlusDiscount " & objAdjustmentLine.Description & " by " & dValue)
    End Sub

    ''' <summary>
    ''' A lazy query of adjustment and service-charge lines not yet corrected. It is evaluated again
    ''' each time it is enumerated.
    ''' </summary>
    Private Function AdjustmentLines() As IEnumerable(Of cTransItem)
        Return Lines.Where(Function(o) (o.LineType = cTransItem.eLineTypes.eAdjustment OrElse o.LineType = cTransItem.eLineTypes.eServiceCharge) AndAlso Not o.ErrorCorrected)
    End Function

    ' The adjustments of the numbers held (as the table's keys) taken off.
    Public Sub RemoveAdjustmentLines(ByVal szAppPath As String, ByVal colAdjustmentNos As Hashtable, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal,
                                     ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                     ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice,
                                     ByVal lSecurityClerkOverride As Long)
        ' A Hashtable matches keys by type as well as value, so a number boxed as one integer type
        ' does not find a key stored as another. The offset is therefore tried both as it is and
        ' as an Integer.
        CorrectLines(AdjustmentLines.Where(Function(o) colAdjustmentNos.ContainsKey(o.Offset) OrElse colAdjustmentNos.ContainsKey(CInt(o.Offset))).ToList, objJournal, szAppPath, "RemoveAdjustmentLines")
    End Sub

    ' Adjustments taken off: those listed (numbers split by commas), or every one.
    Public Sub RemoveAllAdjustments(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                    ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                    ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal szAdjustments As String, ByVal lSecurityClerkOverride As Long)
        ' The list is split on commas, trimmed, and empty entries are dropped, so "3, 7,,9" gives
        ' 3, 7 and 9. A list with no numbers left removes every adjustment line. Matching compares
        ' text with CStr(Offset), so "03" does not match 3.
        Dim arrNos() As String = szAdjustments.Split(","c).Select(Function(s) s.Trim).Where(Function(s) s.Length > 0).ToArray
        CorrectLines(AdjustmentLines.Where(Function(o) arrNos.Length = 0 OrElse arrNos.Contains(CStr(o.Offset))), objJournal, szAppPath, "RemoveAllAdjustments")
    End Sub

    ' The adjustments given at subtotal taken off (service charges too, when asked).
    Public Sub RemoveSubTotalAdjustmentLines(ByVal szAppPath As String, Optional ByVal eLogType As cLog.eLogType = Nothing, Optional ByVal objJournal As CustomControl.CustomJournal = Nothing, Optional ByVal szCurrencySymbol As String = "",
                                             Optional ByVal objCurrentClerk As cClerkRec = Nothing, Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing,
                                             Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing, Optional ByVal objRearDisplay As cRearDisplay = Nothing, Optional ByVal objCCTVDevice As cCCTVDevice = Nothing,
                                             Optional ByVal bServiceChargesToo As Boolean = False, Optional ByVal lSecurityClerkOverride As Long = 0)
        ' Only lines applied at subtotal are taken. Service charges stay unless bServiceChargesToo
        ' is set.
        CorrectLines(AdjustmentLines.Where(Function(o) o.SubTotalAppliedAdjustment AndAlso (bServiceChargesToo OrElse Not o.IsServiceCharge)), objJournal, szAppPath, "RemoveSubTotalAdjustmentLines")
        ' The sale counts as not subtotalled even when no line was removed.
        DoneSubTotal = False
    End Sub

    ' The subtotal comes off (its line; the sale is no longer subtotalled), and at payment its adjustments unless asked to
    ' stay or set to stay; True when any adjustment did.
    Public Function RemoveSubTotalLines(ByVal szAppPath As String, Optional ByVal eLogType As cLog.eLogType = Nothing, Optional ByVal objJournal As CustomControl.CustomJournal = Nothing, Optional ByVal szCurrencySymbol As String = "",
                                        Optional ByVal objMediaItem As cTransItem = Nothing, Optional ByVal objCurrentClerk As cClerkRec = Nothing, Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing,
                                        Optional ByVal bDontRemoveSubTotalAdjustments As Boolean = False, Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing, Optional ByVal objRearDisplay As cRearDisplay = Nothing,
                                        Optional ByVal objCCTVDevice As cCCTVDevice = Nothing) As Boolean
        ' The subtotal line and flag are cleared first, so they go even when the adjustments are
        ' asked to stay.
        RemoveSubTotalLine(objJournal)
        DoneSubTotal = False
        If bDontRemoveSubTotalAdjustments Then Return False
        ' Each adjustment record is looked up by the line's offset. A line with no record is
        ' removed; a record set to keep subtotal adjustments in payment keeps its line.
        Dim objAdjustments As New cAdjustments
        Dim arrLines As List(Of cTransItem) = AdjustmentLines.Where(Function(o) o.SubTotalAppliedAdjustment).Where(Function(o)
                                                  Dim objRec As cAdjustmentsItem = objAdjustments.FindCache(o.Offset)
                                                  Return objRec Is Nothing OrElse Not objRec.DontRemoveSubTotalAdjustmentsInPayment
                                              End Function).ToList
        CorrectLines(arrLines, objJournal, szAppPath, "RemoveSubTotalLines")
        ' The count is of the lines handed to CorrectLines. AdjustmentLines holds only uncorrected
        ' lines, so each of these was corrected.
        Return arrLines.Count > 0
    End Function

    ' The service charges taken off (and the sale marked as having had them taken off, when asked).
    Public Function RemoveServiceCharge(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                        ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                                        ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice,
                                        ByVal bMarkRemoved As Boolean, ByVal lSecurityClerkOverride As Long) As Boolean
        ' Every uncorrected service charge is taken, whether or not it was applied at subtotal.
        Dim arrLines As List(Of cTransItem) = AdjustmentLines.Where(Function(o) o.IsServiceCharge).ToList
        CorrectLines(arrLines, objJournal, szAppPath, "RemoveServiceCharge")
        ' ServiceChargeRemoved is only set here, never cleared, and only when asked and when at
        ' least one charge was found.
        If bMarkRemoved AndAlso arrLines.Count > 0 Then ServiceChargeRemoved = True
        Return arrLines.Count > 0
    End Function

    ' The adjustments a card gave, taken off.
    Public Sub RemoveAdjustmentItems(ByVal szAppPath As String, ByVal iLogType As Integer, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                     ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                     ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long,
                                     ByVal eCardType As cTransItem.eCardType, ByVal szCardNo As String)
        ' With no card number given, every adjustment from that card type goes. Otherwise the
        ' number must match too.
        CorrectLines(AdjustmentLines.Where(Function(o) o.CardTypeUsed = eCardType AndAlso (szCardNo.Length = 0 OrElse o.CardNoUsed = szCardNo)), objJournal, szAppPath, "RemoveAdjustmentItems")
    End Sub

    ' The lines a voucher system gave (for a user, when named), taken off.
    Public Sub RemoveVoucherItems(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                  ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long,
                                  ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, ByVal szUserID As String)
        ' Any line type can match. Lines with VoucherSystem 0 never match, even when
        ' eVoucherSystem is 0.
        CorrectLines(Lines.Where(Function(o) o.VoucherSystem = eVoucherSystem AndAlso o.VoucherSystem <> 0 AndAlso (szUserID.Length = 0 OrElse o.UserID = szUserID)), objJournal, szAppPath, "RemoveVoucherItems")
    End Sub

    ''' <summary>
    ''' Takes off the lines that GetAutoAddedVoucherItems returns for the system and user, cast back
    ''' from the ArrayList.
    ''' </summary>
    Public Sub RemoveAutoAddedVoucherItems(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                           ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                           ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long,
                                           ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, ByVal szUserID As String)
        CorrectLines(GetAutoAddedVoucherItems(eVoucherSystem, szUserID).Cast(Of cTransItem), objJournal, szAppPath, "RemoveAutoAddedVoucherItems")
    End Sub

    ' The Como vouchers whose code starts with the prefix, and the Como deals whose tag (GivexReplyData) starts with it, taken off.
    Public Sub RemoveComoItems(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCodePrefix As String,
                               ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                               ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long)
        CorrectLines(Lines.Where(Function(o) o.VoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Como AndAlso (o.VoucherCodeUsed.StartsWith(szCodePrefix) OrElse o.GivexReplyData.StartsWith(szCodePrefix))), objJournal, szAppPath, "RemoveComoItems")
    End Sub

    ' The Como customer and every Como voucher taken off.
    Public Sub RemoveAllComoItems(ByVal szAppPath As String, ByVal objVoucherComms As Object, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                  ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long)
        ' Every Como customer line goes, and every line of any type whose voucher system is Como.
        CorrectLines(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eComoCustomer OrElse o.VoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.Como), objJournal, szAppPath, "RemoveAllComoItems")
    End Sub

    ' The lines of one Logic Group loyalty transaction taken off.
    Public Sub RemoveLogicGroupItems(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal lLoyaltyTransID As Long,
                                     ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                     ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long)
        ' A loyalty transaction ID of 0 matches no line, so lines with no loyalty transaction are
        ' never taken.
        CorrectLines(Lines.Where(Function(o) o.LoyaltyTransID = lLoyaltyTransID AndAlso lLoyaltyTransID <> 0), objJournal, szAppPath, "RemoveLogicGroupItems")
    End Sub

    ' A loyalty customer of a card type (and card) taken off.
    Public Sub RemoveLoyaltyCustomer(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                     ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                     ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long,
                                     ByVal eCardType As cTransItem.eCardType, ByVal szCardNo As String)
        ' Here the card number must match exactly, unlike RemoveAdjustmentItems. Items are never
        ' taken, only the customer and other non-item lines on the card.
        CorrectLines(Lines.Where(Function(o) o.CardTypeUsed = eCardType AndAlso o.CardNoUsed = szCardNo AndAlso o.LineType <> cTransItem.eLineTypes.eItem), objJournal, szAppPath, "RemoveLoyaltyCustomer")
    End Sub

    ' The payments of a media type (on a card, when named) taken off.
    Public Sub RemoveMediaItems(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec,
                                ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long,
                                ByVal eMediaType As cMediaRec.eNumMediaTypes, ByVal szCardNo As String)
        ' For a media line, the media type is compared with SalesGroup. With no card number given,
        ' every payment of that type goes.
        CorrectLines(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eMedia AndAlso o.SalesGroup = eMediaType AndAlso (szCardNo.Length = 0 OrElse o.CardNoUsed = szCardNo)), objJournal, szAppPath, "RemoveMediaItems")
    End Sub

    ' The lines a voucher gave (adjustments and payments), by its system and code.
    Public Function GetVoucherItems(ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, ByVal szVoucherCode As String) As ArrayList
        ' Only uncorrected lines with exactly this code are returned, of any line type.
        Return New ArrayList(Lines.Where(Function(o) Not o.ErrorCorrected AndAlso o.VoucherSystem = eVoucherSystem AndAlso o.VoucherCodeUsed = szVoucherCode).ToList)
    End Function

    ' The lines a voucher system added by itself (for a user, when named).
    Public Function GetAutoAddedVoucherItems(ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, ByVal szUserID As String) As ArrayList
        ' Only uncorrected lines flagged as auto-added are returned. With no user given, every
        ' user's lines of that system match.
        Return New ArrayList(Lines.Where(Function(o) Not o.ErrorCorrected AndAlso o.AutoAddedLine AndAlso o.VoucherSystem = eVoucherSystem AndAlso (szUserID.Length = 0 OrElse o.UserID = szUserID)).ToList)
    End Function
#End Region

End Class
