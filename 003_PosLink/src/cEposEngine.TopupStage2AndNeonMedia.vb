' Settles the extra sale lines of a transaction once a payment medium has been tendered, and
' redeems or voids loyalty and comp balances through a remote requests object. CheckTopupStage2
' sorts the transaction's items into lists and totals by line type and credit type. It then passes
' each non-empty group to its own handler in a fixed order, stopping at the first failure after
' journalling it and error-correcting the tendered media item. The three Neon handlers share one
' pattern: start from an error result, build the requests object from the stored interface
' settings, then either redeem against the checked-in customer or void the original redemption
' found in the refund records, and finally dispose the requests object. The remaining helpers
' check a company code with a web service or write a small date file beside a database path.
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Constants"

#End Region

#Region "Media Handling"

    ''' <summary>
    ''' Returns the result of the first handler that fails, or a new KEYRETURN_STRUCT when every
    ''' step that applies succeeds. Steps run in a fixed order: room settlements, deposits, ledger
    ''' and gift-card top-ups, gift card sales, then multi-play top-ups. Once a step fails, no later
    ''' step runs, and this method does not undo earlier steps that already succeeded.
    ''' </summary>
    Public Function CheckTopupStage2(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByRef objMediaItem As EposDatabase.cTransItem, ByVal objMediaRec As EposDatabase.cMediaRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal dValue As Decimal, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT

        ' The scan below fills these lists and totals, and each one drives one settlement step; a
        ' step is skipped when its list is empty or its total is zero.
        Dim dTotalRoomSettlements As Double = 0
        Dim arrListDepsTaken As New ArrayList
        Dim arrListTopUps As New ArrayList
        Dim arrListGiftCardSale As New ArrayList
        Dim objKeyRet As New KEYRETURN_STRUCT
        Dim dTotalTopUps As Double = 0.0
        Dim dEventTopUp As Double

        'Need to seperate out from the otions structure all the totals for the media type we are about to pay off.
        '-------------------------------------------------------------------------------------------------------
        For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items
            ' Null items and items already error-corrected are ignored, so a voided line never
            ' reaches a settlement step.
            If objItem IsNot Nothing AndAlso objItem.ErrorCorrected = False Then
                Select Case objItem.LineType
                    Case EposDatabase.cTransItem.eLineTypes.GiftCardSale
                        arrListGiftCardSale.Add(objItem)
                    Case EposDatabase.cTransItem.eLineTypes.Deposit 'Might have used Gift Card deposits to pay for stuff. These are transitems of ledgerType gift cards anyway.
                        arrListDepsTaken.Add(objItem)
                    Case EposDatabase.cTransItem.eLineTypes.LedgerTopUp
                        arrListTopUps.Add(objItem)
                    Case EposDatabase.cTransItem.eLineTypes.Media
                        Select Case objItem.CreditType
                            ' Media lines are sorted by credit type: quick deposits join the
                            ' deposit list and gift-card media joins the top-up list, so they are
                            ' settled by the same calls as the dedicated line types.
                            Case EposDatabase.cTransItem.eCreditType.QuickDeposit
                                arrListDepsTaken.Add(objItem)
                            Case EposDatabase.cTransItem.eCreditType.MultiPlayTopUp
                                ' Only the part not yet topped up counts: TotalValue 15.00 with
                                ' LastTopUpValue 10.00 adds 5.00. Rounding to two places drops
                                ' tiny floating-point remainders, so an item that is already
                                ' topped up adds nothing; Math.Round rounds half to even by
                                ' default.
                                dEventTopUp = objItem.TotalValue - objItem.LastTopUpValue
                                dEventTopUp = Math.Round(dEventTopUp, 2)
                                If dEventTopUp <> 0 Then
                                    dTotalTopUps += dEventTopUp
                                End If
                            Case EposDatabase.cTransItem.eCreditType.StockLinkGiftCard
                                arrListTopUps.Add(objItem)
                        End Select
                    Case EposDatabase.cTransItem.eLineTypes.RoomSettlement
                        ' Room settlements add the same unsettled remainder but without rounding,
                        ' so even a tiny remainder here makes the total non-zero.
                        dTotalRoomSettlements += (objItem.TotalValue - objItem.LastTopUpValue)
                End Select
            End If

        Next

        'Are we paying off any Room Settlements.
        '-----------------------------------------------------------------------------------------
        If dTotalRoomSettlements <> 0 Then
            ' Settles the whole room total in one call against the tendered media record and
            ' value.
            objKeyRet = AddRoomSettleMent(objThisEcr, objTrans, dTotalRoomSettlements, objMediaRec, dValue, objMediaItem, objCurrentClerk, objKeyEventArgs, bUnattended)
            If objKeyRet.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                ' Room failures are always journalled, even with empty text, unlike the later
                ' steps, which journal only when the handler returned text.
                EposDatabase.cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "Room Err: " & objKeyRet.szText, EposDatabase.cTransaction.eManualJournalTypes.ErrorLog, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                ' For a payment that is not third-party, the tendered media item is fully
                ' error-corrected through ErrorCorrectItem; a third-party payment keeps its media
                ' item and only the failure result is returned.
                If objMediaRec.ThirdPartyPayment = False Then
                    ErrorCorrectItem(objJournal, objMediaItem, EposDatabase.cTransItem.eCorrectionType.FullCorrection, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                     False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, CurrentMode, True)
                End If
                CheckTopupStage2 = objKeyRet
                Exit Function
            Else
                ' After a successful room settlement the media item can no longer be
                ' error-corrected; none of the other steps set this flag.
                objMediaItem.AllowErrorCorrect = False
            End If
        End If

        'Have we any QD to pay off.
        '----------------------------------------------
        If arrListDepsTaken.Count > 0 Then
            ' Deposits and quick deposits are settled together as one list; the returned text
            ' decides whether a journal entry is written.
            objKeyRet = AddNewDepositsTaken(objThisEcr, objTrans, arrListDepsTaken, objMediaRec, dValue, objMediaItem, objCurrentClerk, objKeyEventArgs, False, bUnattended)
            If objKeyRet.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                If objKeyRet.szText.Length > 0 Then
                    EposDatabase.cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "Top Err: " & objKeyRet.szText, EposDatabase.cTransaction.eManualJournalTypes.ErrorLog, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                End If
                If objMediaRec.ThirdPartyPayment = False Then
                    ErrorCorrectItem(objJournal, objMediaItem, EposDatabase.cTransItem.eCorrectionType.FullCorrection, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                     False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, CurrentMode, True)
                End If
                CheckTopupStage2 = objKeyRet
                Exit Function
            End If
        End If

        If arrListTopUps.Count > 0 Then
            ' Ledger top-ups and gift-card media lines share this call; because it follows the
            ' deposit step, it only runs once any deposits above have succeeded.
            objKeyRet = AddNewLedgerSettlements(objThisEcr, objTrans, arrListTopUps, objMediaRec, dValue, objMediaItem, objCurrentClerk, objKeyEventArgs, False, bUnattended)
            If objKeyRet.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                If objKeyRet.szText.Length > 0 Then
                    EposDatabase.cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "Top Err: " & objKeyRet.szText, EposDatabase.cTransaction.eManualJournalTypes.ErrorLog, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                End If
                If objMediaRec.ThirdPartyPayment = False Then
                    ErrorCorrectItem(objJournal, objMediaItem, EposDatabase.cTransItem.eCorrectionType.FullCorrection, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                     False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, CurrentMode, True)
                End If
                CheckTopupStage2 = objKeyRet
                Exit Function
            End If
        End If

        If arrListGiftCardSale.Count > 0 Then
            ' Gift card sales are passed without the two extra Boolean arguments that the deposit
            ' and ledger calls receive.
            objKeyRet = AddNewGiftCardSale(objThisEcr, objTrans, arrListGiftCardSale, objMediaRec, dValue, objMediaItem, objCurrentClerk, objKeyEventArgs)
            If objKeyRet.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                If objKeyRet.szText.Length > 0 Then
                    EposDatabase.cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "Top Err: " & objKeyRet.szText, EposDatabase.cTransaction.eManualJournalTypes.ErrorLog, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                End If
                If objMediaRec.ThirdPartyPayment = False Then
                    ErrorCorrectItem(objJournal, objMediaItem, EposDatabase.cTransItem.eCorrectionType.FullCorrection, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                     False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, CurrentMode, True)
                End If
                CheckTopupStage2 = objKeyRet
                Exit Function
            End If
        End If

        If dTotalTopUps <> 0 Then
            ' Multi-play top-ups are handled as one total rather than item by item; on success the
            ' handler's dRetValue is taken as the amount applied and shared out over the items
            ' below.
            objKeyRet = HandleTotalPlayLinkDepositReceivedVal(objThisEcr, objTrans, dTotalTopUps, objMediaRec, dValue, objMediaItem)
            If objKeyRet.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                If objKeyRet.szText.Length > 0 Then
                    EposDatabase.cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "Top Err: " & objKeyRet.szText, EposDatabase.cTransaction.eManualJournalTypes.ErrorLog, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                End If
                If objMediaRec.ThirdPartyPayment = False Then
                    ErrorCorrectItem(objJournal, objMediaItem, EposDatabase.cTransItem.eCorrectionType.FullCorrection, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                     False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, CurrentMode, True)
                End If
                CheckTopupStage2 = objKeyRet
                Exit Function
            End If
            ' From here dTotalTopUps is the amount to share out, not the amount requested. If the
            ' handler returns less than the sum of the remainders, later items keep part of their
            ' remainder for a later call.
            dTotalTopUps = objKeyRet.dRetValue

            'Need to loop through and mark items as top-up up so don't re-top-up on IEOD.
            For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items
                ' Recomputes each item's remainder with the same rounding as the scan, so the
                ' items and amounts match those that made up the requested total.
                If objItem.ErrorCorrected = False Then
                    If objItem.LineType = EposDatabase.cTransItem.eLineTypes.Media AndAlso objItem.CreditType = EposDatabase.cTransItem.eCreditType.MultiPlayTopUp Then

                        dEventTopUp = objItem.TotalValue - objItem.LastTopUpValue
                        'Ensure we don't have an insignificant pennies value dangiling.
                        dEventTopUp = Math.Round(dEventTopUp, 2)

                        If dEventTopUp <> 0 Then
                            ' The applied amount is shared out in order. Each matching item gains
                            ' the smaller of its remainder and what is left of the applied total
                            ' (on a refund, where both are negative, the one nearer zero). Once
                            ' dTotalTopUps is 0, later items gain nothing.
                            If objTrans.RefundFlags.IsRefund = True Then
                                dEventTopUp = Math.Max(dEventTopUp, dTotalTopUps)
                            Else
                                dEventTopUp = Math.Min(dEventTopUp, dTotalTopUps)
                            End If
                            ' With two items whose remainders are 6.00 and 4.00 and an applied
                            ' total of 8.00, the first gains 6.00, leaving 2.00, and the second
                            ' gains 2.00, leaving 0. The second item's next remainder is then
                            ' 2.00. Raising LastTopUpValue is what stops the same amount being
                            ' topped up again later.
                            objItem.LastTopUpValue += dEventTopUp
                            dTotalTopUps -= dEventTopUp  'Reduce by the amount used for that top up.
                        End If

                    End If
                End If

            Next
        End If


        ' Success returns a fresh structure rather than objKeyRet, so the handlers' text and
        ' dRetValue are not passed back to the caller.
        CheckTopupStage2 = New KEYRETURN_STRUCT

    End Function


    ''' <summary>
    ''' Redeems loyalty balance for a sale, or voids an earlier redemption on a refund, and reports
    ''' the outcome in a cMediaCardResult. With bCalcOnly the balance checks and capping still run
    ''' but no redemption request is sent, so the result has no reference. bUnattended stops the
    ''' popup and turns any shortfall into an error.
    ''' </summary>
    Private Function HandleNeonLoyaltyMedia(ByRef objTrans As EposDatabase.cTransaction, ByRef objCheckedinCustomer As EposDatabase.cTransItem, dValue As Double, bIsRefund As Boolean, bUnattended As Boolean, bCalcOnly As Boolean) As cMediaCardResult

        ' The result starts as an error with no value, so any path that does not set it explicitly
        ' reports failure.
        Dim objRet As New cMediaCardResult()

        objRet.m_szText = String.Empty
        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_dValue = 0

        Dim objInterFace As New EposDatabase.cInterfaces
        ' The interface settings are read on every call. The requests object built from them is
        ' disposed on every exit, including the early returns below.
        Dim objNeonIFace As EposDatabase.cInterfaces.cPlaytechNeonInterface = objInterFace.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PlaytechNeon)

        Dim objRequests As New cPlaytechNeonRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, objNeonIFace.URL, objNeonIFace.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQLiveProdPlayTech), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQNoAuthorise), objNeonIFace.UserName, objNeonIFace.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, objNeonIFace.CasinoID)

        If Not bIsRefund Then
            Dim curCardBalance As String = ""
            ' Available funds are the customer's stored loyalty balance less any loyalty
            ' redemption already tendered in this transaction, so repeated tenders cannot spend
            ' the same balance twice. With a balance of 50.00 and 20.00 already tendered, 30.00
            ' remains.
            Dim dAvailFunds As Double = objCheckedinCustomer.NeonPlaytechLoyaltyBalance

            Dim dUsedLoyaltyValue As Double
            dUsedLoyaltyValue = objTrans.getMediaTotal(EposDatabase.cMediaRec.eNumMediaTypes.NeonPlayTechLoyaltyRedemption, False, True).dValue
            Dim bDo As Boolean = False

            dAvailFunds -= dUsedLoyaltyValue

            ' A remainder of exactly zero fails at once with a message showing the balance and the
            ' amount to pay; no prompt is offered.
            If dAvailFunds = 0 Then

                curCardBalance = EposDatabase.cUsrTxt.Txt("Zero Funds Available") & vbNewLine & vbNewLine
                ' The amounts use the default Double format, so 30 shows as £30 and 12.5 as £12.5.
                curCardBalance &= EposDatabase.cUsrTxt.Txt("Current Balance: ") & String.Format("£{0}", dAvailFunds) & vbNewLine
                curCardBalance &= EposDatabase.cUsrTxt.Txt("Transaction Total: ") & String.Format("£{0}", objTrans.TotalToPay) & vbNewLine & vbNewLine
                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = curCardBalance

            Else

                ' A shortfall goes ahead only with the operator's consent: attended tills ask
                ' whether to use the available balance, and unattended ones fail with no partial
                ' redemption.
                If (dAvailFunds < dValue) Then

                    curCardBalance &= EposDatabase.cUsrTxt.Txt("Current Balance: ") & String.Format("£{0}", dAvailFunds) & vbNewLine
                    curCardBalance &= EposDatabase.cUsrTxt.Txt("Transaction Total: ") & String.Format("£{0}", objTrans.TotalToPay) & vbNewLine & vbNewLine
                    curCardBalance &= EposDatabase.cUsrTxt.Txt("Use available balance?")
                    If Not bUnattended Then
                        ' The second button, No, is passed as the default selection; only an
                        ' explicit Yes continues with the reduced amount.
                        Dim btn As frmPopupBase.eButtonSelected = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Insufficient Funds Available"), curCardBalance, 30, EposDatabase.cUsrTxt.Txt("Yes"), EposDatabase.cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                        If btn = frmPopupBase.eButtonSelected.eButton1 Then

                            bDo = True

                        Else

                            objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRet.m_szText = EposDatabase.cUsrTxt.Txt("Transaction cancelled")
                            objRequests.Dispose()
                            Return objRet

                        End If
                    Else

                        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRet.m_szText = EposDatabase.cUsrTxt.Txt("Insufficient Funds")
                        objRequests.Dispose()
                        Return objRet

                    End If

                Else

                    bDo = True

                End If

            End If

            ' bDo is set only when the balance covers the request or the operator accepted a
            ' partial amount.
            If bDo Then

                ' The cap compares against the requested value. With 30.00 available and 40.00
                ' requested, dValue becomes 30.00. If the requested value is within the available
                ' funds, dValue stays as requested.
                If dValue > dAvailFunds Then

                    dValue = dAvailFunds

                End If

                If bCalcOnly = False Then

                    ' The redemption is sent with the value, which may have been capped, and the
                    ' interface's item posting code. The returned reference is kept so a later
                    ' refund can void this redemption.
                    Dim objCheckCustomerResult As cPlaytechNeonRequests.cCheckCustomerResult = objRequests.LoyaltyRedemption(objCheckedinCustomer, dValue, objNeonIFace.ItemPostingCode)

                    If objCheckCustomerResult.m_bSuccess = False Then
                        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRet.m_szText = objCheckCustomerResult.m_szError
                    Else
                        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                        objRet.m_dValue = dValue
                        objRet.m_szReference = objCheckCustomerResult.m_szRef
                        objRet.m_szCardRedeemedOn = objCheckedinCustomer.CardNoUsed
                        objRet.m_lCustomerNo = (objCheckedinCustomer.CustomerNo)
                    End If

                Else

                    ' Calculation-only mode reports what would be redeemed, with the card and
                    ' customer numbers, but sets no reference because no request was made.
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                    objRet.m_dValue = dValue
                    objRet.m_szCardRedeemedOn = objCheckedinCustomer.CardNoUsed
                    objRet.m_lCustomerNo = (objCheckedinCustomer.CustomerNo)

                End If
            End If
        Else

            ' Negating dValue gives the amount used to find the matching original redemption: a
            ' dValue of -12.50 looks up a loyalty redemption of 12.50 in the refund records.
            Dim dRefundValue As Double

            dRefundValue = (dValue * -1)

            Dim objRefundMediaRec As EposDatabase.cTransaction.cRefundMediaRec = objTrans.RefundFlags.FindMediaRec(EposDatabase.cMediaRec.eNumMediaTypes.NeonPlayTechLoyaltyRedemption, dRefundValue)

            ' Without a matching original record there is no reference to void, so the refund
            ' fails with a fixed message.
            If objRefundMediaRec Is Nothing Then

                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = "Unable to refund"

            Else

                ' The void is keyed only by the reference stored with the original redemption. On
                ' success the result carries dValue unchanged, with its original sign, and no card
                ' or customer details.
                Dim objReverseTransactionPlayresults As cPlaytechNeonRequests.cVoidTransactionResult = objRequests.VoidTransaction(objRefundMediaRec.m_szReference)

                If objReverseTransactionPlayresults.m_bSuccess Then

                    objRet.m_dValue = dValue
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK

                Else

                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRet.m_szText = objReverseTransactionPlayresults.m_szError

                End If

            End If

        End If

        ' Shared exit for every path except the two early returns, which dispose the requests
        ' object themselves.
        objRequests.Dispose()
        objRequests = Nothing

        Return objRet

    End Function


    ''' <summary>
    ''' Redeems comp balance for a sale or voids an earlier comp redemption on a refund. Unlike the
    ''' loyalty handler there is no prompt and no partial amount: either the full value is redeemed
    ''' or the call fails.
    ''' </summary>
    Private Function HandleNeonCompMedia(ByRef objTrans As EposDatabase.cTransaction, ByRef objCheckedinCustomer As EposDatabase.cTransItem, dValue As Double, bIsRefund As Boolean) As cMediaCardResult

        Dim objRet As New cMediaCardResult()

        objRet.m_szText = String.Empty
        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_dValue = 0

        Dim objInterFace As New EposDatabase.cInterfaces
        Dim objNeonIFace As EposDatabase.cInterfaces.cPlaytechNeonInterface = objInterFace.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PlaytechNeon)

        Dim objRequests As New cPlaytechNeonRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, objNeonIFace.URL, objNeonIFace.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQLiveProdPlayTech), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQNoAuthorise), objNeonIFace.UserName, objNeonIFace.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, objNeonIFace.CasinoID)

        If Not bIsRefund Then

            Dim curCardBalance As String = ""
            Dim dAvailFunds As Double = objCheckedinCustomer.NeonPlaytechCompBalance

            Dim dUsedCompValue As Double
            dUsedCompValue = objTrans.getMediaTotal(EposDatabase.cMediaRec.eNumMediaTypes.NeonPlayTechCompRedemption, False, True).dValue

            ' Fails when the balance left after comps already tendered in this transaction is
            ' below the request; an exact match is allowed. With a balance of 20.00, 5.00 already
            ' used and 18.00 requested, only 15.00 is left, so the message tells the operator a
            ' manager comp is needed.
            If (dAvailFunds - dUsedCompValue) < dValue Then

                curCardBalance = EposDatabase.cUsrTxt.Txt("Insufficient Funds Available") & vbNewLine & vbNewLine
                curCardBalance &= EposDatabase.cUsrTxt.Txt("Transaction Total: ") & String.Format("£{0}", objTrans.TotalToPay) & vbNewLine & vbNewLine
                curCardBalance &= EposDatabase.cUsrTxt.Txt("Manager Comp Required")
                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = curCardBalance

            Else

                ' Redeems the full requested value, and the returned reference is kept for a later
                ' void.
                Dim objCheckCustomerResult As cPlaytechNeonRequests.cCheckCustomerResult = objRequests.CompRedemption(objCheckedinCustomer, dValue, objNeonIFace.ItemPostingCode)

                If objCheckCustomerResult.m_bSuccess = False Then
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRet.m_szText = objCheckCustomerResult.m_szError
                Else
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                    objRet.m_dValue = dValue
                    objRet.m_szReference = objCheckCustomerResult.m_szRef
                    objRet.m_szCardRedeemedOn = objCheckedinCustomer.CardNoUsed
                    objRet.m_lCustomerNo = (objCheckedinCustomer.CustomerNo)
                End If

            End If

        Else

            Dim dRefundValue As Double

            ' The refund looks up the negated value under the comp redemption media type, then
            ' voids by the stored reference, as the loyalty handler does.
            dRefundValue = (dValue * -1)

            Dim objRefundMediaRec As EposDatabase.cTransaction.cRefundMediaRec = objTrans.RefundFlags.FindMediaRec(EposDatabase.cMediaRec.eNumMediaTypes.NeonPlayTechCompRedemption, dRefundValue)

            If objRefundMediaRec Is Nothing Then

                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = "Unable to refund"

            Else

                Dim objReverseTransactionPlayresults As cPlaytechNeonRequests.cVoidTransactionResult = objRequests.VoidTransaction(objRefundMediaRec.m_szReference)

                If objReverseTransactionPlayresults.m_bSuccess Then

                    objRet.m_dValue = dValue
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK

                Else

                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRet.m_szText = objReverseTransactionPlayresults.m_szError

                End If

            End If

        End If

        objRequests.Dispose()
        objRequests = Nothing

        Return objRet

    End Function

    ''' <summary>
    ''' Redeems comp value with no local balance check. On a refund it looks up the
    ''' NeonPlayTechCompRedemption2 media type instead of the ordinary comp type, which keeps its
    ''' voids apart from those of HandleNeonCompMedia.
    ''' </summary>
    Private Function HandleNeonManagersCompMedia(ByRef objTrans As EposDatabase.cTransaction, ByRef objCheckedinCustomer As EposDatabase.cTransItem, dValue As Double, bIsRefund As Boolean) As cMediaCardResult

        Dim objRet As New cMediaCardResult()

        objRet.m_szText = String.Empty
        objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_dValue = 0

        Dim objInterFace As New EposDatabase.cInterfaces
        Dim objNeonIFace As EposDatabase.cInterfaces.cPlaytechNeonInterface = objInterFace.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PlaytechNeon)

        Dim objRequests As New cPlaytechNeonRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, objNeonIFace.URL, objNeonIFace.TimeOut, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQLiveProdPlayTech), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HMQNoAuthorise), objNeonIFace.UserName, objNeonIFace.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, objNeonIFace.CasinoID)

        If Not bIsRefund Then

            ' Sends the same CompRedemption request as the ordinary comp handler, with the
            ' requested value unchanged.
            Dim objCheckCustomerResult As cPlaytechNeonRequests.cCheckCustomerResult = objRequests.CompRedemption(objCheckedinCustomer, dValue, objNeonIFace.ItemPostingCode)

            If objCheckCustomerResult.m_bSuccess = False Then
                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = objCheckCustomerResult.m_szError
            Else
                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                objRet.m_dValue = dValue
                objRet.m_szReference = objCheckCustomerResult.m_szRef
                objRet.m_szCardRedeemedOn = objCheckedinCustomer.CardNoUsed
                objRet.m_lCustomerNo = (objCheckedinCustomer.CustomerNo)
            End If

        Else

            Dim dRefundValue As Double

            dRefundValue = (dValue * -1)

            ' Only a record of the CompRedemption2 media type carrying the negated value matches;
            ' without one the refund fails.
            Dim objRefundMediaRec As EposDatabase.cTransaction.cRefundMediaRec = objTrans.RefundFlags.FindMediaRec(EposDatabase.cMediaRec.eNumMediaTypes.NeonPlayTechCompRedemption2, dRefundValue)

            If objRefundMediaRec Is Nothing Then

                objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.m_szText = "Unable to refund"

            Else

                Dim objReverseTransactionPlayresults As cPlaytechNeonRequests.cVoidTransactionResult = objRequests.VoidTransaction(objRefundMediaRec.m_szReference)

                If objReverseTransactionPlayresults.m_bSuccess Then

                    objRet.m_dValue = dValue
                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultOK

                Else

                    objRet.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRet.m_szText = objReverseTransactionPlayresults.m_szError

                End If

            End If

        End If

        objRequests.Dispose()
        objRequests = Nothing

        Return objRet

    End Function

    ''' <summary>
    ''' Returns the absolute value by negating negative input: -3.5 gives 3.5, while 0 and positive
    ''' values come back unchanged.
    ''' </summary>
    Private Function Fabs(ByVal dValue As Double) As Double
        If dValue < 0 Then
            dValue *= -1
        End If
        Return dValue
    End Function

    ''' <summary>
    ''' Writes a small file beside a database path, returning False only when the path is null or
    ''' the file cannot be opened or written. A path without .mdb, or one with no directory part,
    ''' returns True without writing anything.
    ''' </summary>
    Private Function CheckRemoteDrive(ByVal objThisECR As EposDatabase.cECRRec, ByVal szPathWithFile As String) As Boolean

        Dim bRet As Boolean = True      'Error code false on bad.

        Dim szFile As String
        Dim objWriter As System.IO.StreamWriter
        Dim szEcrHardPath As String = String.Empty

        If szPathWithFile Is Nothing Then
            Return False
        End If

        ' The check ignores case and matches .mdb anywhere in the path, not only as the extension.
        If szPathWithFile.ToLower.IndexOf(".mdb") <> -1 Then

            szEcrHardPath = EposDatabase.cUtilities.GetDirectoryName(szPathWithFile)
            If szEcrHardPath Is Nothing Then
                szEcrHardPath = String.Empty
            End If

            If szEcrHardPath.Length > 0 Then

                ' The directory is passed to CheckForLastSlash before the file name is appended to
                ' it.
                EposDatabase.cUtilities.CheckForLastSlash(szEcrHardPath)

                ' Each till writes its own file, named from its ECR number: directory D:\Data\ and
                ' ECR 3 give D:\Data\WakeUpFile3.txt.
                szFile = szEcrHardPath & "WakeUpFile" & objThisECR.EcrNo & ".txt"
                ' A Nothing writer counts as a failure. A write error inside the Try also returns
                ' False, but the writer is still closed afterwards.
                objWriter = EposDatabase.cUtilities.OpenStreamWriter(szFile, False, False)

                If objWriter IsNot Nothing Then
                    Try
                        ' The file holds the current date in the current culture's short date
                        ' format.
                        objWriter.WriteLine(Date.Now.ToShortDateString)
                    Catch ex As Exception
                        bRet = False
                    End Try

                    EposDatabase.cUtilities.CloseStreamWriter(objWriter)
                Else
                    bRet = False
                End If
            End If

        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Asks the gift card web service whether the configured company code is accepted. Success
    ''' returns ResultOK with empty text; failure returns ResultError with a message headed Cannot
    ''' Add GiftCard.
    ''' </summary>
    Private Function CheckStockLinkGiftCardTopUp(ByVal objThisECR As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szError As String) As KEYRETURN_STRUCT

        Dim objKeyRet As New KEYRETURN_STRUCT
        objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyRet.szText = String.Empty

        ' The requests object is built from the global company, location, credentials, loyalty web
        ' service URL, timeout and proxy settings, and is disposed before returning.
        Dim objRequests As New cGiftCardRequests(szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode,
                        EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, objThisECR.EcrNo,
                        EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL, EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, mainModule.gblOptions.objProxyDetails)

        If objRequests.CheckCompanyCode(EposDatabase.cGlobalOptions.GetOption.CompanyCode) Then
            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        Else
            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyRet.szText = objRequests.LastException
            ' When the service gives no exception text, a generic Invalid Company Code message
            ' takes its place, so the operator sees a reason under the heading.
            If objKeyRet.szText.Length = 0 Then
                objKeyRet.szText = EposDatabase.cUsrTxt.Txt("Invalid Company Code")
            End If
            objKeyRet.szText = EposDatabase.cUsrTxt.Txt("Cannot Add GiftCard") & vbNewLine & objKeyRet.szText
        End If

        objRequests.Dispose()
        objRequests = Nothing

        CheckStockLinkGiftCardTopUp = objKeyRet

    End Function

    ''' <summary>
    ''' Runs the same company-code check as the gift card version, but through the loyalty requests
    ''' object, which also takes the licence info and version string. Success is judged by the
    ''' response's error code being NoError rather than by a Boolean.
    ''' </summary>
    Private Function CheckStockLinkLoyaltyTopUp(ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim objKeyRet As New KEYRETURN_STRUCT
        objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyRet.szText = String.Empty

        Dim objRequests As cPosLinkLoyaltyRequests

        objRequests = New cPosLinkLoyaltyRequests(objThisEcr, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode,
                    EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName,
                    EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

        Dim objServiceResponse As SoapApis.Loyalty.ServiceCallResult = objRequests.CheckCompanyCode()
        If objServiceResponse.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.NoError Then
            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        Else
            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyRet.szText = objServiceResponse.m_szError
            ' An empty error from the service is replaced by Invalid Company Code before the
            ' Cannot Add Loyalty heading is prepended.
            If objKeyRet.szText.Length = 0 Then
                objKeyRet.szText = EposDatabase.cUsrTxt.Txt("Invalid Company Code")
            End If
            objKeyRet.szText = EposDatabase.cUsrTxt.Txt("Cannot Add Loyalty") & vbNewLine & objKeyRet.szText
        End If

        objRequests.Dispose()

        CheckStockLinkLoyaltyTopUp = objKeyRet

    End Function

#End Region

End Class
