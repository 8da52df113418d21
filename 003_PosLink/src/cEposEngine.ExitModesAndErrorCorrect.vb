' Handles leaving the engine's current mode and the follow-up work after a transaction line is
' error corrected. ExitCurrentMode does mode-specific cleanup: it flushes memory for program mode
' and strips subtotal lines for the payment screen. It then raises the exit-mode event and, for
' condiment mode only, calls ExitCondimentModeProc afterwards. That proc restores the keyboard the
' main item was sold from and calls EndCondimentMode to reset the active condiment. EditCondiemnt
' works the other way: it loads an item's sale details into objTrans.ActiveCondiment and sets
' CurrentMode to condiment mode before showing the lists. OnAfterErrorCorrectItem corrects a line
' if needed, then reverses its side effects by line type: stock, redemptions, vouchers used (by
' recursion), card top-ups with outside systems, loyalty points and transaction codes.
Imports PosLink
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports System.Windows.Forms
Imports System.Threading
Imports EposComms.PassThroughRequests
Imports BioMetricsV2

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Nothing in this method sets a field on the returned struct, so callers always get default
    ''' KEYRETURN_STRUCT values; ending condiment mode is deferred until after DoExitModeEvent.
    ''' </summary>
    Public Function ExitCurrentMode(ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        'Return value determines if caller should exit. Typically if we can't exit current mode we set cancontinue in struct which returned to false which causes the caller to exit immediately.
        Dim objReturn As New KEYRETURN_STRUCT

        ' The struct is replaced by a second new instance straight after declaration, and that
        ' second instance is what gets returned.
        objReturn = New KEYRETURN_STRUCT

        Dim bExitCondimentsMode As Boolean = False
        ' No real key press drives this exit, so an empty args object is handed down;
        ' EndCondimentMode reads SecurityClerkOverride from it, so the auto-apply adjustment check
        ' sees its default value.
        Dim objDummyKeyEventArgs As New PosLinkKeyEventArgs

        Select Case CurrentMode
            Case eMode.eProgramMode
                ' Leaving program mode flushes everything held by MemoryManagement before the exit
                ' event is raised.
                MemoryManagement.FlushAllMemory()

            Case eMode.eCondmentMode
                'Flag that at end of this proc we will call special proc to end condiment screens
                'We have to do this because some of the procs below for ending current modes with trans objects reset the condiments on the trans object
                bExitCondimentsMode = True

            Case eMode.ePaymentScreen
                ' With no transaction the payment screen is left without removing subtotal lines
                ' or calling ResetCorrectedInPayment.
                If objTrans IsNot Nothing Then
                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.SalesLog, m_ObjJournal, CurrencySymbolFormatted, Nothing, gblOptions.objCurrentClerk, gblOptions.cThisECR, gblOptions.objSalesBroadcast, False, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objCCTVDevice)
                    objTrans.ResetCorrectedInPayment()
                End If
        End Select

        'Call procs to exit current mode above first before doing anything else below
        DoExitModeEvent(objTrans)

        ' Placed after DoExitModeEvent so the exit-mode handlers run before the condiment state is
        ' reset and keyboards are rebuilt.
        If bExitCondimentsMode = True Then
            ExitCondimentModeProc(objTrans, objDummyKeyEventArgs)
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Chooses which keyboard to restore from where the main item was sold, ends condiment mode,
    ''' and only then rebuilds the main keyboard when one is needed; it does nothing if there is no
    ''' transaction.
    ''' </summary>
    Private Sub ExitCondimentModeProc(ByRef objTrans As cTransaction, ByVal objKeyEventArgs As PosLinkKeyEventArgs)
        If objTrans Is Nothing Then
            Return
        End If

        Dim bReInitKeyboard As Boolean = False
        Dim lLastEditKeyboardNo As Long = 0
        Dim iLastEditPageNo As Integer = 0
        Dim objGroup As cKeyboardGroupsRec
        If objTrans.ActiveCondiment.SoldFrom_GroupsKeyboard = True Then
            ' Group keyboards carry an offset of 50000 in SoldFrom_KeyboardNo, so 50003 looks up
            ' group record 3 in the cache; if no group is found, no keyboard is re-initialised at
            ' all.
            objGroup = New cKeyboardGroups().FindCache(objTrans.ActiveCondiment.SoldFrom_KeyboardNo - 50000)
            If objGroup IsNot Nothing Then
                InitGroupsKeyboard(objGroup, False, objTrans)
            End If
        Else
            'Re-Init keyboard
            lLastEditKeyboardNo = objTrans.ActiveCondiment.SoldFrom_KeyboardNo
            ' Keyboard and page numbers are copied into locals because the main keyboard is
            ' rebuilt only after EndCondimentMode has called ActiveCondiment.Reset().
            iLastEditPageNo = objTrans.ActiveCondiment.SoldFrom_KeyboardPageNo
            bReInitKeyboard = True
        End If

        ' The main function bar is restored in every POS mode except SpecialFastFoodMode.
        If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.SpecialFastFoodMode Then
            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.eMainFunctionBar, True, objTrans, False)
        End If
        ' No item is passed, and unattended is False, since this path always comes from an
        ' operator leaving the condiment screens.
        EndCondimentMode(objTrans, m_ObjJournal, gblOptions.objCurrentClerk, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, objKeyEventArgs, False, gblOptions.cThisECR.EcrLocation, Nothing)
        If bReInitKeyboard = True Then
            ' Runs last so the main keyboard shows the page the item was sold from, using the
            ' numbers saved before the reset.
            SafeInitMainKeyboard(lLastEditKeyboardNo, True, True, False, objTrans, iLastEditPageNo)
        End If
    End Sub

    ''' <summary>
    ''' Records whether a main PLU had been set, resets the active condiment, then runs the
    ''' auto-apply adjustment check only when there was a main PLU; with no transaction it returns
    ''' at once.
    ''' </summary>
    Private Sub EndCondimentMode(ByRef objTrans As cTransaction, ByRef objJournal As CustomJournal, ByRef objCurrentClerk As cClerkRec, ByRef objRearForm As frmRearScreen, objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, objCCTV As cCCTVDevice, ByRef objKeyEventArgs As PosLinkKeyEventArgs, bUnattended As Boolean, lEcrLocationSoldAt As Long, objItem As cTransItem)
        If objTrans Is Nothing Then
            Return
        End If

        Dim bHadMainPlu As Boolean = False

        ' The key is tested before Reset so the decision reflects the condiment session just
        ' ended; an empty key means no adjustments are checked.
        If objTrans.ActiveCondiment.MainPluKey.Length > 0 Then
            bHadMainPlu = True
        End If

        objTrans.ActiveCondiment.Reset()


        If bHadMainPlu = True Then
            ' Passes the security override from the key event args and the sale location given by
            ' the caller.
            objTrans.CheckAutoApplyAdjustents(gblOptions.szAppPath, objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTV, objKeyEventArgs.SecurityClerkOverride, bUnattended, lEcrLocationSoldAt, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Reopens the condiment screens for an existing item; it returns without changing mode when
    ''' the item has no new condiments or the first list entry is Nothing.
    ''' </summary>
    Private Sub EditCondiemnt(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objItem As cTransItem, ByRef objCurrentClerk As cClerkRec, objThisEcr As cECRRec)

        If objItem.NewCondiments.ListCount <= 0 Then
            Return
        End If

        If objItem.NewCondiments.SetList(1) Is Nothing Then
            Return
        End If

        ' If the main PLU is not in the cache, SetPriceFromCondiments keeps whatever value it
        ' already had.
        Dim objMainPlu As cPluRec = New cPlu().FindCache(objItem.Offset)
        If objMainPlu IsNot Nothing Then
            objTrans.ActiveCondiment.SetPriceFromCondiments = objMainPlu.PluPriceIsMaxCondimentPrice
        End If

        'Setup main details before we show condiment screens
        objTrans.ActiveCondiment.MainPluKey = objItem.Key
        ' Sale origin is stored so ExitCondimentModeProc can later restore the same groups or main
        ' keyboard and page.
        objTrans.ActiveCondiment.SoldFrom_GroupsKeyboard = objItem.SoldFrom_GroupsKeyboard
        objTrans.ActiveCondiment.SoldFrom_KeyboardNo = objItem.SoldFrom_KeyboardNo
        objTrans.ActiveCondiment.SoldFrom_KeyboardPageNo = objItem.SoldFrom_KeyboardPageNo
        objTrans.ActiveCondiment.LastJournalKey = objItem.Key
        ' Both the main key and the last journal key point at the item being edited, while the
        ' edit key is cleared.
        objTrans.ActiveCondiment.EditLastJournalKey = String.Empty


        ' Mode is set before the lists are shown so a later ExitCurrentMode sees condiment mode
        ' and runs ExitCondimentModeProc.
        CurrentMode = eMode.eCondmentMode

        'Show condiment screens
        ShowCondimentLists(objJournal, objTrans, True, False, True, objCurrentClerk, objThisEcr)

    End Sub

    ''' <summary>
    ''' Corrects the item when it is not yet corrected, adds each new line to arrCorrectedItems and
    ''' sets bCorrectDone, then reverses the item's effects according to its line type. Voucher
    ''' lines used by a PLU are handled by calling this method again with the same arguments, so
    ''' arrCorrectedItems and bCorrectDone collect results across the whole chain.
    ''' </summary>
    Public Sub OnAfterErrorCorrectItem(ByRef objJournal As CustomJournal _
                                       , ByRef objTransItem As cTransItem _
                                       , eCorrectMethod As cTransItem.eCorrectionType _
                                       , bDontShowCondimentScreens As Boolean _
                                       , bPromptForReason As Boolean _
                                       , bPrintExtraReceiptWithSignature As Boolean _
                                       , ByRef objTrans As cTransaction _
                                       , bPrintErrorCorrectsAfterStore As Boolean _
                                       , ByRef objCurrentClerk As cClerkRec _
                                       , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                       , ByRef objRearForm As frmRearScreen _
                                       , bUnattended As Boolean _
                                       , bCheckNegative As Boolean _
                                       , bRemovingCondiment As Boolean _
                                       , ByRef objFromKeyboard As KeyboardControl _
                                       , objThisEcr As cECRRec _
                                       , ByRef objSalesBroadcast As cSalesBroadcast _
                                       , ByRef objRearDisplay As cRearDisplay _
                                       , ByRef objCCTVDevice As cCCTVDevice _
                                       , ByRef arrCorrectedItems As ArrayList _
                                       , ByRef bCorrectDone As Boolean _
                                       , lReasonCode As Long _
                                       , bCorrectedInPayment As Boolean _
                                       , bDeductStock As Boolean _
                                        )

        Dim objKeyReturn As New KEYRETURN_STRUCT
        ' This struct is shared by the redemption, loyalty renewal and Didix reversals below; its
        ' iRetCode gates the loyalty cleanup, but it is never returned to the caller.
        objKeyReturn = New KEYRETURN_STRUCT

        If objTrans Is Nothing Or objTransItem Is Nothing Then
            Return
        End If

        Dim objNewTransItems As ArrayList
        ' Already corrected items skip ErrorCorrect but still go through the reversal steps below,
        ' and bCorrectDone keeps the value the caller passed in.
        If objTransItem.ErrorCorrected = False Then

            'Normal Correction
            objNewTransItems = objTrans.ErrorCorrect(gblOptions.szAppPath, cLog.eLogType.SalesLog, objJournal, CurrencySymbolFormatted, objTransItem, objCurrentClerk, objThisEcr, objSalesBroadcast, eCorrectMethod, objRearForm, objRearDisplay, objCCTVDevice, False, lReasonCode, bPrintExtraReceiptWithSignature, bPrintErrorCorrectsAfterStore, objKeyEventArgs.SecurityClerkOverride, True, bCorrectedInPayment)

            If objNewTransItems IsNot Nothing Then
                If objNewTransItems.Count > 0 Then
                    Dim objNewTransItem As cTransItem
                    For Each objNewTransItem In objNewTransItems
                        ' Any new line that is an adjustment applied at subtotal marks the
                        ' transaction for a subtotal adjustment recalculation.
                        If objNewTransItem.LineType = cTransItem.eLineTypes.Adjustment AndAlso objNewTransItem.SubTotalAppliedAdjustment = True Then
                            objTrans.Transaction.NeedSubAdjustmentRecalc = True
                        End If

                        If arrCorrectedItems IsNot Nothing Then
                            arrCorrectedItems.Add(objNewTransItem)
                        End If
                    Next
                End If
            End If
            ' Set even when ErrorCorrect returned Nothing or an empty list.
            bCorrectDone = True

        End If

        Select Case objTransItem.LineType
            Case cTransItem.eLineTypes.Plu
                ' The cache lookup may give Nothing, and that value is passed on to the stock
                ' deduction as is.
                Dim objPlu As cPluRec = New cPlu().FindCache(objTransItem.Offset)
                If bDeductStock = True Then
                    DoDeductProc(objTrans, objThisEcr, objTransItem, objPlu, objFromKeyboard, "ErrorCorrectItem", True, Nothing)
                End If

                ' Each employee redemption on the item is removed by its own transaction GUID.
                Dim arrRedemptions As ArrayList = objTransItem.GetRedemptions
                If arrRedemptions IsNot Nothing Then
                    Dim objRedemption As cTransItem.cEmployeeRedemption

                    For Each objRedemption In arrRedemptions
                        RemoveRedemptions(objJournal _
                                          , objTrans _
                                          , objCurrentClerk _
                                          , objRedemption.m_szTransGUID _
                                          , eCorrectMethod _
                                          , objKeyReturn _
                                          , bUnattended _
                                          , objKeyEventArgs _
                                          , objTransItem _
                                          , objRearDisplay _
                                          , objCCTVDevice _
                                          , objSalesBroadcast _
                                          )
                    Next
                End If

                ' Only vouchers from the PosLink web voucher system are collected; each is run
                ' through this whole method, including its own line-type branch.
                Dim arrVouchersUsed As ArrayList = objTransItem.GetVouchersUsed(objTrans, cRedeemWebVoucher.enumVoucherSystem.ePosLinkWebVouchers)
                If arrVouchersUsed.Count > 0 Then
                    Dim objVoucherUsed As cTransItem
                    For Each objVoucherUsed In arrVouchersUsed

                        OnAfterErrorCorrectItem(objJournal _
                                               , objVoucherUsed _
                                               , eCorrectMethod _
                                               , bDontShowCondimentScreens _
                                               , bPromptForReason _
                                               , bPrintExtraReceiptWithSignature _
                                               , objTrans _
                                               , bPrintErrorCorrectsAfterStore _
                                               , objCurrentClerk _
                                               , objKeyEventArgs _
                                               , objRearForm _
                                               , bUnattended _
                                               , bCheckNegative _
                                               , bRemovingCondiment _
                                               , objFromKeyboard _
                                               , objThisEcr _
                                               , objSalesBroadcast _
                                               , objRearDisplay _
                                               , objCCTVDevice _
                                               , arrCorrectedItems _
                                               , bCorrectDone _
                                               , lReasonCode _
                                               , bCorrectedInPayment _
                                               , bDeductStock _
                                               )

                    Next

                End If

                ' A non-zero LastTopUpValue means the item loaded value onto a card, and the
                ' reversal depends on the card's credit type.
                If objTransItem.LastTopUpValue <> 0 Then
                    Select Case objTransItem.CreditType
                        Case cTransItem.eCreditType.Redeemable_LoyaltyCard_Balance
                            ' Customer, adjustment and media lines tied to the card are removed
                            ' only when the renewal reversal returns OK.
                            ReverseRenewLoyaltyCard(objTransItem, eCorrectMethod, objKeyReturn, bUnattended, objCurrentClerk)
                            If objKeyReturn.iRetCode = EngineEnums.eNumRetCode.OK Then
                                objTrans.RemoveLoyaltyCustomer(gblOptions.szAppPath, cLog.eLogType.SalesLog, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cTransItem.eCardType.eRenewLoyaltyCardCredit, objTransItem.CardNoUsed)
                                objTrans.RemoveAdjustmentItems(gblOptions.szAppPath, cLog.eLogType.SalesLog, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cTransItem.eCardType.eRenewLoyaltyCardCredit, objTransItem.CardNoUsed)
                                objTrans.RemoveMediaItems(gblOptions.szAppPath, cLog.eLogType.SalesLog, objJournal, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cMediaRec.eNumMediaTypes.LoyaltyCardCredit, objTransItem.CardNoUsed)
                            End If
                        Case cTransItem.eCreditType.eGiftCardCredit
                            ' The card is credited with the negated top-up, so a top-up of 20
                            ' sends -20.
                            Dim bAmount As Decimal = New Decimal(objTransItem.LastTopUpValue * -1)
                            Dim cGiftCards As cGiftCardRequests
                            cGiftCards = New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objThisEcr.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
                            Dim objCredit As cGiftCardRequests.cGiftCardCreditDebitResult

                            objCredit = cGiftCards.CreditGiftCard(objTransItem.CardNoUsed, bAmount, 0, 0, objCurrentClerk.ClerkID, True)
                            cGiftCards.Dispose()

                            ' The top-up value is cleared only on success; an unattended failure
                            ' passes silently and leaves it set.
                            If objCredit.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eNOError Then
                                objTransItem.LastTopUpValue = 0
                            ElseIf bUnattended = True Then
                            Else
                                SafeShowMsgBox("Failed To Correct From Giftcard System", objCredit.m_szError, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If

                        Case cTransItem.eCreditType.ePaypoint
                            ' Both Paypoint credit types are reversed through ReverseGivex.
                            ReverseGivex(objTransItem, eCorrectMethod, objKeyReturn, bUnattended)

                        Case cTransItem.eCreditType.ePaypointSimpleCredit
                            ReverseGivex(objTransItem, eCorrectMethod, objKeyReturn, bUnattended)

                        Case cTransItem.eCreditType.eToggleCredit
                            ' Only items with a stored transaction reference are reversed; the
                            ' full TotalValue is sent with the card number and reference.
                            If objTransItem.TransactionRef.Length > 0 Then
                                Dim objToggleInterface As cInterfaces.cToggleInterface
                                objToggleInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eToggleInterface), cInterfaces.cToggleInterface)

                                If objToggleInterface IsNot Nothing Then
                                    Dim btoggleCredits As cToggleRequests
                                    btoggleCredits = New cToggleRequests(objThisEcr, gblOptions.szAppPath, objToggleInterface.URL, objToggleInterface.UserName, _
                                                                         objToggleInterface.Password, objToggleInterface.MerchantRef, _
                                                                         objToggleInterface.TimeOut, _
                                                                         cGlobalOptions.GetOption.LocationCode, _
                                                                         cGlobalOptions.GetOption.CompanyCode, _
                                                                         objToggleInterface.UnitID, _
                                                                         gblOptions.szVersionString)


                                    Dim objToggleError As cToggleRequests.cGiftCardCreditDebitResult
                                    objToggleError = btoggleCredits.ReverseTransaction(objTransItem.CardNoUsed, objTransItem.TransactionRef, objTransItem.TotalValue)
                                    btoggleCredits.Dispose()

                                    ' When unattended, any failure returns without a message;
                                    ' LastTopUpValue is cleared only on a zero error code.
                                    If objToggleError.m_iErrorCode <> 0 Then
                                        If bUnattended = True Then
                                            Return
                                        Else
                                            SafeShowMsgBox("Failed To Correct From Toggle System", objToggleError.m_szError, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        End If
                                    Else
                                        objTransItem.LastTopUpValue = 0
                                    End If
                                Else
                                    ' No Toggle interface configured is treated like a failed
                                    ' reversal.
                                    If bUnattended = True Then
                                        Return
                                    Else
                                        SafeShowMsgBox("Failed To Correct From Toggle System", cUsrTxt.Txt("No Interface Configured"), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                    End If
                                End If
                            End If

                        Case cTransItem.eCreditType.eDidixVouchers
                            If objTransItem.TransactionRef.Length > 0 Then
                                ' The reference is expected as "GUID:serial", so "a1:77" gives
                                ' GUID "a1" and serial "77"; any other number of parts leaves both
                                ' empty.
                                Dim sSplit() As String = objTransItem.TransactionRef.Split(":"c)
                                Dim szFusionTransGUID As String = String.Empty
                                Dim szFusionSerialNo As String = String.Empty
                                If sSplit.Length = 2 Then
                                    szFusionTransGUID = sSplit(0)
                                    szFusionSerialNo = sSplit(1)
                                End If


                                Dim objFusion As cGiftCardRequests
                                objFusion = New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objThisEcr.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
                                Dim objDidixCredit As SoapApis.GiftCardReference.cPartnerReverseTransactionResult

                                ' The reversal is sent as a Didix partner transaction for the
                                ' item's TotalValue and the clerk who sold it.
                                objDidixCredit = objFusion.PartnerReverseTransaction(objTransItem.CardNoUsed, String.Empty, SoapApis.GiftCardReference.eNumPartnerType.Didix_Global, objTransItem.TotalValue, objTransItem.ClerkSoldItem, String.Empty, szFusionTransGUID, szFusionSerialNo)
                                ' Errors are only written into objKeyReturn, which this method
                                ' neither shows nor returns; a null result takes its text from
                                ' LastException. LastTopUpValue is never cleared in this branch.
                                If objDidixCredit IsNot Nothing Then
                                    If objDidixCredit.m_bError = True Then
                                        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objKeyReturn.szText = objDidixCredit.m_szError
                                        objKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Didix Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))

                                    End If
                                Else
                                    objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objKeyReturn.szText = objFusion.LastException
                                    objKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Didix Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))

                                End If

                                ' The request object is disposed on both the success and error
                                ' paths.
                                objFusion.Dispose()
                                objFusion = Nothing

                            End If
                    End Select
                End If


            Case cTransItem.eLineTypes.VoucherLine
                ' Only reward vouchers with a code are reversed with the web voucher system.
                If objTransItem.AdjustmentRewardType = cTransItem.enumAdjustmentRewardType.eReward AndAlso objTransItem.VoucherCodeUsed.Length > 0 Then
                    ReverseWebVoucher(objTrans, objTransItem, objCurrentClerk, bUnattended, objThisEcr)
                End If
            Case cTransItem.eLineTypes.Adjustment
                ' Adjustments reverse media adjustments first, then any reward voucher, then any
                ' loyalty points spent.
                ReverseMediaAdjustments(objTrans, objTransItem, objCurrentClerk, bUnattended, objThisEcr, objJournal, objKeyEventArgs, objRearForm, objSalesBroadcast, eCorrectMethod, objRearDisplay, objCCTVDevice)
                If objTransItem.AdjustmentRewardType = cTransItem.enumAdjustmentRewardType.eReward AndAlso objTransItem.VoucherCodeUsed.Length > 0 Then
                    ReverseWebVoucher(objTrans, objTransItem, objCurrentClerk, bUnattended, objThisEcr)
                End If

                If objTransItem.CardPointsUsed <> 0 Then
                    'Call proc to give customer back their points
                    Dim objLoyaltyInfo As cTransactionItems.cLoyaltyInfo = objTrans.GetLoyaltyInfo(objTransItem.CardNoUsed, False)
                    If objLoyaltyInfo IsNot Nothing AndAlso objLoyaltyInfo.CardNo.Length > 0 Then
                        ' Points spent are taken back off the local reward-used total, so 500 used
                        ' less an item's 200 leaves 300; the online refund is sent only when
                        ' LongData1 is above zero, as negative points dated with the ECR business
                        ' date.
                        objLoyaltyInfo.m_lRewardUsedPoints = objLoyaltyInfo.m_lRewardUsedPoints - objTransItem.CardPointsUsed
                        If objTransItem.LongData1 > 0 Then
                            Dim cLoyalty As cPosLinkLoyaltyRequests
                            cLoyalty = New cPosLinkLoyaltyRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                            cLoyalty.PosLinkUsePointsReward(objLoyaltyInfo.m_lCustomerNo, objLoyaltyInfo.CardNo, (objTransItem.CardPointsUsed * -1), 0, objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year, objLoyaltyInfo.m_bOffLine, False, objTransItem.LongData1)
                            cLoyalty.Dispose()
                            cLoyalty = Nothing
                        End If
                    End If
                End If
            Case cTransItem.eLineTypes.TransactionCodeLine
                ' Transaction code lines and barcode lines are both handled by
                ' HandleTransactionCodeCreation.
                HandleTransactionCodeCreation(objTrans, objJournal, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs, bUnattended)
            Case cTransItem.eLineTypes.TransactionBarcodeLine
                HandleTransactionCodeCreation(objTrans, objJournal, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs, bUnattended)
            Case cTransItem.eLineTypes.EagleEyeRewardLine
                ' Eagle Eye reward lines are reversed through their own proc; other line types
                ' need no follow-up here.
                ReverseEagleEyeReward(objTrans, objTransItem, objCurrentClerk, bUnattended, objThisEcr)
        End Select

    End Sub


End Class
End Namespace
