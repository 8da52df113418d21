' AddPlu turns a PLU sale into one bill line and places it. It signs the quantity and value,
' builds the description from modifier text and the prefix and suffix, and creates the line
' through NewLine. It then fills the line from the PLU record, its sales group and the modifier
' caches, and sets which kitchen printer and video slots the line goes to. AddLine then inserts
' and shows it. After that the automatic adjustments may be checked, and a one-off PLU shift is
' cleared. Join builds every description here.
Partial Public Class cTransaction

#Region "Selling a PLU"
    ' A PLU sold: a negative quantity, or any in refund mode, sells it back (the line keeps its quantity,
    ' value and weight unsigned and is marked refunded). A condiment goes under its main item, with the main's kitchen
    ' printers and videos; a main item goes to the PLU's. dMealDealIncrease is the part of the value
    ' that its main item's meal deal added.
    Public Function AddPlu(ByVal szAppPath As String, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal iQty As Integer,
                           ByVal dPluPrice As Double, ByVal objPluRec As cPluRec, ByVal dTotalValue As Double, ByVal objClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                           ByVal szAfterKey As String, ByVal objMainPlu As cTransItem, ByVal szKPMessage As String, ByVal bThisMainPluHasCondiments As Boolean,
                           ByVal bCanBeErrorCorrected As Boolean, ByVal objRearForm As CustomControl.frmRearScreen, ByVal lPriceLevel As Integer,
                           ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal lSoldFromKeyboardNo As Long,
                           ByVal bSoldFromGroupsKeyboard As Boolean, ByVal lUsePrintGroup As Long, ByVal lUpSoldFromPLUNo As Long, ByVal bRefundsGotoKP As Boolean,
                           ByVal bWastageGotoKP As Boolean, ByVal szCardNoUsed As String, ByVal lSchemeNoUsed As Long, ByVal dPluWeight As Double,
                           ByVal iModifierNo As Integer, ByVal objCCTV As cCCTVDevice, ByVal szAltDescription As String, ByVal bManualWeightEntry As Boolean,
                           ByVal objStatusBarBottom As CustomControl.StatusBarControl, ByVal szPLUPreFix As String, ByVal bCondimentsGrouped As Boolean,
                           ByVal iQtyMultiplyer As Integer, ByVal lSoldFromQuickServiceKeyboardNo As Long, ByVal bPriceWasOverride As Boolean,
                           ByVal dtCardExpireDate As Date, ByVal szStringData1 As String, ByVal szGuestName As String, ByVal lClerkManagerOverride As Long,
                           ByVal bAdHocCondiment As Boolean, ByVal szDescription As String, ByVal bUnattended As Boolean, ByVal lEcrLocation As Long,
                           ByVal eSource As cTransItem.eAddSource, ByVal lPreSalesDetID As Long, ByVal bCheckAdjustmentTrigger As Boolean,
                           ByVal szLinkedPluModGUID As String, ByVal dCondimentValue As Double, ByVal bIgnoreQtyForReports As Boolean, ByVal dtCardIssuedDate As Date,
                           ByVal bCardEnabled As Boolean, ByVal szPLUSuffix As String, ByVal iSoldFromKeyboardPageNo As Integer, ByVal iSeatingArea As Integer,
                           ByVal dMealDealIncrease As Decimal) As cTransItem
        ' Without a PLU record nothing is added and nothing in the sale changes, so a PLU shift
        ' stays active as well.
        If objPluRec Is Nothing Then Return Nothing
        ' Refund mode marks the line refunded, but only a negative quantity flips the sign. For
        ' example, iQty -2 with dTotalValue -6 reaches NewLine as quantity 2 and value 6, giving
        ' an ItemPrice of 3.
        Dim bRefund As Boolean = iQty < 0 OrElse RefundFlags.IsRefund
        Dim iSign As Integer = If(iQty < 0, -1, 1)
        Dim szName As String = If(String.IsNullOrEmpty(szDescription), objPluRec.Description, szDescription)
        ' A modifier puts its text before and after the item; the PLU's own text for modifier 1 comes first.
        If iModifierNo = 1 AndAlso (objPluRec.Modifier1Prefix.Length > 0 OrElse objPluRec.Modifier1Suffix.Length > 0) Then
            ' Modifier 1 uses the PLU's own text instead of the modifier record, but only when
            ' that text exists; otherwise it falls through to the cached modifier below.
            szName = Join(objPluRec.Modifier1Prefix, szName, objPluRec.Modifier1Suffix)
        ElseIf iModifierNo > 0 Then
            Dim objModifier As cModifiersRec = New cModifiers().FindCache(iModifierNo)
            ' A modifier number missing from the cache leaves the name as it was.
            If objModifier IsNot Nothing Then szName = Join(objModifier.ItemPrefix, szName, objModifier.ItemSuffix)
        End If
        ' NewLine stamps the clerk, terminal, seat, bill and business date, and records the clerk
        ' and terminal as the sale's last ones. With a quantity of 0 the ItemPrice equals the
        ' whole value.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.PluLine, Join(szPLUPreFix, szName, szPLUSuffix), dTotalValue * iSign, objClerk, objThisEcr, iQty * iSign)
        ' A sales group not in the cache gives MajorGroup 0.
        Dim objGroup As cSalesGroupRec = New cSalesGroups().FindCache(objPluRec.m_iSalesGroup)
        With objItem
            .Offset = objPluRec.m_lPluNo
            .CountDownGroup = cPLUCountDownGroupsDet.FindGroupForPLU(objPluRec.m_lPluNo)
            .Refunded = bRefund
            ' Wastage is decided by the sale's flags, not by the caller.
            .LineSalesType = If(WastageFlags.IsWastage, cTransItem.eLineSaleType.eLineWastage, cTransItem.eLineSaleType.eLineSoldOrRefunded)
            .PluWeight = Math.Abs(dPluWeight)
            .ReceiptDescription = objPluRec.AltReceiptDescription
            .SalesGroup = objPluRec.m_iSalesGroup
            .MajorGroup = If(objGroup Is Nothing, 0, objGroup.m_iMajorGroup)
            .PrinterGroup = If(lUsePrintGroup > 0, lUsePrintGroup, objPluRec.m_iPrinterGroup)
            ' A print group or price level passed as 0 or less falls back to the PLU's printer
            ' group or the sale's price level.
            .PriceLevel = If(lPriceLevel > 0, lPriceLevel, PriceLevel)
            .CreditType = objPluRec.m_eCreditPluType
            .CookingTimeMins = objPluRec.m_dCookingTimeMins
            .CoversFactor = objPluRec.m_dCoversFactor
            .TicketsToPrint = objPluRec.m_iTicketsToPrint
            .QSRItemType = objPluRec.m_iQSRItemType
            .PlayLinkGroup = objPluRec.PlayLinkGroup
            ' This uses the signed iQty rather than the unsigned quantity, so 5 points with iQty
            ' -2 gives -10.
            .CardPointsGained = objPluRec.EmployeePoints * iQty
            .ManualMessage = objPluRec.m_bManualMessage
            ' Precedence is the caller's message, then the PLU's kitchen text, then the line
            ' description built above.
            .KPDescription = If(Not String.IsNullOrEmpty(szKPMessage), szKPMessage, If(objPluRec.AltKPDescription.Length > 0, objPluRec.AltKPDescription, .Description))
            .HasCondiments = bThisMainPluHasCondiments
            .AllowErrorCorrect = bCanBeErrorCorrected
            .SoldFrom_KeyboardNo = lSoldFromKeyboardNo
            .SoldFrom_GroupsKeyboard = bSoldFromGroupsKeyboard
            .SoldFrom_QuickServiceKeyboardNo = lSoldFromQuickServiceKeyboardNo
            .SoldFrom_KeyboardPageNo = iSoldFromKeyboardPageNo
            .UpSoldFromPLU = lUpSoldFromPLUNo
            .CardNoUsed = If(szCardNoUsed, String.Empty)
            .SchemeNoUsed = lSchemeNoUsed
            .ModifierNo = iModifierNo
            ' Its stock quantity is its quantity times its modifier's factor, else its quantity.
            .StockModifier = 1
            If iModifierNo > 0 Then
                Dim objStockModifier As cModifiersRec = New cModifiers().FindCache(iModifierNo)
                If objStockModifier IsNot Nothing AndAlso objStockModifier.Factor <> 0 Then .StockModifier = objStockModifier.Factor
            End If
            ' A quantity of 2 with a modifier factor of 3 gives a stock quantity of 6. A factor of
            ' 0, or an unknown modifier, leaves the factor at 1.
            .StockQuantity = .Quantity * .StockModifier
            .AltDescription = If(szAltDescription, String.Empty)
            .ManualWeightEntry = bManualWeightEntry
            .PLUPrefix = If(szPLUPreFix, String.Empty)
            .PLUSuffix = If(szPLUSuffix, String.Empty)
            .CondimentsGrouped = bCondimentsGrouped
            .QtyMultiplyer = iQtyMultiplyer
            .PriceWasOverride = bPriceWasOverride
            .CardExpireDate = dtCardExpireDate
            .CardIssuedDate = dtCardIssuedDate
            .CardEnabled = bCardEnabled
            .StringData1 = If(szStringData1, String.Empty)
            .RoomDescription = If(szGuestName, String.Empty)
            .AdHocCondiment = bAdHocCondiment
            .AddSource = eSource
            .LongData1 = lPreSalesDetID
            .LinkedPluModGUID = If(szLinkedPluModGUID, String.Empty)
            .CondimentValue = dCondimentValue
            .IgnoreQtyForReports = bIgnoreQtyForReports
            ' A seating area or location only overrides what NewLine copied from the sale when one
            ' is given.
            If iSeatingArea > 0 Then .SeatingArea = iSeatingArea
            If lEcrLocation <> 0 Then .EcrLocationSoldAt = lEcrLocation
        End With
        If objMainPlu IsNot Nothing Then
            objItem.SoldAsCondiment = True
            objMainPlu.HasCondiments = True
            SetKPKVProperties(objMainPlu, objItem)
            ' Defaulting to the main item's key lets AddLine place the condiment after the main
            ' item's existing condiments, keeping them in the order they were sold.
            If String.IsNullOrEmpty(szAfterKey) Then szAfterKey = objMainPlu.Key
        Else
            For iSlot As Integer = 1 To 16
                ' Bits 0 to 15 of the PLU's flags map to slots 1 to 16. For example, a KP flag of
                ' 5 selects slots 1 and 3.
                objItem.WantKPSend(iSlot) = (objPluRec.m_lKPFlag And (1L << (iSlot - 1))) <> 0
                objItem.WantKVSend(iSlot) = (objPluRec.m_lKVFlag And (1L << (iSlot - 1))) <> 0
            Next
            ' Interval flags are applied to main items only; condiments take their routing from
            ' the main item instead.
            IntervalFlags.Apply(objItem)
        End If
        ' This runs after either routing is set, so it also silences condiments. A refund or
        ' wastage line reaches no kitchen slot unless its option allows it.
        If (bRefund AndAlso Not bRefundsGotoKP) OrElse (WastageFlags.IsWastage AndAlso Not bWastageGotoKP) Then
            For iSlot As Integer = 1 To 16
                objItem.WantKPSend(iSlot) = False
                objItem.WantKVSend(iSlot) = False
            Next
        End If
        ' AddLine sets TransactionChanged, which recalculates the taxes. It also flags new items
        ' after a subtotal and shows the line on the journal and displays.
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lClerkManagerOverride, szAfterKey)
        If bCheckAdjustmentTrigger Then
            ' The line must already be in the bill before this runs, so the adjustment check can
            ' see it.
            CheckAutoApplyAdjustents(szAppPath, objJournal, szCurrencySymbol, objClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTV,
                                     lClerkManagerOverride, bUnattended, lEcrLocation)
        End If
        ' A PLU shift not marked to stay after an item goes once the item is sold.
        If PluShift > 0 AndAlso Not PluShiftStaysAfterItem Then
            PluShift = 0
            PluShiftFunctionNo = 0
        End If
        Return objItem
    End Function

    ' The words given, one space between them, the empty ones left out.
    Private Shared Function Join(ParamArray arrWords() As String) As String
        ' For example, Join("", "Cola", Nothing) gives "Cola", and all-empty words give an empty
        ' string.
        Return String.Join(" ", arrWords.Where(Function(s) Not String.IsNullOrEmpty(s)))
    End Function
#End Region

End Class
