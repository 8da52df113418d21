' Adds discounts and service charges to a sale. Each one becomes an adjustment line whose value is
' split into per-item shares; the shares are recorded on the items as adjustment totals, then
' AddLine adds the line. Keyed discounts come through AddDiscount, where PortionDiscount works out
' the shares, or AddDiscount2, where the shares are given. Configured adjustments go through
' TriggerAdjustment: it checks CheckAdjustmentRestrictions, picks the items with AdjustmentItems
' and values the reward with RewardOf. CheckAutoApplyAdjustents runs TriggerAdjustment for the
' self-applying adjustments, and CalcSubtotalAdjustments and CalcOnCoversAdjustments first correct
' the lines it added, then run it again against the sale as it stands.
Partial Public Class cTransaction

    ' Keys of the lines corrected while the sale was being paid, put back when the payment is abandoned.
    <Newtonsoft.Json.JsonProperty> Private m_arrCorrectedInPayment As New List(Of String)

#Region "Applying an adjustment"
    ' The value split over the items in proportion to their value after discounts; the last item
    ' takes what rounding leaves, so the shares add up to the value.
    Public Function PortionDiscount(ByVal dValue As Double, ByVal arrItems As ArrayList) As ArrayList
        Dim arrRet As New ArrayList
        Dim arrLines As List(Of cTransItem) = arrItems.Cast(Of cTransItem).ToList
        ' The base is the sum of the items' adjusted values, and shares are handed out in list
        ' order. An empty list skips the loop and returns an empty result; an entry that is not a
        ' cTransItem makes the Cast throw.
        Dim dBase As Double = arrLines.Sum(Function(o) o.AdjustedValue(False))
        Dim dLeft As Double = dValue
        For i As Integer = 0 To arrLines.Count - 1
            ' Example: -10 over three items of 10 each gives -3.33 and -3.33, and the last takes
            ' the -3.34 left. When the base is 0, every share but the last is 0, so the last item
            ' carries the whole value.
            Dim dShare As Double = If(i = arrLines.Count - 1, dLeft, If(dBase = 0, 0, Math.Round(dValue * arrLines(i).AdjustedValue(False) / dBase, 2)))
            ' Rounding what is left at each step keeps floating-point error from building up in
            ' the last item's share.
            dLeft = Math.Round(dLeft - dShare, 2)
            arrRet.Add(New cTransItem.cAddAdjustmentTotal With {.m_objTransItem = arrLines(i), .m_dValue = dShare})
        Next
        Return arrRet
    End Function

    ' An adjustment line of the value (below nothing: a discount; above: a charge), each item's share
    ' kept on the item; in refund mode the line is refunded, as the items are.
    Private Function ApplyAdjustment(ByVal lAdjustMentNo As Long, ByVal szDescription As String, ByVal dValue As Double, ByVal arrShares As ArrayList,
                                     ByVal bServiceCharge As Boolean, ByVal objClerk As cClerkRec, ByVal objEcr As cECRRec, ByVal eVoucherSystem As Integer,
                                     ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objRearForm As CustomControl.frmRearScreen,
                                     ByVal objRearDisplay As cRearDisplay, ByVal lSecurityClerkOverride As Long) As cTransItem
        ' The line's own value is rounded to two places, but the shares are used exactly as passed
        ' in. The line type follows bServiceCharge.
        Dim objLine As cTransItem = NewLine(If(bServiceCharge, cTransItem.eLineTypes.eServiceCharge, cTransItem.eLineTypes.eAdjustment), szDescription, Math.Round(dValue, 2), objClerk, objEcr)
        ' The adjustment number is kept in Offset; AdjustmentTriggeredTimes counts givings by
        ' matching on it.
        objLine.Offset = lAdjustMentNo
        ' The line follows the sale's refund mode, so it is refunded along with the items it
        ' adjusts.
        objLine.Refunded = RefundFlags.IsRefund
        objLine.IsServiceCharge = bServiceCharge
        objLine.VoucherSystem = eVoucherSystem
        For Each objShare As cTransItem.cAddAdjustmentTotal In arrShares
            Dim objItem As cTransItem = objShare.m_objTransItem
            ' The key of the new line goes into szKey, which lets AdjustmentListForPlus find this
            ' line again through FindItem. The key is read as NewLine returned it, before AddLine.
            ' dValueAtTimeOfAdjustment is evaluated before AddAdjustment runs, so it holds the
            ' item's value without this share. Each share gets its own GUID.
            objItem.AddAdjustment(New cAdjustmentTotal With {.szKey = objLine.Key, .lLineKey = objItem.LineKey, .lAdjustMentNo = lAdjustMentNo,
                .lPluNo = objItem.Offset, .dValue = objShare.m_dValue, .dValueAtTimeOfAdjustment = objItem.AdjustedValue(False), .iQty = objItem.Quantity,
                .iUseItemQty = objItem.Quantity, .bServiceCharge = bServiceCharge, .iVoucherSystem = eVoucherSystem, .PluDiscLineGUID = Guid.NewGuid.ToString})
        Next
        ' AddLine's result is what callers receive and then set further properties on.
        Return AddLine(objLine, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' The items a discount goes over: those given, else every item of the bill that adds to its total.
    Private Function DiscountItems(ByVal arrItems As IEnumerable) As ArrayList
        ' Entries that are not cTransItem are dropped silently. If the given list holds no items
        ' at all, the whole bill is used instead.
        If arrItems IsNot Nothing Then
            Dim arrRet As New ArrayList(arrItems.Cast(Of Object).Where(Function(o) TypeOf o Is cTransItem).ToList)
            If arrRet.Count > 0 Then Return arrRet
        End If
        ' Lines that do not add to the subtotal, and service-charge lines, are never discounted.
        ' This is the same set BasketItems(0) returns.
        Return New ArrayList(ItemLines(False).Where(Function(o) o.AddToSubTotal AndAlso Not o.IsServiceCharge).ToList)
    End Function

    ' A discount of the value keyed or sent by a voucher service, over the items given (or all).
    Public Function AddDiscount(ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec, ByVal lAdjustMentNo As Long, ByVal szDescription As String,
                                ByVal dValue As Double, ByVal objThisEcr As cECRRec, Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing, Optional ByVal objRearDisplay As cRearDisplay = Nothing,
                                Optional ByVal objCCTVDevice As cCCTVDevice = Nothing, Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByVal arrItems As ArrayList = Nothing, Optional ByVal lEcrLocation As Long = 0,
                                Optional ByVal eSource As cTransItem.eAddSource = Nothing, Optional ByVal szCurrencySymbol As String = "", Optional ByVal szPepperRewardID As String = "",
                                Optional ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = Nothing, Optional ByVal szVoucherCode As String = "",
                                Optional ByVal eRewardType As cTransItem.enumAdjustmentRewardType = Nothing, Optional ByVal bRedeemVoucherAtEnd As Boolean = False, Optional ByVal szAppPath As String = "",
                                Optional ByVal szFrom As String = "") As AddDiscountResult
        Dim objRet As New AddDiscountResult
        Dim arrLines As ArrayList = DiscountItems(arrItems)
        ' With nothing to discount, the caller gets an error result and no line is added.
        If arrLines.Count = 0 Then
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No Items To Discount")
            Return objRet
        End If
        ' The sign of dValue is ignored. The discount is always negative and never more than the
        ' items are worth: 15 or -15 over items totalling 12 gives -12.
        Dim dDiscount As Double = -Math.Min(Math.Abs(dValue), arrLines.Cast(Of cTransItem).Sum(Function(o) o.AdjustedValue(False)))
        ' The shares come from PortionDiscount over the same items, so they add up to exactly
        ' dDiscount.
        objRet.m_objDiscitem = ApplyAdjustment(lAdjustMentNo, szDescription, dDiscount, PortionDiscount(dDiscount, arrLines), False, objCurrentClerk, objThisEcr,
                                               eVoucherSystem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, 0)
        With objRet.m_objDiscitem
            ' The selling location is changed only when one is given; 0 leaves the line's own
            ' value.
            If lEcrLocation <> 0 Then .EcrLocationSoldAt = lEcrLocation
            .AddSource = eSource
            .PepperRewardID = szPepperRewardID
            .VoucherCodeUsed = szVoucherCode
            .AdjustmentRewardType = eRewardType
            .RedeemVoucherAtEnd = bRedeemVoucherAtEnd
        End With
        ' The log shows the capped discount, not the value that was keyed.
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "AddDiscount from " & szFrom & ": " & szDescription & " " & dDiscount)
        Return objRet
    End Function

    ' A discount (or service charge) with each item's share given.
    Public Function AddDiscount2(ByVal objJournal As CustomControl.CustomJournal, ByVal objCurrentClerk As cClerkRec, ByVal lAdjustMentNo As Long, ByVal szDescription As String,
                                 ByVal dValue As Double, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                 ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast, ByVal arrApplyItems() As cApplyDiscItem, ByVal lEcrLocation As Long,
                                 Optional ByVal eSource As cTransItem.eAddSource = cTransItem.eAddSource.eNone, Optional ByVal szCurrencySymbol As String = "", Optional ByVal szPepperRewardID As String = "",
                                 Optional ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = Nothing, Optional ByVal szVoucherCode As String = "", Optional ByVal objAssets As Object = Nothing,
                                 Optional ByVal bIsServiceCharge As Boolean = False, Optional ByVal szAppPath As String = "", Optional ByVal szFrom As String = "") As cTransItem
        Dim arrShares As New ArrayList
        If arrApplyItems IsNot Nothing Then
            For Each objApply As cApplyDiscItem In arrApplyItems
                ' Shares are matched by LineKey among lines that are not error-corrected; keys
                ' that match nothing are skipped. Unlike AddDiscount, dValue is neither capped nor
                ' made negative, and the given shares are used as they are.
                Dim objItem As cTransItem = Lines.FirstOrDefault(Function(o) o.LineKey = objApply.m_lLineKey AndAlso Not o.ErrorCorrected)
                If objItem IsNot Nothing Then arrShares.Add(New cTransItem.cAddAdjustmentTotal With {.m_objTransItem = objItem, .m_dValue = objApply.m_dItemDisc})
            Next
        End If
        ' If no given key matched a line, the value is spread over every discountable item.
        If arrShares.Count = 0 Then arrShares = PortionDiscount(dValue, DiscountItems(Nothing))
        Dim objLine As cTransItem = ApplyAdjustment(lAdjustMentNo, szDescription, dValue, arrShares, bIsServiceCharge, objCurrentClerk, objThisEcr, eVoucherSystem,
                                                    objJournal, szCurrencySymbol, objRearForm, objRearDisplay, 0)
        If lEcrLocation <> 0 Then objLine.EcrLocationSoldAt = lEcrLocation
        objLine.AddSource = eSource
        objLine.PepperRewardID = szPepperRewardID
        objLine.VoucherCodeUsed = szVoucherCode
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "AddDiscount2 from " & szFrom & ": " & szDescription & " " & dValue)
        Return objLine
    End Function

    ' A share of an adjustment moved with an item to this bill (a split): the item takes the shares,
    ' and the adjustment line here carries their value.
    Public Sub AddAdj2(ByVal szAppPath As String, ByVal objJournal As CustomControl.CustomJournal, ByVal objAdjustmentLine As cTransItem, ByVal arrTotals As ArrayList,
                       ByVal objNewItem As cTransItem, ByVal bAddLine As Boolean, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec)
        ' Each total is pointed at this bill's adjustment line. The list passed in is changed in
        ' place.
        For Each objTotal As cAdjustmentTotal In arrTotals
            objTotal.szKey = objAdjustmentLine.Key
            If objNewItem IsNot Nothing Then objNewItem.AddAdjustment(objTotal)
        Next
        ' The line is added only when asked and only once. Otherwise the journal's shown value for
        ' the line and the subtotal are brought up to date. When there is no journal, nothing more
        ' happens.
        If bAddLine AndAlso Not Lines.Contains(objAdjustmentLine) Then
            ' The rear screen and rear display are not updated for a moved line.
            AddLine(objAdjustmentLine, objJournal, objAdjustmentLine.CurrencySymbol, Nothing, Nothing)
        ElseIf objJournal IsNot Nothing Then
            objJournal.UpDateTotalValue(objAdjustmentLine.Key, objAdjustmentLine.TotalValue)
            objJournal.SubTotal = TotalToPay()
        End If
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "AddAdj2 " & objAdjustmentLine.Description & " " & arrTotals.Count & " shares")
    End Sub

    ' The discounts (and their lines) on an item, for the item's details.
    Public Sub AdjustmentListForPlus(ByVal objItem As cTransItem, ByRef arrDescriptions() As String, ByRef arrLines() As cTransItem, ByRef iCount As Integer)
        ' Corrected totals are skipped, and so are totals whose line is not found on this bill.
        For Each objTotal As cAdjustmentTotal In objItem.AdjustmentList.Where(Function(o) Not o.bCorrected)
            Dim objLine As cTransItem = FindItem(objTotal.szKey)
            If objLine Is Nothing Then Continue For
            ' Both arrays grow by one slot for each line found, starting at the iCount passed in.
            ' iCount ends as the number of entries filled, so a caller can append to arrays it has
            ' already filled.
            ReDim Preserve arrDescriptions(iCount)
            ReDim Preserve arrLines(iCount)
            ' Each description is the line's description followed by this item's share, shown to
            ' two decimals.
            arrDescriptions(iCount) = objLine.Description & " " & objTotal.dValue.ToString("0.00")
            arrLines(iCount) = objLine
            iCount += 1
        Next
    End Sub
#End Region

#Region "Adjustments by their number"
    ' How often an adjustment was given in the sale (for a reward, a voucher system or a user when named).
    Public Function AdjustmentTriggeredTimes(ByVal lAdjustMentNo As Long, Optional ByVal szID As String = "",
                                             Optional ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = Nothing,
                                             Optional ByVal szUserID As String = "") As Integer
        ' Only adjustment and service-charge lines that are not error-corrected count. Each filter
        ' applies only when given: an empty code, voucher system 0 or an empty user ID match any
        ' line. AllLines is searched here, not Lines.
        Return AllLines.Where(Function(o) (o.LineType = cTransItem.eLineTypes.eAdjustment OrElse o.LineType = cTransItem.eLineTypes.eServiceCharge) AndAlso Not o.ErrorCorrected _
                                  AndAlso o.Offset = lAdjustMentNo AndAlso (szID.Length = 0 OrElse o.VoucherCodeUsed = szID) _
                                  AndAlso (eVoucherSystem = 0 OrElse o.VoucherSystem = eVoucherSystem) AndAlso (szUserID.Length = 0 OrElse o.UserID = szUserID)).Count
    End Function

    ''' <summary>
    ''' Counts lines of any type that carry the reward ID and are not error-corrected. An empty user
    ''' ID counts them across all users.
    ''' </summary>
    Public Function PepperAdjustmentTriggeredTimes(ByVal szRewardID As String, ByVal szUserID As String) As Integer
        Return AllLines.Where(Function(o) Not o.ErrorCorrected AndAlso o.PepperRewardID = szRewardID AndAlso (szUserID.Length = 0 OrElse o.UserID = szUserID)).Count
    End Function

    ' The items of an adjustment group (basket), every item when the group is 0.
    Private Function BasketItems(ByVal lGroupNo As Long) As List(Of cTransItem)
        ' The candidates are the same as in DiscountItems' fallback: lines that add to the
        ' subtotal and are not service charges.
        Dim arrItems As List(Of cTransItem) = ItemLines(False).Where(Function(o) o.AddToSubTotal AndAlso Not o.IsServiceCharge).ToList
        If lGroupNo = 0 Then Return arrItems
        Dim objGroup As cAdjustMentGroupsDetailCacheRec = New cAdjustMentGroupsDetail().FindCache(lGroupNo)
        ' An unknown group gives an empty basket. RequirementMet then holds only when no minimum
        ' value is set and the required value is 0 or below.
        If objGroup Is Nothing Then Return New List(Of cTransItem)
        Dim arrRet As New List(Of cTransItem)
        For Each objItem As cTransItem In arrItems
            Dim objStatus As cAdjustMentGroupsDetailCacheRec.cBasketStatus = objGroup.BelongsToBasket(objItem.Offset, objItem.SalesGroup, objItem.MajorGroup, objItem.ModifierNo)
            ' Items the group does not link, or explicitly excludes, are left out.
            If objStatus.m_eInGroup = cAdjustMentGroupsDetailRec.enumLinkType.eNone OrElse objStatus.m_bExclude Then Continue For
            ' The item is tagged with the basket number, once only. This happens on every call,
            ' including the restriction checks that give nothing.
            If objItem.AssignedBaskets Is Nothing Then objItem.AssignedBaskets = New List(Of Integer)
            If Not objItem.AssignedBaskets.Contains(CInt(lGroupNo)) Then objItem.AssignedBaskets.Add(CInt(lGroupNo))
            arrRet.Add(objItem)
        Next
        Return arrRet
    End Function

    ' Whether a requirement line is met by its basket.
    Private Shared Function RequirementMet(ByVal objWatch As cAdjustmentWatchesItem, ByVal arrBasket As List(Of cTransItem)) As Boolean
        ' The basket value is checked against the minimum and maximum first, each only when set
        ' above zero.
        Dim dValue As Double = arrBasket.Sum(Function(o) o.AdjustedValue(False))
        If objWatch.m_RequireMentMinValue > 0 AndAlso dValue < objWatch.m_RequireMentMinValue Then Return False
        If objWatch.m_RequireMentMaxValue > 0 AndAlso dValue > objWatch.m_RequireMentMaxValue Then Return False
        Select Case objWatch.m_RequireMentMethod
            Case cAdjustmentWatchesItem.eNumReqMethod.NumberOfItemsInBasket, cAdjustmentWatchesItem.eNumReqMethod.NumberOfItemsInMenu
                ' Counting by distinct Offset means three of the same item count as one here. In
                ' the Case Else branch below, the same three count as 3 because quantities are
                ' summed.
                Return arrBasket.Select(Function(o) o.Offset).Distinct.Count >= objWatch.m_RequireMentValue
            Case Else
                Return arrBasket.Sum(Function(o) o.Quantity) >= objWatch.m_RequireMentValue
        End Select
    End Function

    ' Whether an adjustment may be given now: it is enabled, in its dates and time windows, on its kind of track, for
    ' the covers and subtotal, and not given as often as it may be already.
    Public Function CheckAdjustmentRestrictions(ByVal objThisEcr As cECRRec, ByVal lEcrLocation As Long, ByVal objAdjustment As cAdjustmentsItem, ByVal iCovers As Integer,
                                                ByVal bIgnoreMaxQty As Boolean) As cAdjustmentResult
        Dim objRet As New cAdjustmentResult With {.MsgBoxTitle = objAdjustment.Description}
        ' Dates are judged by the terminal's business date, or by today when there is no terminal.
        Dim dtDay As Date = If(objThisEcr Is Nothing, Date.Today, objThisEcr.BusinessDate)
        ' A cover count passed above zero takes the place of the sale's own covers.
        Dim iSaleCovers As Integer = If(iCovers > 0, iCovers, Covers(False))
        Dim dSubTotal As Double = CDbl(SaleTotal(False))
        ' The checks run in this order and stop at the first failure, so the message names only
        ' that one.
        If objAdjustment.Disabled Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Disabled")
        ElseIf Not objAdjustment.InDate(dtDay) Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Not Valid Today")
        ElseIf Not New cTimeRestrictions().IsAllowed(cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR, objAdjustment.m_lAdjustMentNo) Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Not Valid At This Time")
        ElseIf TrackKind(objAdjustment.m_eApplysToTrack) <> eTrackType.TRACK_TYPE_NONE AndAlso TrackKind(objAdjustment.m_eApplysToTrack) <> TrackKind(TrackType) Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Not Allowed On This Track")
        ElseIf (objAdjustment.m_lMinCovers > 0 AndAlso iSaleCovers < objAdjustment.m_lMinCovers) OrElse (objAdjustment.m_lMaxCovers > 0 AndAlso iSaleCovers > objAdjustment.m_lMaxCovers) Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Not Allowed For #1 Covers", iSaleCovers)
        ElseIf (objAdjustment.m_dMinSubTotal > 0 AndAlso dSubTotal < objAdjustment.m_dMinSubTotal) OrElse (objAdjustment.m_dMaxSubTotal > 0 AndAlso dSubTotal > objAdjustment.m_dMaxSubTotal) Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Not Allowed For This Subtotal")
        ElseIf Not bIgnoreMaxQty AndAlso objAdjustment.m_iMaxAdjustmentQty > 0 AndAlso AdjustmentTriggeredTimes(objAdjustment.m_lAdjustMentNo) >= objAdjustment.m_iMaxAdjustmentQty Then
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Already Given")
        Else
            Dim arrWatches As List(Of cAdjustmentWatchesItem) = New cAdjustmentWatches().FindCache(objAdjustment.m_lAdjustMentNo)
            ' Every requirement line must be met by its own basket. An adjustment with no
            ' requirement lines passes.
            If arrWatches IsNot Nothing AndAlso Not arrWatches.All(Function(w) RequirementMet(w, BasketItems(w.m_AdjustMentGroupNumber))) Then
                objRet.ErrorText = cUsrTxt.Txt("Adjustment Requirements Not Met")
            End If
        End If
        ' The return code is set only on failure; a passing check keeps the result's initial code.
        If objRet.ErrorText.Length > 0 Then objRet.ReturnCode = enumErrorStatus.NotAdded
        Return objRet
    End Function

    ' The items an adjustment goes over, each with the share of the discount it takes.
    Public Function GetApplyItems(ByVal objAdjustment As cAdjustmentsItem, ByVal dTotalToPay As Decimal) As ArrayList
        ' The items and the value are worked out as in TriggerAdjustment, with dTotalToPay as the
        ' cap on what is left to give. Nothing is added to the sale; only the planned shares are
        ' returned.
        Dim arrRet As New ArrayList
        Dim arrItems As List(Of cTransItem) = AdjustmentItems(objAdjustment)
        Dim dValue As Double = RewardOf(objAdjustment, arrItems, CDbl(dTotalToPay))
        For Each objShare As cTransItem.cAddAdjustmentTotal In PortionDiscount(dValue, New ArrayList(arrItems))
            ' The original gross is the item's TotalValue, not its adjusted value.
            arrRet.Add(New cApplyDiscItem With {.m_lLineKey = objShare.m_objTransItem.LineKey, .m_dItemDisc = objShare.m_dValue,
                                                .m_dOriginalGross = objShare.m_objTransItem.TotalValue})
        Next
        Return arrRet
    End Function

    ' The items an adjustment covers: those of its requirement baskets, else every item.
    Private Function AdjustmentItems(ByVal objAdjustment As cAdjustmentsItem) As List(Of cTransItem)
        Dim arrWatches As List(Of cAdjustmentWatchesItem) = New cAdjustmentWatches().FindCache(objAdjustment.m_lAdjustMentNo)
        ' Requirement baskets are used only when the adjustment discounts by requirement and has
        ' requirement lines. Otherwise it covers every discountable item.
        If arrWatches Is Nothing OrElse objAdjustment.m_eDiscountUsing <> cAdjustmentsItem.eDiscountUsingType.DISCOUNTUSING_REQUIREMENT Then Return BasketItems(0)
        ' Distinct keeps an item found in more than one basket to a single share.
        Return arrWatches.SelectMany(Function(w) BasketItems(w.m_AdjustMentGroupNumber)).Distinct.ToList
    End Function

    ' What an adjustment gives over its items (below nothing for a discount, above for a charge); a
    ' remaining value, when given, is what is left of a reward to give.
    Private Shared Function RewardOf(ByVal objAdjustment As cAdjustmentsItem, ByVal arrItems As List(Of cTransItem), ByVal dRemainingValue As Double) As Double
        ' Every method's value is worked out as a positive amount; the sign is applied at the end.
        Dim dBase As Double = arrItems.Sum(Function(o) o.AdjustedValue(False))
        Dim dValue As Double
        Select Case objAdjustment.m_eRewardMethod
            Case cAdjustmentWatchesItem.eNumRewardMethod.eValueOff : dValue = objAdjustment.m_dRewardValue
            ' Example: items worth 25 at a fixed price of 20 give 5 off.
            Case cAdjustmentWatchesItem.eNumRewardMethod.eFixedPrice : dValue = dBase - objAdjustment.m_dRewardValue
            Case cAdjustmentWatchesItem.eNumRewardMethod.eFreeItems
                ' The cheapest line unit prices are free, as many as the reward value says. With
                ' single items at 3.00, 2.00 and 5.00 and a reward of 2, the free amount is 2.00 +
                ' 3.00 = 5.00. Lines of quantity 0 are left out, so there is no division by zero.
                dValue = arrItems.Where(Function(o) o.Quantity > 0).Select(Function(o) o.TotalValue / o.Quantity).OrderBy(Function(d) d).Take(CInt(objAdjustment.m_dRewardValue)).Sum
            ' Any other method is a percentage: 15 on items worth 40 gives 6.
            Case Else : dValue = dBase * objAdjustment.m_dRewardValue / 100
        End Select
        ' The caps are applied in order: remaining value, then minimum, then maximum, so the
        ' maximum wins over the minimum. A 6 with a minimum of 8 and a maximum of 7 ends as 7. A
        ' discount is then never more than its items are worth.
        If dRemainingValue > 0 Then dValue = Math.Min(dValue, dRemainingValue)
        If objAdjustment.m_dRewardMinValue > 0 Then dValue = Math.Max(dValue, objAdjustment.m_dRewardMinValue)
        If objAdjustment.m_dRewardMaxValue > 0 Then dValue = Math.Min(dValue, objAdjustment.m_dRewardMaxValue)
        If Not objAdjustment.m_bServiceCharge Then dValue = Math.Min(dValue, dBase)
        Return Math.Round(If(objAdjustment.m_bServiceCharge, dValue, -dValue), 2)
    End Function

    ' Gives an adjustment by its number, when it may be given; what it gave is in the result.
    Public Function TriggerAdjustment(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                      ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal lAdjustMentNo As Long, ByVal objRearForm As CustomControl.frmRearScreen,
                                      ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal bSubTotalApplied As Boolean,
                                      ByVal bCoversApplied As Boolean, ByVal bAutoAdded As Boolean, ByVal objCCTVDevice As cCCTVDevice, ByVal szItemData As String,
                                      ByVal iMaxTriggerTimes As Integer, ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, ByVal szCardNoUsed As String,
                                      ByVal lSchemeNoUsed As Long, ByVal lSecurityClerkOverride As Long, ByVal bUnattended As Boolean, ByVal bRedeemVoucherAtEnd As Boolean,
                                      ByVal eRewardType As cTransItem.enumAdjustmentRewardType, ByVal lEcrLocation As Long, ByVal lReasonCode As Long, ByVal lCost As Long,
                                      Optional ByVal dRemainingValue As Double = 0, Optional ByVal bIgnoreMaxQty As Boolean = False) As cAdjustmentResult
        Dim objAdjustment As cAdjustmentsItem = New cAdjustments().FindCache(lAdjustMentNo)
        ' An unknown number gives an error result without checking anything.
        If objAdjustment Is Nothing Then Return New cAdjustmentResult With {.ReturnCode = enumErrorStatus.eError, .ErrorText = cUsrTxt.Txt("Adjustment #1 Not Found", lAdjustMentNo)}
        ' Covers of 0 make the check use the sale's own covers.
        Dim objRet As cAdjustmentResult = CheckAdjustmentRestrictions(objThisEcr, lEcrLocation, objAdjustment, 0, bIgnoreMaxQty)
        ' This limit comes on top of the adjustment's own maximum. It counts only earlier givings
        ' whose VoucherCodeUsed equals szItemData.
        If objRet.ReturnCode = enumErrorStatus.eOK AndAlso iMaxTriggerTimes > 0 AndAlso AdjustmentTriggeredTimes(lAdjustMentNo, szItemData) >= iMaxTriggerTimes Then
            objRet.ReturnCode = enumErrorStatus.NotAdded
            objRet.ErrorText = cUsrTxt.Txt("Adjustment Already Given")
        End If
        If objRet.ReturnCode <> enumErrorStatus.eOK Then Return objRet
        Dim arrItems As List(Of cTransItem) = AdjustmentItems(objAdjustment)
        Dim dValue As Double = RewardOf(objAdjustment, arrItems, dRemainingValue)
        ' When there are no items or the value is 0, nothing is added and the result says so.
        If arrItems.Count = 0 OrElse dValue = 0 Then
            objRet.ReturnCode = enumErrorStatus.NotAdded
            objRet.ErrorText = cUsrTxt.Txt("Nothing To Adjust")
            Return objRet
        End If
        Dim objLine As cTransItem = ApplyAdjustment(lAdjustMentNo, objAdjustment.Description(True), dValue, PortionDiscount(dValue, New ArrayList(arrItems)),
                                                    objAdjustment.m_bServiceCharge, objCurrentClerk, objThisEcr, eVoucherSystem, objJournal, szCurrencySymbol,
                                                    objRearForm, objRearDisplay, lSecurityClerkOverride)
        With objLine
            .SubTotalAppliedAdjustment = bSubTotalApplied
            .CoversAppliedAdjustment = bCoversApplied
            .AutoAddedLine = bAutoAdded
            ' szItemData is stored as the voucher code, which is what the limit check above
            ' matches on later.
            .VoucherCodeUsed = szItemData
            .CardNoUsed = szCardNoUsed
            .SchemeNoUsed = lSchemeNoUsed
            .RedeemVoucherAtEnd = bRedeemVoucherAtEnd
            .AdjustmentRewardType = eRewardType
            ' A reason code of 0 falls back to the adjustment's own reason code.
            .ReasonCode = If(lReasonCode <> 0, lReasonCode, objAdjustment.m_lReasonCode)
            .CardPointsUsed = lCost
            If lEcrLocation <> 0 Then .EcrLocationSoldAt = lEcrLocation
        End With
        ' AdjustmentGiven keeps its sign: below zero for a discount, above zero for a charge.
        objRet.AdjustmentGiven = dValue
        objRet.AdjustmentLines.Add(objLine)
        cLog.Log(szAppPath, eLogType, "TriggerAdjustment " & lAdjustMentNo & " " & objLine.Description & " " & dValue)
        Return objRet
    End Function

    ' The adjustments that apply themselves are given, highest priority first, where they may be
    ' and are not given yet.
    Public Sub CheckAutoApplyAdjustents(ByVal szAppPath As String, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                        ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                        ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                        ByVal bUnattended As Boolean, ByVal lEcrLocation As Long, Optional ByVal bCoversOnly As Boolean = False)
        ' Adjustments are tried highest priority first, so one given earlier changes the items'
        ' adjusted values that later ones work from.
        For Each objAdjustment As cAdjustmentsItem In New cAdjustments().SortedPriorityCache(cAdjustments.cAdjustmentSort.eSortOrder.Priority)
            ' An adjustment given once already, on any uncorrected line, is skipped, so each is
            ' given at most once per pass. A failed trigger is not reported.
            If Not AutoApplies(objAdjustment) OrElse AdjustmentTriggeredTimes(objAdjustment.m_lAdjustMentNo) > 0 Then Continue For
            ' An adjustment counts as covers-based when either covers bound is set. Its line is
            ' flagged that way so CalcOnCoversAdjustments can find it again.
            Dim bCovers As Boolean = objAdjustment.m_lMinCovers > 0 OrElse objAdjustment.m_lMaxCovers > 0
            If bCoversOnly AndAlso Not bCovers Then Continue For
            ' Lines added here are flagged as subtotal-applied and auto-added.
            ' CalcSubtotalAdjustments corrects exactly those lines before giving them again.
            TriggerAdjustment(szAppPath, cLog.eLogType.ePosLink, objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objAdjustment.m_lAdjustMentNo, objRearForm,
                              objRearDisplay, objSalesBroadcast, True, bCovers, True, objCCTVDevice, String.Empty, 0, Nothing, String.Empty, 0, lSecurityClerkOverride,
                              bUnattended, False, cTransItem.enumAdjustmentRewardType.eNone, lEcrLocation, 0, 0)
        Next
    End Sub

    Private Shared Function AutoApplies(ByVal objAdjustment As cAdjustmentsItem) As Boolean
        ' Every apply method except the two click-only ones counts as applying itself.
        Return objAdjustment.m_ApplyMethod <> cAdjustmentsItem.eAutoApplyMethod.DontApplyClickOnAdjKeyOnly AndAlso objAdjustment.m_ApplyMethod <> cAdjustmentsItem.eAutoApplyMethod.Manual_ClickOnAdjKeyOnly
    End Function

    ' The adjustments given at subtotal are worked out again for the sale as it stands; True when its
    ' total changed.
    Public Function CalcSubtotalAdjustments(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                            ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                            ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                            ByVal lSecurityClerkOverride As Long, ByVal bUnattended As Boolean, ByVal bIgnoreCorrectedAtPayment As Boolean,
                                            ByVal bDontCalcServiceCharge As Boolean) As Boolean
        ' The total before is kept so the return value can tell whether anything changed.
        Dim dBefore As Decimal = TotalToPay()
        ' The list is copied before correcting so CorrectLine can change Lines safely. Service
        ' charges are kept when bDontCalcServiceCharge is set, and only lines this code added
        ' itself are removed.
        For Each objLine As cTransItem In Lines.Where(Function(o) o.SubTotalAppliedAdjustment AndAlso o.AutoAddedLine AndAlso Not o.ErrorCorrected _
                                                          AndAlso Not (bDontCalcServiceCharge AndAlso o.IsServiceCharge)).ToList
            CorrectLine(objLine, cTransItem.eCorrectionType.eErrorCorrectAdjustment, 0)
        Next
        ' No journal is passed, so lines are not drawn one at a time; FillJournal redraws
        ' everything afterwards. objThisEcr must not be Nothing, since its location is read here.
        CheckAutoApplyAdjustents(szAppPath, Nothing, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                 lSecurityClerkOverride, bUnattended, objThisEcr.EcrLocation)
        DoneSubTotal = True
        NewSubTotalItemsAdded = False
        Transaction.NeedSubAdjustmentRecalc = False
        FillJournal(objJournal, True, objThisEcr)
        cLog.Log(szAppPath, eLogType, "CalcSubtotalAdjustments " & dBefore & " to " & TotalToPay())
        ' Only the total is compared. Adjustments corrected and given again at the same value
        ' report False.
        Return dBefore <> TotalToPay()
    End Function

    ' The sale is subtotalled: its items are marked as subtotalled (correcting one then needs the
    ' right to) and a line shows the subtotal (it adds nothing; it goes when the subtotal does).
    Public Sub AddSubTotal(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                           ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                           ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice)
        ' Any earlier subtotal line is removed first, so the sale shows only one.
        RemoveSubTotalLine(objJournal)
        For Each objLine As cTransItem In ItemLines(False)
            objLine.SubTotalPerformed = True
        Next
        ' The line shows the amount to pay at this moment; a later change does not update it.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.SubtotalLine, cUsrTxt.Txt("SUBTOTAL"), CDbl(TotalToPay()), objCurrentClerk, objThisEcr, 1, False)
        objItem.AllowErrorCorrect = False
        objItem.QuantityColoumHidden = True
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
        DoneSubTotal = True
        NewSubTotalItemsAdded = False
        cLog.Log(szAppPath, eLogType, "AddSubTotal " & TransactionGUID & " " & objItem.TotalValue)
    End Sub

    Private Sub RemoveSubTotalLine(ByVal objJournal As CustomControl.CustomJournal)
        ' The list is copied first because RemoveItem changes Lines during the loop.
        For Each objLine As cTransItem In Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.SubtotalLine).ToList
            RemoveItem(objJournal, objLine, False, Nothing)
        Next
    End Sub

    ' The adjustments given for the covers are worked out again after the covers changed.
    Public Sub CalcOnCoversAdjustments(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String,
                                       ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                       ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                       ByVal lSecurityClerkOverride As Long, ByVal bUnattended As Boolean, ByVal lEcrLocation As Long)
        ' Every covers-based line is corrected, including ones not added automatically. Only the
        ' covers adjustments are then given again.
        For Each objLine As cTransItem In Lines.Where(Function(o) o.CoversAppliedAdjustment AndAlso Not o.ErrorCorrected).ToList
            CorrectLine(objLine, cTransItem.eCorrectionType.eErrorCorrectAdjustment, 0)
        Next
        ' No journal is passed while adjustments are given, so the journal is redrawn once
        ' afterwards.
        CheckAutoApplyAdjustents(szAppPath, Nothing, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                 lSecurityClerkOverride, bUnattended, lEcrLocation, True)
        FillJournal(objJournal, True, objThisEcr)
        cLog.Log(szAppPath, eLogType, "CalcOnCoversAdjustments for " & Covers(False) & " covers")
    End Sub
#End Region

End Class
