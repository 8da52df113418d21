' Validates and performs loyalty-media tenders for two schemes: an Atreemo customer account and a
' StockLink loyalty card. Each handler starts with a cMediaCardResult that holds the requested
' value and an OK code, runs CheckNormalTransaction, and finds the card. It then runs a chain of
' checks; once the return code becomes an error, most later checks are skipped. A check can cap
' the value, ask the operator to accept a lower amount, or set an error. The redeem call
' (RedeemAtreemoLoyaltyPoints or RedeemStockLinkLoyaltyPoints) runs only after the checks pass,
' and its figures are copied into the returned result. With bCalcOnly, the Atreemo path returns
' the amount it would redeem without making that call.
Imports System.Text.RegularExpressions
Imports EposDatabase.cTransItem
Imports System.Math
Imports EposDatabase

Partial Public Class cEposEngine : Inherits cEngineBase

    ''' <summary>
    ''' Works out how much of dValue an Atreemo cash balance can pay and, unless bCalcOnly is True,
    ''' redeems it. The card comes from an existing AtreemoCustomer line: the last one, or the
    ''' non-corrected line whose card number equals szSwipeNo. If no line is found,
    ''' EnterAtreemoLoyaltyDetails looks the card up, and a customer line is added to the
    ''' transaction only after the redeem succeeds. m_dValue may come back lower than requested. A
    ''' cancelled operator prompt returns ResultError with empty text.
    ''' </summary>
    Private Function HandleAtreemoLoyaltyMedia(ByVal objThisEcr As EposDatabase.cECRRec,
                                               ByVal szAppPath As String,
                                               ByRef objJournal As CustomControl.CustomJournal,
                                               ByRef objTrans As EposDatabase.cTransaction,
                                               ByVal dValue As Double,
                                               ByVal objMediaRec As EposDatabase.cMediaRec,
                                               ByVal bErrorOnInsuffienctBalance As Boolean,
                                               ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                               ByRef objRearForm As CustomControl.frmRearScreen,
                                               ByVal bUnattended As Boolean,
                                               ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                               ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                               ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                               ByVal szSwipeNo As String,
                                               ByVal bCalcOnly As Boolean) As cMediaCardResult

        ' The result fields are set before any check, so the early refund-mode return and every
        ' later exit hand back the same defined fields; m_dValue starts as the requested amount
        ' and later checks may lower it.
        Dim objResult As New cMediaCardResult
        objResult.m_szText = String.Empty
        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.m_szCardRedeemedOn = String.Empty
        objResult.m_szCardNumberHash = String.Empty
        objResult.m_dValue = dValue
        objResult.m_szJournalText = String.Empty
        objResult.m_szPepperLocationId = String.Empty
        ' Ad hoc refunds are rejected before any card lookup or prompt takes place.
        If objTrans.RefundFlags.IsAdHocRefund = True Then
            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objResult.m_szText = cUsrTxt.Txt("Not Allowed In Standard Refund Mode")
            Return objResult
        End If

        ' These are filled either from an existing customer line or from a fresh lookup, then
        ' passed to RedeemAtreemoLoyaltyPoints; dCashAvailable is the account cash used for the
        ' balance check.
        Dim dCashAvailable As Decimal = 0.0
        Dim lCustomerNo As Long = 0
        Dim lBrandId As Long = 0
        Dim pepperLocationId As String = ""
        ' Everything below depends on this check; if it fails, its text becomes the result message
        ' and no lookup is made.
        Dim keyRet As KEYRETURN_STRUCT = CheckNormalTransaction(objTrans, True)
        If keyRet.iRetCode = eNumRetCode.ResultOK Then
            Dim objAtreemoLoyaltyResult As cEnterLoyaltyDetailsResult = Nothing
            Dim objLineItem As cTransItem = Nothing
            ' Without a swiped number, the most recent AtreemoCustomer line is reused. With one,
            ' only a non-corrected line carrying that exact card number matches, so swiping a card
            ' not yet on the transaction leads to a fresh lookup.
            If szSwipeNo.Length = 0 Then
                objLineItem = objTrans.GetLastLineItem(EposDatabase.cTransItem.eLineTypes.AtreemoCustomer)
            Else
                For Each objLine As EposDatabase.cTransItem In objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.AtreemoCustomer)
                    If objLine.CardNoUsed = szSwipeNo Then
                        objLineItem = objLine
                        Exit For
                    End If
                Next
            End If
            objAtreemoLoyaltyResult = Nothing
            ' No matching line, so the customer is looked up. The lookup result is kept so that,
            ' after a successful redeem, its details can be written to the transaction as a new
            ' customer line.
            If objLineItem Is Nothing Then
                objAtreemoLoyaltyResult = EnterAtreemoLoyaltyDetails(objJournal, objTrans, szSwipeNo, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, False, objThisEcr)
                If objAtreemoLoyaltyResult.m_bError Then
                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objResult.m_szText = objAtreemoLoyaltyResult.m_szText
                Else
                    lCustomerNo = objAtreemoLoyaltyResult.m_lCustomerNo
                    lBrandId = objAtreemoLoyaltyResult.m_lBrandId
                    pepperLocationId = objAtreemoLoyaltyResult.m_lLocationID
                    ' m_szCardRedeemedOn is later passed to TenderedAmount to find what has
                    ' already been tendered against this same card.
                    objResult.m_szCardRedeemedOn = objAtreemoLoyaltyResult.m_szCardNo
                    objResult.m_szCardNumberHash = objAtreemoLoyaltyResult.m_szCardNo
                    objResult.m_szPepperLocationId = objAtreemoLoyaltyResult.m_lLocationID
                    dCashAvailable = objAtreemoLoyaltyResult.m_dCashBalance
                End If
            Else
                ' Reusing an existing line: its TotalValue supplies the cash balance and no new
                ' lookup or customer line is made, so repeated tenders on one card share one line.
                lCustomerNo = objLineItem.CustomerNo
                lBrandId = objLineItem.BrandId
                pepperLocationId = objLineItem.PepperLocationID
                dCashAvailable = CDec(objLineItem.TotalValue)
                objResult.m_szCardRedeemedOn = objLineItem.CardNoUsed
                objResult.m_szCardNumberHash = objLineItem.CardNoUsed
                objResult.m_szPepperLocationId = objLineItem.PepperLocationID
            End If
            If objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                ' Rounded to two decimal places before the balance is compared with the requested
                ' value.
                dCashAvailable = Math.Round(dCashAvailable, 2)
                ' Sales check the account balance. Refunds skip the balance and only compare the
                ' amount with the transaction total.
                If objTrans.RefundFlags.IsRefund = False Then
                    If dCashAvailable > 0 Then
                        ' First the request is capped to what is still due: asking 30.00 with
                        ' 12.50 left to pay carries 12.50 forward.
                        Dim dValueNew As Double = objResult.m_dValue
                        Dim dTotal As Double = objTrans.TotalToPay
                        If objTrans.RefundFlags.IsRefund = True Then
                            dValueNew = dValueNew * -1
                            dTotal = dTotal * -1
                        End If
                        If dValueNew > dTotal Then
                            objResult.m_dValue = dTotal
                        End If
                        ' The usable balance is the account cash minus what has already been
                        ' tendered to AtreemoLoyaltyPoints media on this card in this transaction.
                        ' For example, a balance of 20.00 with 15.00 already tendered leaves 5.00,
                        ' so a second tender on the same card can't spend the balance twice.
                        Dim dAmountRedeemed As Decimal = objTrans.TenderedAmount(EposDatabase.cMediaRec.eNumMediaTypes.AtreemoLoyaltyPoints, objResult.m_szCardRedeemedOn)
                        Dim dAvailable As Decimal = dCashAvailable - dAmountRedeemed
                        ' Example: a request of 12.50 against 5.00 available goes into this
                        ' branch. The result is 5.00 taken or offered, or an error, as decided
                        ' below.
                        If CDbl(dAvailable) < objResult.m_dValue Then
                            If dAvailable > 0 Then
                                ' With this option set, the available amount replaces the request
                                ' without asking, and the tender proceeds at the lower value.
                                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.RedeemMaxBalAvailableNoPromptNw) Then
                                    objResult.m_dValue = CDbl(dAvailable)
                                Else
                                    ' An attended till asks the operator. Button 2 redeems the
                                    ' available amount; Cancel, the default Button 1, sets an
                                    ' error with no message text. An unattended till fails with
                                    ' the insufficient-funds text.
                                    If bUnattended = False Then
                                        If SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds To Redeem #1", FormatVal(objResult.m_dValue)), cUsrTxt.Txt("You Have #1 Available To Spend", FormatVal(CDbl(dAvailable))), frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Redeem") & " " & FormatVal(CDbl(dAvailable)), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                            objResult.m_dValue = CDbl(dAvailable)
                                        Else
                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objResult.m_szText = String.Empty
                                        End If
                                    Else
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objResult.m_szText = cUsrTxt.Txt("Insufficient Funds To Redeem #1", FormatVal(objResult.m_dValue))
                                    End If
                                End If
                            ElseIf dAvailable <= 0 Then
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                objResult.m_szText = cUsrTxt.Txt("No Funds Available On This Account")
                            Else
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                objResult.m_szText = cUsrTxt.Txt("Insufficient Funds To Redeem #1 You Have #2 Available To Spend", FormatVal(objResult.m_dValue), FormatVal(CDbl(dAvailable)))
                            End If
                        End If
                    Else
                        ' A rounded balance of zero or less can't be redeemed against, whatever
                        ' amount was asked.
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.m_szText = cUsrTxt.Txt("No Funds Available On This Account")
                    End If
                Else
                    ' Refund amounts are negative, so both sides are negated before comparing.
                    ' Refunding -8.00 against a total to pay of -5.00 compares 8 with 5 and fails.
                    If objResult.m_dValue <> 0 Then
                        Dim dTotal As Decimal = CDec(objTrans.TotalToPay() * -1)
                        Dim dRefund As Decimal = CDec(objResult.m_dValue * -1)
                        If dRefund > dTotal Then
                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.m_szText = cUsrTxt.Txt("Refund Amount Cannot Exceed Transaction Total")
                        End If
                    Else
                        ' A zero value on a refund is rejected outright.
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.m_szText = cUsrTxt.Txt("No Amount To Refund")
                    End If
                End If
                ' The redeem runs only when all checks passed and calculation alone was not asked
                ' for. With bCalcOnly, m_dValue tells the caller what would be redeemed and the
                ' account is left unchanged.
                If objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso Not bCalcOnly Then
                    ' The customer number, brand and location gathered above identify the account
                    ' for the redeem call.
                    Dim objRedReult As cRedeemLoyaltyPointsResult = RedeemAtreemoLoyaltyPoints(objThisEcr, szAppPath, objResult.m_dValue, lCustomerNo, objTrans, lBrandId, pepperLocationId)

                    If objRedReult.m_bError Then
                        ' The title marks the error as coming from the Atreemo redeem call, not
                        ' from the local checks above.
                        objResult.m_szMsgBoxTitleText = "Atreemo Error"
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.m_szText = objRedReult.m_szError
                    Else
                        ' A customer line is added only for a card found by a fresh lookup and
                        ' only after the redeem succeeded, so a failed redeem leaves no line
                        ' behind. A later tender on the same card then finds this line instead of
                        ' looking the card up again.
                        If objLineItem Is Nothing AndAlso objTrans IsNot Nothing AndAlso objAtreemoLoyaltyResult IsNot Nothing Then
                            objTrans.AddAtreemoLoyaltyCustomer(objJournal,
                                                            CurrencySymbolFormatted,
                                                            objAtreemoLoyaltyResult.m_szCardNo,
                                                            objAtreemoLoyaltyResult.m_szName,
                                                            objThisEcr,
                                                            objCurrentClerk,
                                                            objRearForm,
                                                            objRearDisplay,
                                                            objSalesBroadcast,
                                                            objCCTVDevice,
                                                            objKeyEventArgs.SecurityClerkOverride,
                                                            cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPointsInTotalAtEndOfTransaction),
                                                            objAtreemoLoyaltyResult.m_lPointsBalance,
                                                            objAtreemoLoyaltyResult.m_dCashBalance,
                                                            objAtreemoLoyaltyResult.m_lCustomerNo,
                                                            objAtreemoLoyaltyResult.m_lLocationID,
                                                            objAtreemoLoyaltyResult.m_lBrandId,
                                                            objAtreemoLoyaltyResult.m_szCardNoHash,
                                                            objAtreemoLoyaltyResult.m_szExternalId,
                                                            objAtreemoLoyaltyResult.m_szExternalSource)
                        End If
                        ' Balance and usage figures come from the redeem response, not from the
                        ' values read before it, so the caller sees the account as it stands after
                        ' this redemption.
                        objResult.m_dCardBalance = objRedReult.m_dNewCashBalance
                        objResult.m_iPointsUsed = objRedReult.m_iPointsUsed
                        objResult.m_dCashUsed = objRedReult.m_dCashUsed
                        objResult.m_lCustomerNo = objRedReult.m_lCustomerNo
                        objResult.m_szTransRef = objRedReult.m_szTransRef
                    End If
                End If
            End If

        Else
            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objResult.m_szText = keyRet.szText
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Validates a StockLink loyalty tender against the card on the transaction (LoyaltyCardNo) and
    ''' redeems it. If no card is held yet, EnterStockLinkLoyaltyDetails prompts for one. The checks
    ''' run in this order: scheme present, sign-up, per-transaction maximum, amount due, redeem
    ''' adjustment group, daily spend limit, offline card refresh, credit limit, balance and
    ''' tolerance, HasEnoughBalance, and percentage of sale. bErrorOnInsuffienctBalance turns the
    ''' offer-a-lower-amount prompts into immediate errors. Some failures return ResultError with
    ''' empty text.
    ''' </summary>
    Private Function HandleStockLinkLoyaltyMedia(ByVal objThisEcr As EposDatabase.cECRRec,
                                                 ByRef objJournal As CustomControl.CustomJournal,
                                                 ByRef objTrans As EposDatabase.cTransaction,
                                                 ByVal dValue As Double,
                                                 ByVal objMediaRec As EposDatabase.cMediaRec,
                                                 ByVal bErrorOnInsuffienctBalance As Boolean,
                                                 ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                                 ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                 ByRef objRearForm As CustomControl.frmRearScreen,
                                                 ByVal bUnattended As Boolean,
                                                 ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                                 ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                                 ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As cMediaCardResult
        ' dBalance is set from CashAvailable at the credit-limit check and may be lowered by the
        ' credit or tolerance rules. It is the figure the insufficient-funds messages report and
        ' the amount offered in their place.
        Dim objResult As New cMediaCardResult
        Dim dBalance As Double = 0.0
        objResult.m_szText = String.Empty
        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.m_szCardRedeemedOn = String.Empty
        objResult.m_dValue = dValue
        objResult.m_szJournalText = String.Empty
        Dim keyRet As KEYRETURN_STRUCT = CheckNormalTransaction(objTrans, True)
        If keyRet.iRetCode = eNumRetCode.ResultOK Then
            ' If no card number is on the transaction after this step, the method fails further
            ' down with an error and no message text.
            If objTrans.LoyaltyCardNo.Length = 0 Then
                'Force prompt scan card
                Dim objEnterLoyaltyResult As cEnterLoyaltyDetailsResult = Me.EnterStockLinkLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
                If objEnterLoyaltyResult.m_bError = True Then
                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objResult.m_szText = objEnterLoyaltyResult.m_szText
                End If
            End If
            If objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                If objTrans.LoyaltyCardNo.Length > 0 Then
                    ' A scheme type of eNone means the card has no usable scheme, which ends in an
                    ' error with no message text.
                    Dim objLoyaltyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLoyaltyInfo(objTrans.LoyaltyCardNo, True)
                    If objLoyaltyInfo.m_eLoyaltySchemeType <> EposDatabase.cTransactionItems.cLoyaltyInfo.eNumSchemeType.eNone Then
                        If objLoyaltyInfo.OnlyRedeemIfSignedUp = True Then
                            ' A sign-up year of 1900 or earlier counts as not signed up, for
                            ' schemes that allow redemption only after sign-up.
                            If objLoyaltyInfo.SignUpDate.Year <= 1900 Then
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                objResult.m_szText = cUsrTxt.Txt("You Cannot Redeem Until Signed Up")
                            End If
                        End If
                        ' A non-zero MaxRedeemPerTrans caps a single tender against the original
                        ' dValue. With a cap of 10.00, asking 12.00 fails outright rather than
                        ' being reduced.
                        If objResult.m_iRetCode = 0 AndAlso objLoyaltyInfo.MaxRedeemPerTrans <> 0 Then
                            If dValue > objLoyaltyInfo.MaxRedeemPerTrans Then
                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                objResult.m_szText = cUsrTxt.Txt("You Only Redeem UpTo #1", FormatVal(objLoyaltyInfo.MaxRedeemPerTrans))
                            End If
                        End If
                        If objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' As in the Atreemo path, the request is capped to the rounded amount
                            ' due. For refunds both figures are negated so the comparison is on
                            ' magnitudes: a request of -8.00 with -5.00 due compares 8 with 5, and
                            ' m_dValue becomes -5.00.
                            Dim dTotal As Double = Math.Round(objTrans.TotalToPay, 2)
                            Dim dValueNew As Double = objResult.m_dValue
                            Dim dTotaltoPay As Double = dTotal

                            If objTrans.RefundFlags.IsRefund Then
                                dValueNew = dValueNew * -1
                                dTotaltoPay = dTotaltoPay * -1
                            End If
                            If dValueNew > dTotaltoPay Then
                                objResult.m_dValue = dTotal
                            End If
                            'All Ok so this loyalty has been validated....

                            objResult.m_szCardRedeemedOn = objTrans.LoyaltyCardNo
                            ' Holds the amount still allowed by whichever limit last computed it:
                            ' the daily spend limit or the credit limit.
                            Dim dAllowedToRedeem As Decimal
                            ' Starts True. Any stage that finds the request can't be met clears
                            ' it, and a False value at the end produces the insufficient-funds
                            ' error.
                            Dim bSufficentBalance As Boolean = True
                            ' The amount already tendered on this media number in the transaction,
                            ' so repeated tenders are counted together against the basket limit.
                            Dim dAmountRedeemed As Decimal = objTrans.TenderedAmount(objMediaRec.m_lMediaNo)
                            'Check Additional / sub total redeemption restrictions
                            Dim lAdjustmentGroupNo As Long = objLoyaltyInfo.m_lRedeemBasketNo
                            ' Defaults to the whole amount to pay. A redeem basket number above
                            ' zero limits redemption to that adjustment group's basket total
                            ' instead. dBasketTotal is also the base for the percentage check
                            ' further down.
                            Dim dBasketTotal As Double = objTrans.TotalToPay()
                            If lAdjustmentGroupNo > 0 Then
                                ' A group number that isn't found in the cache is an error, not a
                                ' missing limit.
                                Dim oAdjustmentGroup As cAdjustMentGroupsRec = New cAdjustMentGroups().FindCache(lAdjustmentGroupNo)
                                If oAdjustmentGroup IsNot Nothing Then
                                    dBasketTotal = objTrans.BasketTotal(objLoyaltyInfo.m_lRedeemBasketNo, True, False).m_dTotal
                                    'Check available to redeem
                                    Dim dHowMuchCanRedeem As Decimal = CDec(dBasketTotal - dAmountRedeemed)
                                    ' Worked example: a basket total of 20.00, 15.00 already
                                    ' redeemed and a request of 10.00 make 25.00, which exceeds
                                    ' 20.00. The amount offered is 5.00, the basket total minus
                                    ' what was already redeemed. For refunds both sides are
                                    ' negated before comparing.
                                    Dim dValueAndAlreadyRedeemed As Double = objResult.m_dValue + CDbl(dAmountRedeemed)
                                    Dim dBasketTotalNew As Double = dBasketTotal
                                    If objTrans.RefundFlags.IsRefund Then
                                        dValueAndAlreadyRedeemed = dValueAndAlreadyRedeemed * -1
                                        dBasketTotalNew = dBasketTotalNew * -1
                                    End If
                                    If dValueAndAlreadyRedeemed > dBasketTotalNew Then
                                        Dim szMsg As String = cUsrTxt.Txt("#1 Would Exceed #2 For Adjustment Group #3", FormatVal(dValueAndAlreadyRedeemed), FormatVal(dBasketTotal), oAdjustmentGroup.Description)
                                        ' With bErrorOnInsuffienctBalance set, the limit is an
                                        ' immediate error. Otherwise an attended till offers the
                                        ' remaining amount; the Redeem button is blank when
                                        ' nothing remains, leaving only Cancel. An unattended till
                                        ' fails.
                                        If bErrorOnInsuffienctBalance = True Then
                                            bSufficentBalance = False
                                            objResult.m_szText = szMsg
                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        Else
                                            If dHowMuchCanRedeem > 0 Then
                                                szMsg &= vbCrLf & "You Can Redeem " & FormatVal(CDbl(dHowMuchCanRedeem))
                                            End If
                                            Dim szAdditionalButtonText As String = String.Empty
                                            If dHowMuchCanRedeem > 0 Then
                                                szAdditionalButtonText = cUsrTxt.Txt("Redeem") & " " & FormatVal(CDbl(dHowMuchCanRedeem))
                                            End If
                                            If bUnattended = False Then
                                                ' Only Button 2 accepts the lower amount. Cancel
                                                ' sets an error with no message text.
                                                If SafeShowMsgBox(cUsrTxt.Txt("Maximum Redeem Limit"), szMsg, frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), szAdditionalButtonText, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                    objResult.m_dValue = CDbl(dHowMuchCanRedeem)
                                                Else
                                                    bSufficentBalance = False
                                                    objResult.m_szText = String.Empty
                                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                End If
                                            Else
                                                bSufficentBalance = False
                                                objResult.m_szText = cUsrTxt.Txt("#1 Would Exceed #2 For Adjustment Group #3", FormatVal(dValueAndAlreadyRedeemed), FormatVal(dBasketTotal), oAdjustmentGroup.Description)
                                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            End If
                                        End If
                                    End If
                                Else
                                    objResult.m_szText = cUsrTxt.Txt("Adjustment Group #1 Not Found For Redemption Restriction", lAdjustmentGroupNo.ToString)
                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                            End If
                            If objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                ' A non-zero daily maximum means today's spend plus this request
                                ' may not exceed it. Example: a maximum of 50.00, 45.00 spent and
                                ' a request of 10.00 give an allowance of 5.00 to offer.
                                If objLoyaltyInfo.m_dMaxDailySpend <> 0 Then
                                    If objLoyaltyInfo.m_dTodaysTotalSpend + objResult.m_dValue > objLoyaltyInfo.m_dMaxDailySpend Then
                                        dAllowedToRedeem = CDec(objLoyaltyInfo.m_dMaxDailySpend - objLoyaltyInfo.m_dTodaysTotalSpend)
                                        If bErrorOnInsuffienctBalance = True Then
                                            bSufficentBalance = False
                                            objResult.m_szText = cUsrTxt.Txt("Maximum Daily Spend Limit #1 Would Be Exceeded", FormatVal(objLoyaltyInfo.m_dMaxDailySpend))
                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        Else
                                            Dim szAdditionalButtonText As String = String.Empty
                                            If dAllowedToRedeem > 0 Then
                                                szAdditionalButtonText = cUsrTxt.Txt("Redeem") & " " & FormatVal(CDbl(dAllowedToRedeem))
                                            End If
                                            ' The same pattern as the basket limit: the operator
                                            ' may take the allowance or cancel, and an unattended
                                            ' till fails with the limit text.
                                            If bUnattended = False Then
                                                If SafeShowMsgBox(cUsrTxt.Txt("Maximum Daily Spend Limit") & " " & FormatVal(objLoyaltyInfo.m_dMaxDailySpend), cUsrTxt.Txt("Maximum Daily Spend Limit Would Be Exceeded"), frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), szAdditionalButtonText, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                    objResult.m_dValue = CDbl(dAllowedToRedeem)
                                                Else
                                                    bSufficentBalance = False
                                                    objResult.m_szText = String.Empty
                                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                End If
                                            Else
                                                bSufficentBalance = False
                                                objResult.m_szText = cUsrTxt.Txt("Maximum Daily Spend Limit") & " " & FormatVal(objLoyaltyInfo.m_dMaxDailySpend)
                                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If objResult.m_iRetCode = 0 Then
                                ' Offline-scheme cards are looked up again through GetCardDetails
                                ' and InitTransactionLoyalty, and the fresh figures are copied
                                ' into objLoyaltyInfo. The credit, balance and percentage checks
                                ' below therefore use the refreshed values. A failed lookup stops
                                ' with an error and no message text.
                                If objLoyaltyInfo.m_bOffLineSchemeType = True Then
                                    'will need to look up the card and mark this loyalty card as offline...
                                    Dim objFindCard As cPosLinkLoyaltyRequests.GetCardDetailsResult = Me.GetCardDetails(objResult.m_szCardRedeemedOn, False, False, objCurrentClerk, bUnattended)
                                    If objFindCard Is Nothing Then
                                        'Cannot continue
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    Else
                                        Dim objLoyaltyInfoNew As EposDatabase.cTransactionItems.cLoyaltyInfo = Me.InitTransactionLoyalty(objJournal,
                                                                                                                                         objTrans,
                                                                                                                                         objFindCard,
                                                                                                                                         False,
                                                                                                                                         objCurrentClerk,
                                                                                                                                         objKeyEventArgs,
                                                                                                                                         objRearForm,
                                                                                                                                         True,
                                                                                                                                         objRearDisplay,
                                                                                                                                         objCCTVDevice,
                                                                                                                                         objSalesBroadcast)
                                        ' Only the fields listed here are copied. Others on
                                        ' objLoyaltyInfo, such as m_bOffLine, m_dMaxCreditLimit,
                                        ' m_dCashDailyTolerance, m_dDailyDebitValue and
                                        ' m_dUsedCash, keep their earlier values.
                                        objLoyaltyInfo.m_lCustomerNo = objLoyaltyInfoNew.m_lCustomerNo
                                        objLoyaltyInfo.OpeningPoints = objLoyaltyInfoNew.OpeningPoints
                                        objLoyaltyInfo.m_dOpeningCash = objLoyaltyInfoNew.m_dOpeningCash
                                        objLoyaltyInfo.m_dMinSpend = objLoyaltyInfoNew.m_dMinSpend
                                        objLoyaltyInfo.m_dTodaysTotalSpend = objLoyaltyInfoNew.m_dTodaysTotalSpend
                                        objLoyaltyInfo.m_dMaxDailySpend = objLoyaltyInfoNew.m_dMaxDailySpend
                                        objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem = objLoyaltyInfoNew.m_dpercOfSaleAllowedToRedeem
                                        objLoyaltyInfo.m_dPointValue = objLoyaltyInfoNew.m_dPointValue
                                        objLoyaltyInfo.m_bAddPointsOnRedeem = objLoyaltyInfoNew.m_bAddPointsOnRedeem
                                        objLoyaltyInfo.m_dSpendToDateReset = objLoyaltyInfoNew.m_dSpendToDateReset
                                        objLoyaltyInfo.m_eLoyaltySchemeType = objLoyaltyInfoNew.m_eLoyaltySchemeType
                                        objLoyaltyInfo.m_lFlags1 = objLoyaltyInfoNew.m_lFlags1
                                        objLoyaltyInfo.m_dSpendToDateReset = objLoyaltyInfoNew.m_dSpendToDateReset
                                        objLoyaltyInfo.m_lRedeemBasketNo = objLoyaltyInfoNew.m_lRedeemBasketNo
                                        objLoyaltyInfo.MaxPointsPerTrans = objLoyaltyInfoNew.MaxPointsPerTrans
                                        objLoyaltyInfo.MaxRedeemPerTrans = objLoyaltyInfoNew.MaxRedeemPerTrans
                                        objLoyaltyInfo.PeriodAllowancePlu = objLoyaltyInfoNew.PeriodAllowancePlu
                                        objLoyaltyInfo.PeriodAllowanceFromTime = objLoyaltyInfoNew.PeriodAllowanceFromTime
                                        objLoyaltyInfo.PeriodAllowanceToTime = objLoyaltyInfoNew.PeriodAllowanceToTime
                                        objLoyaltyInfo.m_bEMailValidated = objLoyaltyInfoNew.m_bEMailValidated
                                    End If
                                End If
                            End If
                            If objResult.m_iRetCode = 0 Then
                                ' dBalance is taken from CashAvailable here and is used by the
                                ' remaining checks. dNewLoyalty is the balance that would remain
                                ' after this request.
                                dBalance = objLoyaltyInfo.CashAvailable
                                Dim dNewLoyalty As Decimal = CDec(dBalance - objResult.m_dValue)
                                ' With a positive credit limit the balance may go below zero, but
                                ' not past the limit. Example: a balance of 5.00, a limit of 20.00
                                ' and a request of 30.00 leave -25.00, which is beyond -20.00. The
                                ' allowance is limit plus balance, 25.00.
                                If objLoyaltyInfo.m_dMaxCreditLimit > 0 AndAlso dNewLoyalty < 0 Then
                                    If dNewLoyalty < 0 AndAlso dNewLoyalty * -1 > objLoyaltyInfo.m_dMaxCreditLimit Then
                                        dAllowedToRedeem = CDec(objLoyaltyInfo.m_dMaxCreditLimit + dBalance)
                                        If dAllowedToRedeem > 0 Then
                                            If bErrorOnInsuffienctBalance = True Then
                                                objResult.m_szText = cUsrTxt.Txt("Max Credit Limit Would Be Exceeded")
                                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            Else
                                                'prompt them for the value it can be redeemed...
                                                Dim szAdditionalButtonText As String = String.Empty
                                                ' The Redeem button text is empty when nothing is
                                                ' allowed, so the popup then offers only Cancel.
                                                If dAllowedToRedeem <> 0 Then szAdditionalButtonText = cUsrTxt.Txt("Redeem") & " " & FormatVal(CDbl(dAllowedToRedeem))
                                                If bUnattended = False Then
                                                    If SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Max Credit Limit Would Be Exceeded"), frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), szAdditionalButtonText, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                        objResult.m_dValue = CDbl(dAllowedToRedeem)
                                                    Else
                                                        objResult.m_szText = String.Empty
                                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    End If
                                                Else
                                                    objResult.m_szText = cUsrTxt.Txt("Max Credit Limit Would Be Exceeded")
                                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                End If
                                            End If
                                        Else
                                            ' Even the credit limit leaves nothing to take, so the
                                            ' balance is treated as zero. The funds check below
                                            ' then reports it with a zero available amount.
                                            dBalance = 0
                                            bSufficentBalance = False
                                        End If
                                    End If
                                End If
                            End If
                            ' Online cards short of funds fail unless a daily cash tolerance is
                            ' set. Offline cards skip this balance check. Both are skipped once an
                            ' earlier stage has already cleared bSufficentBalance.
                            If objResult.m_iRetCode = 0 Then
                                If bSufficentBalance = True Then
                                    If objLoyaltyInfo.m_bOffLine = False Then
                                        If dBalance < objResult.m_dValue Then
                                            If objLoyaltyInfo.m_dCashDailyTolerance = 0 Then
                                                bSufficentBalance = False
                                            Else
                                                ' With a tolerance, the limit is the day's debit
                                                ' value plus any positive cash balance. For example,
                                                ' a debit value of 3.00 and cash of 4.00 give 7.00.
                                                ' A request of 10.00 then fails, with 7.00 reported
                                                ' as available.
                                                Dim dOffLine As Double = objLoyaltyInfo.m_dDailyDebitValue
                                                If objLoyaltyInfo.CashAvailable > 0 Then dOffLine = dOffLine + objLoyaltyInfo.CashAvailable
                                                dOffLine = Math.Round(dOffLine, 2)
                                                If dOffLine < objResult.m_dValue Then
                                                    dBalance = dOffLine
                                                    bSufficentBalance = False
                                                End If
                                            End If
                                        End If
                                    Else
                                        bSufficentBalance = True
                                    End If
                                End If
                                ' When funds are short and bErrorOnInsuffienctBalance is set, the
                                ' error also returns the available balance in m_dValue. Otherwise
                                ' a positive balance is taken silently under the option, or
                                ' offered to an attended operator. A balance of zero or less falls
                                ' through with the flag still False and is reported by the message
                                ' below.
                                If bSufficentBalance = False Then
                                    If bErrorOnInsuffienctBalance = True Then
                                        bSufficentBalance = False
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objResult.m_szText = cUsrTxt.Txt("Insufficient Funds To Redeem #1 You Have #2 Available To Spend", FormatVal(objResult.m_dValue), FormatVal(dBalance))
                                        objResult.m_dValue = dBalance
                                    Else
                                        If dBalance > 0 Then
                                            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.RedeemMaxBalAvailableNoPromptNw) Then
                                                bSufficentBalance = True
                                                objResult.m_dValue = dBalance
                                            Else
                                                If bUnattended = False Then
                                                    If SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds To Redeem #1", FormatVal(objResult.m_dValue)), cUsrTxt.Txt("You Have #1 Available To Spend", FormatVal(dBalance)), frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Redeem") & " " & FormatVal(dBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                        bSufficentBalance = True
                                                        objResult.m_dValue = dBalance
                                                    Else
                                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                        objResult.m_szText = String.Empty
                                                    End If
                                                Else
                                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    objResult.m_szText = cUsrTxt.Txt("Insufficient Funds To Redeem #1", FormatVal(objResult.m_dValue))
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' HasEnoughBalance is checked against the value as it now stands,
                                ' after any accepted reduction. It can still clear the flag at
                                ' this point.
                                If objLoyaltyInfo.HasEnoughBalance(objResult.m_dValue) = False Then
                                    bSufficentBalance = False
                                End If
                                If objResult.m_iRetCode = 0 Then
                                    If bSufficentBalance = False Then
                                        ' The message reports dBalance, which may be the tolerance
                                        ' or credit figure rather than the raw cash balance.
                                        objResult.m_szText = cUsrTxt.Txt("Insufficient Funds") & vbCrLf & FormatVal(dBalance) & " " & cUsrTxt.Txt("Available Today")
                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    Else
                                        ' Applied only for percentages strictly between 0 and 100.
                                        ' The cap is that share of dBasketTotal, rounded down to
                                        ' two places, minus m_dUsedCash. Example: a basket of
                                        ' 40.00 at 25% gives 10.00; with 4.00 already used, 6.00
                                        ' remains.
                                        If objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem > 0 And objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem < 100 Then
                                            'Check percentage allowed to be used....
                                            Dim dAmoutnCanPayWithPoints As Double = dBasketTotal * objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem / 100
                                            dAmoutnCanPayWithPoints = cUtilities.RoundDown(dAmoutnCanPayWithPoints, 2)
                                            dAmoutnCanPayWithPoints = dAmoutnCanPayWithPoints - objLoyaltyInfo.m_dUsedCash
                                            ' For a sale, a negative remainder is clamped to zero.
                                            ' For a refund, where the figures are negative, a
                                            ' positive remainder is clamped to zero.
                                            If objTrans.RefundFlags.IsRefund = False Then
                                                'Take off any total redeemed by cash...
                                                'Must be less than 0 because can be negative...
                                                If dAmoutnCanPayWithPoints < 0 Then
                                                    dAmoutnCanPayWithPoints = 0
                                                End If
                                            Else
                                                'If it's a refund
                                                If dAmoutnCanPayWithPoints > 0 Then dAmoutnCanPayWithPoints = 0
                                            End If
                                            ' For refunds both sides are negated so the comparison
                                            ' is on magnitudes. Refunding -8.00 against a cap of
                                            ' -6.00 compares 8 with 6 and triggers the limit.
                                            Dim dValueCheck As Double = objResult.m_dValue
                                            If objTrans.RefundFlags.IsRefund = True Then dValueCheck = dValueCheck * -1
                                            If dValueCheck > If(objTrans.RefundFlags.IsRefund = True, dAmoutnCanPayWithPoints * -1, dAmoutnCanPayWithPoints) Then
                                                If bErrorOnInsuffienctBalance = True Then
                                                    objResult.m_szText = cUsrTxt.Txt("You Can Only Redeem Up to #1% (#2)", objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem, FormatVal(dAmoutnCanPayWithPoints))
                                                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                Else
                                                    'prompt them for the value it can be redeemed...
                                                    Dim szAdditionalButtonText As String = String.Empty
                                                    ' The Redeem button is blank when the cap is zero.
                                                    ' Accepting sets m_dValue to the cap, which is
                                                    ' already negative for refunds.
                                                    If dAmoutnCanPayWithPoints <> 0 Then szAdditionalButtonText = cUsrTxt.Txt("Redeem") & " " & FormatVal(dAmoutnCanPayWithPoints)
                                                    If bUnattended = False Then
                                                        If SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("You Can Only Redeem Up to #1% (#2)", objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem, FormatVal(dAmoutnCanPayWithPoints)), frmPopupBase.ePopupPosition.eCenter, cUsrTxt.Txt("Cancel"), szAdditionalButtonText, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                            objResult.m_dValue = dAmoutnCanPayWithPoints
                                                        Else
                                                            objResult.m_szText = String.Empty
                                                            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                        End If
                                                    Else
                                                        objResult.m_szText = cUsrTxt.Txt("You Can Only Redeem Up to #1% (#2)", objLoyaltyInfo.m_dpercOfSaleAllowedToRedeem, FormatVal(dAmoutnCanPayWithPoints))
                                                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If objResult.m_iRetCode = 0 Then
                                            ' The redeem call runs only when the return code is
                                            ' still zero after all the checks. The card balance
                                            ' returned to the caller is read from
                                            ' objLoyaltyInfo.CashAvailable after the call, not
                                            ' from the redeem result.
                                            Dim objRedReult As cRedeemLoyaltyPointsResult = RedeemStockLinkLoyaltyPoints(objResult.m_dValue, objTrans, bUnattended, False)
                                            If objRedReult.m_bError Then
                                                objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objResult.m_szText = objRedReult.m_szError
                                            Else
                                                objResult.m_dCardBalance = objLoyaltyInfo.CashAvailable
                                                objResult.m_iPointsUsed = objRedReult.m_iPointsUsed
                                                objResult.m_dCashUsed = objRedReult.m_dCashUsed
                                                objResult.m_lCustomerNo = objRedReult.m_lCustomerNo
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' The card has no loyalty scheme: error with no message text.
                        objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                Else
                    ' Still no card number on the transaction after the prompt: error with no
                    ' message text.
                    objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            End If
        Else
            ' CheckNormalTransaction failed, so its text is returned and no card prompt or lookup
            ' takes place.
            objResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objResult.m_szText = keyRet.szText
        End If
        Return objResult
    End Function

End Class
