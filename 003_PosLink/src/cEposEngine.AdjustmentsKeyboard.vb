' Builds the reward and adjustment keys shown on the point-of-sale keyboard. GetAllowedAdjustments
' reads a transaction's uncorrected hole-punch, web-voucher and Pepper lines and its last loyalty
' card. Each reward that still has uses left becomes a keyboard key record, and rewards set to
' apply automatically are collected separately and sorted by priority. InitShowAdjustmentsKeyboard
' works from the adjustments cache instead: it filters adjustments by apply method, transaction
' restrictions and watch records, then lays the remaining keys out on the shared main keyboard
' across rows and pages, with page keys and an Exit key. It keeps the keyboard's updates suspended
' from its reset until DrawKeyboard has run.
Imports CommsInterface
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl
Imports PosLink.c5LoyaltyRequests
Imports EposDatabase.FunctionFlags.cPopUpMessage
Imports EposDatabase.FunctionFlags.cHolePunch
Imports System.Threading
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher

Imports EposDatabase.cFunctions
Imports EposDatabase.cKeyBoardButtons
Imports EposDatabase.cECRRec
Imports EposDatabase.cStockItem
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransactionItems
Imports EposDatabase.cTransactionItems.cLoyaltyInfo
Imports EposDatabase.cKeyboardDetRec
Imports EposDatabase.cKeyboardHeadRec
Imports EposDatabase.cAdjustments
Imports EposDatabase.cAdjustmentWatches
Imports EposDatabase.cAdjustmentsItem
Imports EposDatabase.cLoyaltyInfo
Imports EposDatabase.cLoyaltyInfo.cPointsRewardRec
Imports EposDatabase.cInterfaces.cPepperInterface
Imports EposDatabase.cTransItem

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Rewards Keyboard"
    ''' <summary>
    ''' Returns manual reward keys in m_arrAllowedAdjustments, a running count in m_iQty and
    ''' auto-apply records in m_arrAutoApplyRewards. When objTrans is Nothing the result is empty
    ''' apart from the optional Exit key. m_iQty is not always the number of keys, because merged
    ''' web-voucher keys add one per voucher.
    ''' </summary>
    Private Function GetAllowedAdjustments(ByRef objTrans As cTransaction, Optional ByVal bAddExit As Boolean = False, Optional ByVal eShowType As cLoyaltyRewards.eLoyaltyType = Nothing) As cGetAllowedAdjustmentsResult
        Dim objReturnInfo As New cGetAllowedAdjustmentsResult
        If objTrans Is Nothing = False Then
            ' Collects auto-apply records from both the hole-punch and Pepper passes, so they can
            ' be sorted together before being copied into the result.
            Dim arrAutoAdjustments As New ArrayList
            ' This single cAdjustments instance serves every FindCache lookup below.
            Dim AdjustmentsCache As New cAdjustments
            Dim NewKB As cKeyboardDetRec
            Dim Adjust As cAdjustmentsItem
            Dim iQty As Integer = 0
            Dim bDoPepper As Boolean
            Dim bDoLoyalty As Boolean
            Dim bDoHolePunch As Boolean
            Dim bdoWebVouchers As Boolean

            ' Each loyalty type turns on one pass, and enumAllLoyaltyTypes turns on all four. A
            ' value matching none of these cases leaves every flag False, so only the optional
            ' Exit key can be returned.
            Select Case eShowType
                Case cLoyaltyRewards.eLoyaltyType.enumAllLoyaltyTypes
                    bdoWebVouchers = True
                    bDoPepper = True
                    bDoLoyalty = True
                    bDoHolePunch = True
                Case cLoyaltyRewards.eLoyaltyType.enumHolePunch
                    bDoHolePunch = True
                Case cLoyaltyRewards.eLoyaltyType.enumWebVouchers
                    bdoWebVouchers = True
                Case cLoyaltyRewards.eLoyaltyType.enumPepper
                    bDoPepper = True
                Case cLoyaltyRewards.eLoyaltyType.enumLoyaltyCard
                    bDoLoyalty = True
            End Select

            If bDoHolePunch Then
                ' Hole-punch pass: each uncorrected hole-punch line can carry several counter
                ' results, and each result can become either a key or an auto-apply record.
                Dim arrItems As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.enumHolepunch)
                If arrItems.Count > 0 Then
                    Dim Rec As cTransactionItems.cLoyaltyInfo.cCounterResult
                    For Each olLine As cTransItem In arrItems
                        Dim arrAdjusts() As cTransactionItems.cLoyaltyInfo.cCounterResult = olLine.GetLoyaltyRewards
                        If arrAdjusts Is Nothing = False Then
                            For iRec As Integer = 0 To arrAdjusts.Length - 1
                                Rec = arrAdjusts(iRec)
                                ' A reward is considered only when it has a positive allowance, a
                                ' non-empty ID and a positive adjustment number.
                                If Rec.m_lQtyAllowed > 0 AndAlso Rec.ID.Length > 0 AndAlso Rec.m_lAdjustMentNo > 0 Then
                                    'Do we already exceed the trigger times
                                    iQty = Rec.m_lQtyAllowed - objTrans.AdjustmentTriggeredTimes(Rec.m_lAdjustMentNo, Rec.ID, enumVoucherSystem.HolePunch, olLine.UserID)
                                    ' iQty is the allowance minus how often this adjustment and
                                    ' reward ID have already triggered for the line's user. For
                                    ' example, 3 allowed with 1 triggered gives 2, while 3
                                    ' triggered gives 0 and the reward is skipped.
                                    If iQty > 0 Then
                                        Adjust = AdjustmentsCache.FindCache(Rec.m_lAdjustMentNo)
                                        ' When the cache has no entry, a new item holding only the
                                        ' adjustment number and the reward description is built,
                                        ' so the reward is still offered; its priority is whatever
                                        ' a new cAdjustmentsItem holds.
                                        If Adjust Is Nothing Then
                                            Adjust = New cAdjustmentsItem
                                            Adjust.m_lAdjustMentNo = Rec.m_lAdjustMentNo
                                            Adjust.SetDescription(Rec.Description)
                                        End If
                                        If Adjust Is Nothing = False Then
                                            ' A manual reward becomes a key whose ItemData is the
                                            ' reward ID and whose offset is the reward's index in
                                            ' the line's array. UserID ties the key back to the
                                            ' customer.
                                            If Rec.m_bAutoApply = False Then
                                                NewKB = New cKeyboardDetRec
                                                SetKeyDefaults(NewKB, Rec.Description, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, iRec)
                                                NewKB.m_ID = enumKey_Types.AdjustRewardHolePunch
                                                NewKB.ItemData = Rec.ID
                                                NewKB.UserID = olLine.UserID
                                                objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                                objReturnInfo.m_iQty += 1
                                            Else
                                                'auto apply
                                                Dim objAutoAdjust As New cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec
                                                ' The record carries what is needed to apply the
                                                ' reward without a key press: adjustment number, the
                                                ' priority used for sorting, reward ID, remaining
                                                ' quantity, source line type, cost, and the user and
                                                ' order IDs.
                                                objAutoAdjust.m_lAdjustmentNo = Adjust.m_lAdjustMentNo
                                                objAutoAdjust.m_iProirity = Adjust.m_lPriority
                                                objAutoAdjust.m_szRewardID = Rec.ID
                                                objAutoAdjust.m_lQtyToUse = iQty
                                                objAutoAdjust.m_eType = eLineTypes.enumHolepunch
                                                objAutoAdjust.m_iCost = Rec.m_lCost
                                                objAutoAdjust.m_iMaxTriggerTimes = 1
                                                objAutoAdjust.m_bMulti = Rec.m_bMulti
                                                objAutoAdjust.m_szUserID = olLine.UserID
                                                objAutoAdjust.m_szOrderID = olLine.OrderID
                                                ' A zero cost is raised to 1, so the record always
                                                ' has a positive cost.
                                                If objAutoAdjust.m_iCost = 0 Then
                                                    objAutoAdjust.m_iCost = 1
                                                End If
                                                ' Multi rewards get m_iMaxTriggerTimes 0 instead of
                                                ' 1 and a quantity of at least one. Single rewards
                                                ' keep a limit of one trigger.
                                                If Rec.m_bMulti Then
                                                    objAutoAdjust.m_iMaxTriggerTimes = 0
                                                    If objAutoAdjust.m_lQtyToUse < 1 Then
                                                        objAutoAdjust.m_lQtyToUse = 1
                                                    End If
                                                End If
                                                arrAutoAdjustments.Add(objAutoAdjust)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            ' Web-voucher pass: each uncorrected web-lookup line holds an encoded user profile in
            ' StringData1, which is decoded here to read its vouchers.
            If bdoWebVouchers Then
                ' arrPrevious maps "adjustmentNo:userID" to the key already made for it, so
                ' several vouchers for the same adjustment and user share one key.
                Dim arrPrevious As New Hashtable
                Dim arrItems As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.enumWebLookupVoucher)
                If arrItems.Count > 0 Then
                    For Each olLine As cTransItem In arrItems
                        Dim objRez As New cUserProfileResult
                        objRez.Decode(olLine.StringData1)
                        If Not objRez.m_arrVouchers Is Nothing AndAlso objRez.m_arrVouchers.Length > 0 Then
                            ' Notifications are flagged as soon as any line decodes to at least
                            ' one voucher, even if none of those vouchers is then offered.
                            objReturnInfo.m_bSetNotifications = True
                            For Each objVou As cVouchers In objRez.m_arrVouchers
                                ' Only vouchers that are not auto-apply and have an adjustment
                                ' number are offered. Auto-apply vouchers produce neither a key
                                ' nor an auto-apply record here.
                                If objVou.m_bAutoApply = False AndAlso _
                               objVou.m_lAdjustmentNo > 0 Then
                                    'Do we already exceed the trigger times
                                    iQty = objTrans.AdjustmentTriggeredTimes(objVou.m_lAdjustmentNo, objVou.m_lID, enumVoucherSystem.WebLookup, olLine.UserID)
                                    ' Unlike the other passes, iQty here counts earlier triggers
                                    ' rather than remaining uses. A voucher is therefore offered
                                    ' only while its adjustment has not yet triggered for this
                                    ' voucher ID and user.
                                    If iQty = 0 Then
                                        Dim ss As String = objVou.m_lAdjustmentNo & ":" & olLine.UserID
                                        ' For example, two vouchers for adjustment 12 and user U
                                        ' give one key. Its m_iModifier is raised twice, m_iQty
                                        ' rises by 2, and the key keeps the first voucher's ID in
                                        ' ItemData.
                                        If arrPrevious.ContainsKey(ss) = False Then
                                            NewKB = New cKeyboardDetRec()
                                            ' The key offset here is the adjustment number rather
                                            ' than an array index.
                                            SetKeyDefaults(NewKB, objVou.m_szName, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, objVou.m_lAdjustmentNo)
                                            NewKB.m_ID = enumKey_Types.AdjustRewardWebLookuup
                                            NewKB.ItemData = objVou.m_lID
                                            NewKB.UserID = olLine.UserID
                                            NewKB.m_iModifier += 1
                                            objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                            objReturnInfo.m_iQty += 1
                                            arrPrevious.Add(ss, NewKB)
                                        Else
                                            NewKB = arrPrevious.Item(ss)
                                            NewKB.m_iModifier += 1
                                            objReturnInfo.m_iQty += 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

            End If

            If bDoPepper Then
                ' Pepper pass: rewards come from uncorrected Pepper lines. For rewards that are
                ' not pseudo-currency, the Pepper interface settings decide whether they apply
                ' automatically.
                Dim arrItems As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.enumPepperItem)
                If arrItems.Count > 0 Then
                    Dim Rec As cTransactionItems.cLoyaltyInfo.cCounterResult
                    Dim objInt As New cInterfaces
                    ' The interface is fetched once before the loop, and its AutoApplyMethod is
                    ' read again for each reward that is not pseudo-currency.
                    Dim objPeppper As cInterfaces.cPepperInterface = CType(objInt.GetInterFace(cInterfaces.eInterfaceType.enumPepper, gblOptions.szAppPath), cInterfaces.cPepperInterface)
                    For Each olLine As cTransItem In arrItems
                        Dim arrAdjusts() As cTransactionItems.cLoyaltyInfo.cCounterResult = olLine.GetLoyaltyRewards
                        If arrAdjusts Is Nothing = False AndAlso arrAdjusts.Length > 0 Then
                            For iRec As Integer = 0 To arrAdjusts.Length - 1
                                Rec = arrAdjusts(iRec)
                                If Rec.m_lQtyAllowed > 0 AndAlso Rec.ID.Length > 0 AndAlso Rec.m_lAdjustMentNo > 0 Then
                                    Select Case Rec.RewardType
                                        ' A pseudo-currency reward is shown with the value left to
                                        ' spend in its button text, and never produces an
                                        ' auto-apply record.
                                        Case "PSEUDO_CURRENCY"
                                            iQty = Rec.m_lQtyAllowed
                                            Dim iUsedTimes As Integer = objTrans.PepperAdjustmentTriggeredTimes(Rec.ID, olLine.UserID)
                                            Dim iCost As Integer = Rec.m_lCost * 100
                                            Dim iVal As Decimal
                                            ' The division yields a fractional value. With 500
                                            ' allowed, 100 used and a cost of 2, iCost is 200 and
                                            ' iVal is 400 / 200 = 2. A zero cost gives 0, so no
                                            ' key is made.
                                            If iCost = 0 Then iVal = 0 Else iVal = (iQty - iUsedTimes) / iCost
                                            If iVal > 0 Then
                                                If Rec.m_lAdjustMentNo > 0 Then
                                                    Adjust = AdjustmentsCache.FindCache(Rec.m_lAdjustMentNo)
                                                    If Adjust Is Nothing Then
                                                        Adjust = New cAdjustmentsItem
                                                        Adjust.m_lAdjustMentNo = Rec.m_lAdjustMentNo
                                                        Adjust.SetDescription(Rec.Description)
                                                    End If
                                                    NewKB = New cKeyboardDetRec
                                                    ' The button text is the description followed by the
                                                    ' formatted remaining value.
                                                    SetKeyDefaults(NewKB, Rec.Description & " " & FormatVal(iVal), CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, iRec)
                                                    NewKB.m_ID = enumKey_Types.AdjustRewardPepper
                                                    NewKB.ItemData = Rec.ID
                                                    NewKB.UserID = olLine.UserID
                                                    objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                                    objReturnInfo.m_iQty += 1
                                                End If
                                            End If
                                        Case Else
                                            'Do we already exceed the trigger times
                                            If Rec.m_bMulti Then
                                                iQty = 1
                                            Else
                                                iQty = Rec.m_lQtyAllowed - objTrans.PepperAdjustmentTriggeredTimes(Rec.ID, olLine.UserID)
                                            End If
                                            If iQty > 0 Then
                                                Adjust = AdjustmentsCache.FindCache(Rec.m_lAdjustMentNo)
                                                If Adjust Is Nothing Then
                                                    Adjust = New cAdjustmentsItem
                                                    Adjust.m_lAdjustMentNo = Rec.m_lAdjustMentNo
                                                    Adjust.SetDescription(Rec.Description)
                                                End If
                                                If Adjust Is Nothing = False Then
                                                    Dim bAutoApply As Boolean = False
                                                    ' Per-offer mode uses the reward's own flag, while
                                                    ' always and never override it. Any other value
                                                    ' leaves bAutoApply False, so a key is shown.
                                                    Select Case objPeppper.AutoApplyMethod
                                                        Case cInterfaces.cPepperInterface.eNumAutoApplyMetods.eAutoApplyBasedOnOffer
                                                            bAutoApply = Rec.m_bAutoApply
                                                        Case cInterfaces.cPepperInterface.eNumAutoApplyMetods.eAlwaysApply
                                                            bAutoApply = True
                                                        Case cInterfaces.cPepperInterface.eNumAutoApplyMetods.eNeverApply
                                                            bAutoApply = False
                                                    End Select
                                                    If bAutoApply = False Then
                                                        NewKB = New cKeyboardDetRec
                                                        SetKeyDefaults(NewKB, Rec.Description, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, iRec)
                                                        NewKB.m_ID = enumKey_Types.AdjustRewardPepper
                                                        NewKB.ItemData = Rec.ID
                                                        NewKB.UserID = olLine.UserID
                                                        objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                                        objReturnInfo.m_iQty += 1
                                                    Else
                                                        'auto apply
                                                        Dim objAutoAdjust As New cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec
                                                        ' This record matches the hole-punch one, but its
                                                        ' line type records the Pepper source.
                                                        objAutoAdjust.m_lAdjustmentNo = Adjust.m_lAdjustMentNo
                                                        objAutoAdjust.m_iProirity = Adjust.m_lPriority
                                                        objAutoAdjust.m_szRewardID = Rec.ID
                                                        objAutoAdjust.m_lQtyToUse = iQty
                                                        objAutoAdjust.m_eType = eLineTypes.enumPepperItem
                                                        objAutoAdjust.m_iCost = Rec.m_lCost
                                                        objAutoAdjust.m_iMaxTriggerTimes = 1
                                                        objAutoAdjust.m_bMulti = Rec.m_bMulti
                                                        objAutoAdjust.m_szOrderID = olLine.OrderID
                                                        objAutoAdjust.m_szUserID = olLine.UserID
                                                        If objAutoAdjust.m_iCost = 0 Then
                                                            objAutoAdjust.m_iCost = 1
                                                        End If
                                                        If Rec.m_bMulti Then
                                                            objAutoAdjust.m_iMaxTriggerTimes = 0
                                                            If objAutoAdjust.m_lQtyToUse < 1 Then
                                                                objAutoAdjust.m_lQtyToUse = 1
                                                            End If
                                                        End If
                                                        arrAutoAdjustments.Add(objAutoAdjust)
                                                    End If
                                                End If
                                            End If
                                    End Select
                                End If
                            Next
                        End If
                    Next

                End If
            End If

            ' Loyalty-card pass: it uses only the last loyalty card on the transaction, needs a
            ' non-empty card number, and offers four kinds of reward from that card.
            If bDoLoyalty Then

                Dim lCard As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard
                If lCard Is Nothing = False AndAlso lCard.CardNo.Length > 0 Then
                    ' CInt rounds the available points to a whole number, with .5 going to the
                    ' nearest even value, before they are compared with points thresholds.
                    Dim iPoints As Integer = CInt(lCard.PointsAvailable)
                    Dim Rec As cTransactionItems.cLoyaltyInfo.cCounterResult
                    If lCard.m_arrLoyaltyRewards Is Nothing = False AndAlso _
                        lCard.m_arrLoyaltyRewards.Length > 0 Then
                        ' Card rewards are tracked under "#ADJREWARD#" plus the record's long
                        ' data, which serves as both the trigger key and the key's ItemData.
                        ' Unlike the hole-punch and Pepper passes, rewards whose adjustment is not
                        ' in the cache are dropped.
                        For iRec As Integer = 0 To lCard.m_arrLoyaltyRewards.Length - 1
                            Rec = lCard.m_arrLoyaltyRewards(iRec)
                            If Not Rec Is Nothing Then
                                'Do we already exceed the trigger times
                                iQty = Rec.m_lQtyAllowed - objTrans.AdjustmentTriggeredTimes(Rec.m_lAdjustMentNo, "#ADJREWARD#" & Rec.m_lLongData)
                                If iQty > 0 Then
                                    Adjust = AdjustmentsCache.FindCache(Rec.m_lAdjustMentNo)
                                    If Adjust Is Nothing = False Then

                                        NewKB = New cKeyboardDetRec
                                        ' The key text comes from the cached adjustment's
                                        ' description, not from the reward record.
                                        SetKeyDefaults(NewKB, Adjust.Description, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, iRec)
                                        NewKB.m_ID = enumKey_Types.AdjustReward
                                        NewKB.ItemData = "#ADJREWARD#" & Rec.m_lLongData
                                        objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                        objReturnInfo.m_iQty += 1
                                    End If
                                End If
                            End If
                        Next
                    End If

                    If lCard.m_arrPointsRewardRecs Is Nothing = False AndAlso _
                        lCard.m_arrPointsRewardRecs.Length > 0 Then
                        For Each PntsRec As cPointsRewardRec In lCard.m_arrPointsRewardRecs
                            If PntsRec Is Nothing = False Then
                                ' Points rewards have no quantity check, so each is offered while
                                ' the card holds enough points. For example, 250 points offers
                                ' rewards needing 100 and 250, but not 300.
                                If iPoints >= PntsRec.m_iPoints Then
                                    Adjust = AdjustmentsCache.FindCache(PntsRec.m_lAdjustmentNo)
                                    If Adjust Is Nothing = False Then
                                        NewKB = New cKeyboardDetRec
                                        SetKeyDefaults(NewKB, PntsRec.m_szTitle, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, PntsRec.m_lRewardNo)
                                        NewKB.m_ID = enumKey_Types.AdjustRewardPoints
                                        ' ItemData is tagged with the reward number, which is also
                                        ' used as the key offset.
                                        NewKB.ItemData = "#POINTSREWARD#" & PntsRec.m_lRewardNo
                                        objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                        objReturnInfo.m_iQty += 1
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'Added this for stamp cards
                    If Not (lCard.m_arrStampRewards Is Nothing) AndAlso lCard.m_arrStampRewards.Length > 0 Then

                        'Loop through the stamp rewards
                        For Each Stamp As cTransactionItems.cLoyaltyInfo.cCounterResult In lCard.m_arrStampRewards

                            ' A stamp reward is offered whenever its adjustment is cached. No
                            ' trigger count is subtracted here; the available quantity travels in
                            ' ItemData instead.
                            If Not Stamp Is Nothing Then

                                'Find teh adjustment associated with the stamp
                                Adjust = AdjustmentsCache.FindCache(Stamp.m_lAdjustMentNo)
                                If Adjust Is Nothing = False Then

                                    ' For example, long data 7, stamp offset 2 and quantity 3 give
                                    ' the ItemData "7:2:3".
                                    NewKB = New cKeyboardDetRec

                                    'Set the key descriptions
                                    SetKeyDefaults(NewKB, Adjust.Description, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, Adjust.m_lAdjustMentNo)

                                    'Set the key ID to be stamp
                                    NewKB.m_ID = enumKey_Types.AdjustStampReward

                                    'This field should contain the CardNumber:StampsOffset:QuantityAvailable
                                    NewKB.ItemData = Stamp.m_lLongData & ":" & Stamp.m_lStampOffset & ":" & Stamp.m_lQtyAllowed

                                    objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                    objReturnInfo.m_iQty += 1

                                End If

                            End If

                        Next

                    End If

                    ' Card adjustments are tagged by array index under "#LOYADJREWARD#", so the
                    ' trigger lookup and the key's ItemData use the same text.
                    If lCard.m_arrAdjustments Is Nothing = False Then
                        Dim iMaxQty As Integer
                        For iRec As Integer = 0 To lCard.m_arrAdjustments.Length - 1
                            Rec = lCard.m_arrAdjustments(iRec)
                            Adjust = AdjustmentsCache.FindCache(Rec.m_lAdjustMentNo)
                            If Not Adjust Is Nothing Then
                                If Rec.m_lQtyAllowed > 0 Then 'eveything else should be 0
                                    ' The remaining count is the allowance minus the uses already
                                    ' recorded on the card minus the triggers in this transaction.
                                    ' For example, 5 allowed, 2 used and 1 triggered leaves 2.
                                    iMaxQty = Rec.m_lQtyAllowed - Rec.m_lQtyUsed - _
                                        objTrans.AdjustmentTriggeredTimes(Rec.m_lAdjustMentNo, "#LOYADJREWARD#" & iRec)

                                Else
                                    ' A zero or negative allowance is treated as unlimited, so the
                                    ' key passes the quantity test.
                                    iMaxQty = Integer.MaxValue
                                End If
                                'Do we already exceed the trigger times
                                If iMaxQty > 0 Then
                                    'shut this off if the SC HAS been REMOVED
                                    If Adjust.m_bServiceCharge = False Or objTrans.ServiceChargeRemoved = False Then
                                        NewKB = New cKeyboardDetRec
                                        SetKeyDefaults(NewKB, Adjust.Description, CustomControl.KeyboardControl.cButton.enumKeyTypes.typAdjRewardLoyalty, iRec)
                                        NewKB.m_ID = enumKey_Types.AdjustRewardLoyaltyAdjustment
                                        NewKB.ItemData = "#LOYADJREWARD#" & iRec
                                        objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
                                        objReturnInfo.m_iQty += 1
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            ' The record type itself serves as the comparer, set to order by priority from high to
            ' low. ArrayList.Sort is not stable, so records with equal priority may come out in
            ' any order.
            If arrAutoAdjustments.Count > 0 Then
                'got some stuff which is autoapply
                Dim AdjustmentSorter As New cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec
                AdjustmentSorter.SortOrder = cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec.eSortOrder.eSortPriorityHighToLow
                arrAutoAdjustments.Sort(AdjustmentSorter)
                For Each objAutoapplyrew As cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec In arrAutoAdjustments
                    objReturnInfo.m_arrAutoApplyRewards.Add(objAutoapplyrew)
                Next
            End If
        End If
        ' The Exit key goes after all reward keys, even when objTrans is Nothing, and it is not
        ' counted in m_iQty.
        If bAddExit Then
            Dim NewKB As New cKeyboardDetRec
            SetKeyDefaults(NewKB, "Exit", CustomControl.KeyboardControl.cButton.enumKeyTypes.typPageKeys, cFunctions.ePageKeys.namExit)
            objReturnInfo.m_arrAllowedAdjustments.Add(NewKB)
        End If
        Return objReturnInfo
    End Function

    ''' <summary>
    ''' Rebuilds the shared main keyboard as the adjustments reward keyboard. Returns True when at
    ''' least one adjustment key was laid out. The Exit key is added and the keyboard drawn in every
    ''' case, including when objTrans is Nothing.
    ''' </summary>
    Private Function InitShowAdjustmentsKeyboard(ByRef objJournal As CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As cTransaction) As Boolean
        Dim ReturnValue As Boolean
        Dim arrSequence As New ArrayList

        Dim NewKB As cKeyboardDetRec
        ' iKeyFirstPage acts as the current row, iKeyPos as the current column and iCurrentPage as
        ' the page, all starting at 1.
        Dim iKeyFirstPage As Integer = 1
        Dim iKeyPos As Integer = 1
        Dim iCurrentPage As Integer = 1

        If objTrans Is Nothing = False Then

            ' Updates stay suspended while keys are added, and are turned back on only after
            ' DrawKeyboard at the end.
            m_objMainKeyboard.SuspendUpdate = True
            m_objMainKeyboard.KeyGap = KeyGap
            m_objMainKeyboard.ResetBeforeInit(KeyboardControl.cButton.eKeyBoardType.ADJREWARD)
            m_objMainKeyboard.KeyboardGroupsKeyboard = False
            m_objMainKeyboard.BackgroundImageFile = String.Empty
            m_objMainKeyboard.ImageScaleFormat = KeyboardControl.eImageScaleMode.eTitleOnly
            m_objMainKeyboard.Title = m_objAdjustmentsRewardKeyboard.m_szTitle
            ' The theme comes from this ECR's button theme when its flag is set, and otherwise
            ' from the header record found for the adjustments loyalty rewards type. If no header
            ' is found, the theme is left as it was after the reset.
            Dim rsetHead As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.eAjustmentsLoyaltyRewards, 1)
            If Not rsetHead Is Nothing Then
                If mainModule.gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ecr2_UseECRButtonTheme) = True Then
                    m_objMainKeyboard.KeyboardTheme = mainModule.gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    m_objMainKeyboard.KeyboardTheme = rsetHead.m_Theme
                End If
            End If

            'Get the grp sequence
            Dim arrFirst As SortedList = New cAdjustments().SortedCache

            ' When the reward keyboard's flags set bitUseManual, adjustments that are
            ' manual-click-only are also left off the keyboard.
            Dim bUseManual As Boolean = False
            If Not m_objAdjustmentsRewardKeyboard Is Nothing Then
                If Not m_objAdjustmentsRewardKeyboard.m_ShowAdjustmentFlags Is Nothing Then
                    bUseManual = m_objAdjustmentsRewardKeyboard.m_ShowAdjustmentFlags.GetFlag(cShowAdjustments.Flags.bitUseManual)
                End If
            End If
            If Not arrFirst Is Nothing Then
                For Each pItem As cAdjustmentsItem In arrFirst.Values
                    If Not pItem Is Nothing Then
                        ' Adjustments marked DontApplyClickOnAdjKeyOnly are never listed.
                        If pItem.m_ApplyMethod <> cAdjustmentsItem.eAutoApplyMethod.DontApplyClickOnAdjKeyOnly Then
                            Dim bOK As Boolean = True
                            If bUseManual AndAlso pItem.m_ApplyMethod = cAdjustmentsItem.eAutoApplyMethod.Manual_ClickOnAdjKeyOnly Then
                                bOK = False
                            End If
                            'is this applicable
                            If bOK AndAlso Not objTrans Is Nothing Then
                                ' An adjustment is dropped when the restriction check for this ECR
                                ' and location returns NotAdded, or when no adjustment watch
                                ' exists for its number.
                                If objTrans.CheckAdjustmentRestrictions(gblOptions.cThisECR, gblOptions.cThisECR.EcrLocation, pItem, 0, False).ReturnCode = cTransaction.enumErrorStatus.NotAdded Then
                                    bOK = False
                                Else
                                    'now do we need to activate this
                                    If bOK AndAlso New cAdjustmentWatches().FindCache(pItem.m_lAdjustMentNo) Is Nothing Then
                                        'no watch found so not applicable
                                        bOK = False
                                    End If
                                End If
                            End If

                            If bOK Then
                                NewKB = New cKeyboardDetRec
                                ' Keys follow the order of the sorted cache, and each key's offset
                                ' is its adjustment number.
                                SetKeyDefaults(NewKB, pItem.Description(), KeyboardControl.cButton.enumKeyTypes.typAdjReward, pItem.m_lAdjustMentNo)
                                arrSequence.Add(NewKB)
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If arrSequence.Count > 0 Then
            Dim iSpan As Integer
            Dim g As System.Drawing.Graphics
            Try
                ' If getting a Graphics object fails, the failure goes through DoAssert and
                ' measuring carries on with Nothing.
                g = m_ObjBaseForm.CreateGraphics
            Catch eX As Exception
                DoAssert(eX)
                g = Nothing
            End Try
            ' sz is the area a single standard key offers for its text.
            Dim sz As New System.Drawing.Rectangle(0, 0, m_objMainKeyboard.KeyWidth, m_objMainKeyboard.KeyHeight)
            Dim fnt As System.Drawing.Font = CustomControl.cFonts.GetFont(cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
            For iRecord As Integer = 0 To arrSequence.Count - 1
                NewKB = arrSequence.Item(iRecord)
                iSpan = 1
                ' Text that wraps to more than two lines within one key's size makes the key two
                ' columns wide.
                Dim stt As CustomControl.modColorFunctions.MeasureStringExtend_Struct = CustomControl.modColorFunctions.GetSize(g, fnt, NewKB.KeyText, sz.Width, sz.Height, False)
                If Not stt.arrLines Is Nothing AndAlso stt.arrLines.Length > 2 Then
                    iSpan = 2
                End If
                ' iLeft is the last column the key would cover. If that runs past the row, the
                ' check below treats the key as starting a new row at column 1.
                Dim iLeft As Integer = iKeyPos + iSpan - 1
                Dim iRow As Integer = iKeyFirstPage
                'note - the button assunes a 1 space gap between keys
                If iLeft > m_objMainKeyboard.KeysAccross Then
                    iRow += 1
                    iLeft = 1
                End If
                ' On the last row, iQty is the number of columns left after this key, so space can
                ' be kept for page keys. For example, with 8 across and 4 down, a one-wide key at
                ' row 4 column 8 leaves 0. On page 1 a NextPage key is then added at the current
                ' position if more keys follow.
                If iRow = m_objMainKeyboard.KeysDown Then
                    Dim iQty As Integer = m_objMainKeyboard.KeysAccross - iLeft
                    If iCurrentPage = 1 Then
                        If iQty < 1 Then
                            'will need a nextpage key and this key wont fit
                            Thread.Sleep(0)
                            ' This is true only while the current key is not the last one in
                            ' arrSequence.
                            If arrSequence.Count - iRecord > 1 Then
                                AddNextPageKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, ePageKeys.NextPage)
                            End If
                        End If
                    Else

                        ' Later pages need both PrevPage and NextPage keys, so they are added when
                        ' fewer than two columns remain. Before that, the column is moved to at
                        ' least 7.
                        If iQty < 2 Then
                            If iKeyPos < 7 Then iKeyPos = 7
                            'will need a nextpage and previous key and this key wont fit
                            AddNextPageKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, ePageKeys.PrevPage)
                            AddNextPageKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, ePageKeys.NextPage)
                        End If
                    End If
                End If
                ' A key too wide for the columns left moves to column 1 of the next row. Past the
                ' last row, it moves to row 1 of a new page.
                If iKeyPos + iSpan - 1 > m_objMainKeyboard.KeysAccross Then
                    iKeyFirstPage += 1
                    iKeyPos = 1
                    If iKeyFirstPage > m_objMainKeyboard.KeysDown Then
                        iKeyFirstPage = 1
                        iCurrentPage += 1
                    End If
                End If
                ' Places the button at the worked-out page, column and row, iSpan columns wide and
                ' one row high.
                Dim objBtn As CustomControl.KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath, NewKB.m_KeyboardNo, iCurrentPage, iKeyPos, iKeyFirstPage, NewKB.m_TextColour, NewKB.m_KeyColour, _
         NewKB.m_KeyType, NewKB.KeyText, NewKB.m_KeyOffset, iSpan, 1, NewKB.m_SecurityEnabled, NewKB.m_SecurityGroups, NewKB.m_BtnImagePos, _
         NewKB.m_szImageFileName, NewKB.m_FontFamily, NewKB.m_FontSize, NewKB.m_FontStyle, NewKB.m_UseItemDescription, NewKB.CountDownGroup, NewKB.ItemData, KeyboardControl.cButton.eKeyBoardType.Standard, _
         String.Empty, NewKB.m_eTextAlignment, NewKB.m_iModifier, NewKB.m_iPromptGroup)
                If Not objBtn Is Nothing Then
                    objBtn.DatabaseID = NewKB.m_ID
                    objBtn.KeyText = cUsrTxt.ProgTxt(objBtn.KeyText)
                    ' The column moves on by the number of columns the button reports taking up.
                    ' It then wraps to the next row, and past the last row to a new page, as
                    ' before placement.
                    iKeyPos = iKeyPos + objBtn.KeysRight
                    If iKeyPos > m_objMainKeyboard.KeysAccross Then
                        iKeyFirstPage += 1
                        iKeyPos = 1
                    End If
                    If iKeyFirstPage > m_objMainKeyboard.KeysDown Then
                        iKeyPos = 1
                        iKeyFirstPage = 1
                        iCurrentPage += 1
                    End If
                End If
            Next
            ' When the keys spilled onto more than one page, PrevPage and NextPage keys are added
            ' at the final position.
            If iCurrentPage > 1 Then

                AddNextPageKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, ePageKeys.PrevPage)
                AddNextPageKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, ePageKeys.NextPage)
            End If

            ' The font and Graphics object were needed only for measuring, so they are released
            ' here.
            If Not fnt Is Nothing Then
                fnt.Dispose()
                fnt = Nothing
            End If
            If Not g Is Nothing Then
                g.Dispose()
                g = Nothing
            End If
        End If

        ' The Exit key goes at the position after the last key, or at the first slot when nothing
        ' was listed.
        AddExitKey(m_objMainKeyboard, 1, iKeyFirstPage, iKeyPos, iCurrentPage)
        m_objMainKeyboard.DrawKeyboard(False, 1, 1)
        m_objMainKeyboard.SuspendUpdate = False

        ' The result reflects only whether any adjustment keys were queued, not whether the Exit
        ' or page keys were added.
        If arrSequence.Count > 0 Then
            ReturnValue = True
        Else
            ReturnValue = False
        End If
        Return ReturnValue
    End Function

#End Region


End Class
