' Sells one PLU into the current transaction. SellPlu first rejects credit-type PLUs in wastage
' mode, shows any up-sell suggestions on the rear screen, and picks an existing journal line to
' attach the new item under. It then gathers card details, checks the track-spend and overall
' transaction limits, and adds the line through AddPLUToTransaction. After a successful add it
' resets the modifier, prefix and suffix and can deduct stock through DoDeductProc. GetLedgerRec
' lets the operator pick a ledger deposit from a dialog. The two loyalty helpers build the same
' cGetCardTypeResult that SellPlu reads card number, scheme, dates and top-up value from.
Imports EposDatabase
Imports EposDatabase.cTransItem.eCreditType
Imports EposComms.EventMonitor
Imports SoapApis.EposWebServices
Imports SoapApis.Loyalty
Imports EposDatabase.CCTV
Imports EposDatabase.cTransaction
Imports SoapApis.LedgerReference
Imports NWML

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Private Member Variables"

#End Region

    ''' <summary>
    ''' Returns a cSellPLUResult whose m_objTransItem is the added line, or Nothing when nothing was
    ''' added. m_bError and m_szError are set only for the wastage and transaction-limit refusals;
    ''' card lookup errors are reported by message box instead.
    ''' </summary>
    Private Function SellPlu(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, _
                        ByVal dQty As Double, ByRef objPluRec As EposDatabase.cPluRec, _
                        ByVal dPluPrice As Double, ByRef objMainPlu As EposDatabase.cTransItem, ByVal szKPMessage As String, ByVal bThisMainPluHasCondiments As Boolean, _
                        ByVal bCanBeErrorCorrected As Boolean, ByVal lSoldFromKeyboardNo As Long, ByVal bSoldFromGroupsKeyboard As Boolean, _
                        ByVal lUsePrintGroup As Long, ByVal lUpSoldFromPluNo As Long, ByVal dPluWeight As Double, ByVal iModifierNo As Integer, _
                        ByVal szAltDescription As String, ByVal bManualWeightEntry As Boolean, ByVal bIgnoreUpselling As Boolean, _
                        ByVal iPriceLevel As Integer, ByVal lSchemeNoUsed As Long, ByVal szPluPreFix As String, ByVal bCondimentsGrouped As Boolean, _
                        ByVal iQtyMultiPlyer As Integer, ByVal lSoldFromQuickServiceKeyboardNo As Long, ByVal bPriceWasOverride As Boolean, _
                        ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bAdHocCondiment As Boolean, _
                        ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal lEcrlocation As Long, ByVal lPreSalesDetID As Long, _
                        ByVal szDescription As String, ByVal objClerkSecurity As EposDatabase.cClerkSecurityRec, ByVal bWantItemAdjustmentCheck As Boolean, _
                        ByRef objFromKeyboard As CustomControl.KeyboardControl, ByVal eSource As EposDatabase.cTransItem.eAddSource, _
                        ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                        ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objThisEcr As EposDatabase.cECRRec, _
                        ByVal szPluSuffix As String, ByVal iSoldFromKeyboardPageNo As Integer, ByVal bDeductStock As Boolean, _
                        ByRef objKey As CustomControl.KeyboardControl.cButton _
                        ) As cSellPLUResult

        Dim objResult As New cSellPLUResult
        Dim dTotalToPay As Double
        Dim objCardResult As cGetCardTypeResult

        ' A transaction in wastage mode may still take ordinary PLUs. Only a PLU whose credit type
        ' is anything other than eCreditUnknown (top-ups, renewals and so on) is refused, and it
        ' is refused before any price, up-sell or card work is done.
        If Not objPluRec Is Nothing AndAlso Not objTrans Is Nothing AndAlso objTrans.WastageFlags.IsWastage AndAlso objPluRec.m_eCreditPluType <> EposDatabase.cTransItem.eCreditType.eCreditUnknown Then
            objResult.m_bError = True
            objResult.m_szError = "Cannot Sell In Wastage Mode"
            Return objResult  'Return To Caller
        End If

        ' The charged total comes from weight, quantity and unit price together. This same value
        ' is used for the track-spend check, the transaction limit and the add call below.
        dTotalToPay = NWML.cNWMLFunctions.CalcPriceToPay(dPluWeight, dQty, dPluPrice)

        Dim objPlu = objPluRec

        ' Up-selling runs only when a rear screen form exists and the caller has not asked to
        ' ignore it. It also needs the up-sell rule returned for this PLU to be allowed at the
        ' current time by the time-restriction table.
        If Not objRearForm Is Nothing Then
            Dim oUpSellRulesResult As GetUpSellListResult = Nothing
            If bIgnoreUpselling = False Then
                oUpSellRulesResult = cUpSellRulesDet.GetUpSellList(objPlu, objTrans)
            End If
            If Not oUpSellRulesResult Is Nothing Then
                If m_rstTimeRestrictions.IsAllowed(cTimeRestrictionsRec.eNumRestrictionTypes.eUpSellRule, oUpSellRulesResult.m_lRuleNo) = True Then
                    Dim oPlus As New cPluInfo
                    Dim szUpSellNotes As String = String.Empty
                    Dim szImage As String = String.Empty

                    If Not oUpSellRulesResult.m_arrPlus Is Nothing Then
                        ' The rear display settings cap how many items the rear form holds. The
                        ' form's previous up-sell list is cleared before new entries are added, so
                        ' suggestions from an earlier sale never linger.
                        Dim objSetting As EposDatabase.cGlobalSettings.cRearDisplaySettings = m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eRearDisplay)

                        objRearForm.MaxRearItems(objSetting.RearLCDItems)
                        objRearForm.ClearUpSellRecs()

                        For Each objUpSellPlu As EposDatabase.cPluRec In oUpSellRulesResult.m_arrPlus
                            ' Notes and image come from the PLU info cache when an entry exists.
                            ' They are reset to empty otherwise, so one PLU's notes or image are
                            ' never carried over to the next PLU in the loop.
                            Dim oPluInfoRec As cPluInfoRec = oPlus.FindCache(objUpSellPlu.m_lPluNo)
                            If Not oPluInfoRec Is Nothing Then
                                szUpSellNotes = oPluInfoRec.m_szPluNotes
                                szImage = oPluInfoRec.m_szPluImage
                            Else
                                szUpSellNotes = String.Empty
                                szImage = String.Empty
                            End If

                            ' Each suggested PLU is priced at the transaction's price level for a
                            ' quantity of 1. Suggestions priced at zero or below are left off the
                            ' rear screen.
                            Dim objGetPluValue As cGetPluValueResult = Me.GetPluValue(objTrans, objTrans.PriceLevel, objUpSellPlu, 1)
                            If objGetPluValue.m_dPrice > 0 Then
                                objRearForm.AddUpSellPlu(objUpSellPlu.m_lPluNo, szImage, objUpSellPlu.Description, CDbl(objGetPluValue.m_dPrice), szUpSellNotes)
                            End If
                        Next
                        objRearForm.DisplayUpSelling(oUpSellRulesResult.m_lRulesFound, oUpSellRulesResult.m_szRuleDesc, False, oUpSellRulesResult.m_iTitleFontSize, oUpSellRulesResult.m_iItemFontSize, oUpSellRulesResult.m_iMaxToShow, oUpSellRulesResult.m_iSecondsToShow)
                    End If
                End If
            End If
        End If

        ' Decides which existing journal line, if any, the new item is placed under. An active
        ' condiment session wins and uses its last journal key, as long as that key still exists
        ' in the transaction. Otherwise a journal line selected by the operator is used, but only
        ' for PLUs flagged to insert under the selection. An ad hoc condiment with a main PLU
        ' falls back to that main PLU's last condiment line.
        Dim szItemToAdjust As String = String.Empty
        If Not objTrans Is Nothing Then
            If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
                If Not objTrans.Item(objTrans.ActiveCondiment.LastJournalKey) Is Nothing Then
                    szItemToAdjust = objTrans.ActiveCondiment.LastJournalKey
                End If
            ElseIf Not m_szLastJournalSelectedKey Is Nothing Then
                If m_szLastJournalSelectedKey.Length > 0 Then
                    If Not objPlu Is Nothing Then
                        If objPlu.m_bItemInsertedUnderSelected Then
                            If Not objTrans.Item(m_szLastJournalSelectedKey) Is Nothing Then
                                szItemToAdjust = m_szLastJournalSelectedKey
                            End If
                        Else
                            If bAdHocCondiment AndAlso Not objMainPlu Is Nothing Then
                                szItemToAdjust = objTrans.LastCondiMentKey(objMainPlu)
                            End If
                        End If
                    End If
                    ' The selected journal key is cleared once it has been looked at, whether or
                    ' not it was used. A selection therefore affects only the next sale after it
                    ' was made.
                    m_szLastJournalSelectedKey = String.Empty
                Else
                    If bAdHocCondiment AndAlso Not objMainPlu Is Nothing Then
                        szItemToAdjust = objTrans.LastCondiMentKey(objMainPlu)
                    End If
                End If
            End If
        End If

        ' Card details are needed before adding. A top-up that arrives with a scheme number
        ' already chosen, for example from loyalty card entry, skips the card prompt and uses that
        ' scheme with an empty card number. Other PLUs go through GetPLUCardType.
        objCardResult = Nothing
        If Not objPluRec Is Nothing Then
            If objPluRec.m_eCreditPluType = EposDatabase.cTransItem.eCreditType.eTopup AndAlso lSchemeNoUsed > 0 Then
                'Coming from loyalty enter card no so already entered
                objCardResult = New cGetCardTypeResult
                objCardResult.m_bError = False
                objCardResult.m_lSchemeNo = lSchemeNoUsed
                objCardResult.m_szCardNo = String.Empty
                objCardResult.m_szError = String.Empty
            End If
            If objCardResult Is Nothing Then
                objCardResult = GetPLUCardType(objJournal, objTrans, objPluRec.m_eCreditPluType, dTotalToPay, dPluPrice, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr)
            End If
        Else
            ' With no PLU record there is nothing to look up. A blank, error-free card result is
            ' built so the add still goes ahead with empty card fields.
            objCardResult = New cGetCardTypeResult
            objCardResult.m_bError = False
            objCardResult.m_szCardNo = String.Empty
            objCardResult.m_szError = String.Empty
            objCardResult.m_szStringData1 = String.Empty
            objCardResult.m_szGuestName = String.Empty
        End If

        If objCardResult.m_bError = False Then
            Dim bOK As Boolean = True
            Dim objMaxTrackSpendLine As EposDatabase.cTransItem = Nothing
            If Not objTrans Is Nothing Then
                objMaxTrackSpendLine = objTrans.MaxTrackSpendLine
            End If
            ' The track-spend limit is checked only when the transaction has a line tracking a
            ' maximum spend. The new total, that line's value and the transaction total excluding
            ' pre-pay are passed in, and the check's m_bContinue decides whether the sale
            ' proceeds.
            If Not objMaxTrackSpendLine Is Nothing Then
                bOK = CheckTrackSpendLimit(objJournal, objMaxTrackSpendLine, objCurrentClerk, objKeyEventArgs, CDec(dTotalToPay), bUnattended, CDec(objMaxTrackSpendLine.TotalValue), CDec(objTrans.TotalToPayWithoutPrePay), objTrans).m_bContinue
            End If
            ' The running total including this item may not pass 99999999.99. For example, a
            ' transaction at 99999990.00 adding an item of 20.00 reaches 100000010.00, so the sale
            ' is refused with the limit message and nothing is added.
            If bOK = True AndAlso objTrans.TotalToPayWithoutPrePay + dTotalToPay > 99999999.99 Then
                bOK = False
                objResult.m_bError = True
                objResult.m_szError = "Transaction Limit Of 99999999.99 Will Be Exceeded"
            End If
            If bOK Then
                ' The computed total is kept before it may be zeroed. When the active condiment
                ' session sets the price from its condiments, the main item is added at zero, but
                ' the original total is still passed to AddPLUToTransaction as its own argument.
                Dim dPluWeight_Temp = dTotalToPay
                If objTrans.ActiveCondiment.SetPriceFromCondiments = True Then
                    dTotalToPay = 0
                End If

                ' Adding a PLU can change the transaction's PLU shift. Comparing the value before
                ' and after the add is the only trigger here for marking the keyboard for
                ' re-initialisation and refreshing it.
                Dim iPluShiftBefore = objTrans.PluShift

                objResult.m_objTransItem = AddPLUToTransaction(objTrans, objJournal, Me.CurrencySymbolFormatted, CInt(dQty), _
                                dPluPrice, objPluRec, dTotalToPay, _
                                objCurrentClerk, objThisEcr, szItemToAdjust, objMainPlu, _
                                szKPMessage, bThisMainPluHasCondiments, _
                                bCanBeErrorCorrected, objRearForm, iPriceLevel, objRearDisplay, _
                                objSalesBroadcast, lSoldFromKeyboardNo, bSoldFromGroupsKeyboard, lUsePrintGroup, lUpSoldFromPluNo, _
                                EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e48_DisableCardNoEntry), _
                                EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e115_AllPluToTransZeroPrice), objCardResult.m_szCardNo, _
                                objCardResult.m_lSchemeNo, dPluWeight, iModifierNo, objCCTVDevice, szAltDescription, bManualWeightEntry, m_objStatusBarBottom, szPluPreFix, bCondimentsGrouped, iQtyMultiPlyer, _
                                 lSoldFromQuickServiceKeyboardNo, bPriceWasOverride, _
                                 objCardResult.m_dtCardExpired, objCardResult.m_szStringData1, objCardResult.m_szGuestName, objKeyEventArgs.SecurityClerkOverride, bAdHocCondiment, szDescription, bUnattended, lEcrlocation, eSource, lPreSalesDetID, bWantItemAdjustmentCheck, String.Empty, _
                                 dPluWeight_Temp, objCardResult.m_dtCardIssued, objCardResult.m_bCardEnabled, _
                                 bWantItemAdjustmentCheck, szPluSuffix, iSoldFromKeyboardPageNo, 0, False)

                If Not objResult.m_objTransItem Is Nothing Then
                    ' In Visual Basic, comparing a Double with Nothing compares it with zero. The
                    ' card's last top-up value is therefore copied onto the new line only when it
                    ' is non-zero.
                    If objCardResult IsNot Nothing AndAlso objCardResult.m_dLastTopupValue <> Nothing Then
                        objResult.m_objTransItem.LastTopUpValue = objCardResult.m_dLastTopupValue
                    End If
                End If

                If iPluShiftBefore <> objTrans.PluShift Then
                    ReInitKeybaord = True
                    RefreshKeyboards(Nothing, objTrans)
                End If

                If Not objResult.m_objTransItem Is Nothing Then
                    'Reset Modifier To 1 If Needed
                    Dim bModifierReset As Boolean = objTrans.ResetModifier(objJournal)
                    objTrans.ResetPrefix(objJournal)
                    objTrans.ResetSuffix(objJournal)

                    If bModifierReset = True Then
                        Me.SetKeyboardDisplayPrice(m_objMainKeyboard, Me.ThisPriceLevel(objTrans, objThisEcr), objTrans.CurrentModifier.ModifierNo, objTrans, bUnattended)
                    End If

                    ' Stock is deducted only when the caller asks for it. It is also skipped
                    ' entirely when the add returned no line.
                    If bDeductStock = True Then
                        Me.DoDeductProc(objTrans, objThisEcr, objResult.m_objTransItem, objPlu, objFromKeyboard, "SellPLU", False, objKey)
                    End If

                    ' During a condiment session the edit key is moved to the main PLU's latest
                    ' condiment line. The next condiment sold then attaches after this one.
                    If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
                        objTrans.ActiveCondiment.EditLastJournalKey = objTrans.LastCondItemKey(objMainPlu)
                    End If

                End If

            End If
        Else

            ' A card error with no text, such as an operator cancelling a prompt, ends the sale
            ' silently. A message box is shown only when there is error text and the till is
            ' attended.
            If Not objCardResult.m_szError Is Nothing AndAlso objCardResult.m_szError.Length > 0 Then
                If bUnattended = False Then
                    SafeShowMsgBox("Error", objCardResult.m_szError, frmPopupBase.ePWDIconType.eStockNet, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            End If
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Converts a transaction line into a stock movement. Quantity is negated for error
    ''' corrections, so a correction puts back what the sale took out.
    ''' </summary>
    Private Sub DoDeductProc(ByVal objTrans As EposDatabase.cTransaction, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objTransItem As EposDatabase.cTransItem, ByVal objSellPlu As EposDatabase.cPluRec, ByVal objFromKeyboard As CustomControl.KeyboardControl, ByVal szCallingProc As String, ByVal bErrorCorrect As Boolean, ByRef objKey As CustomControl.KeyboardControl.cButton)
        ' The negative-stock option is passed to DeductPluStock twice, once inverted and once as
        ' is. Both arguments come from this single global flag.
        Dim bAllowNegStock As Boolean = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.e200_AllowNegativeStockWhenMakingPLUs)

        If Not objTransItem Is Nothing Then
            Dim dQty = objTransItem.Quantity
            ' PLUs set to count down by stock quantity use the line's stock quantity instead of
            ' its sold quantity. For example, a line of 2 with a stock quantity of 12 deducts 12
            ' instead of 2.
            If Not objSellPlu Is Nothing AndAlso objSellPlu.m_bStockCountDownUseStockQty = True Then
                dQty = objTransItem.StockQuantity
            End If

            If bErrorCorrect = True Then
                Me.DeductPluStock(objTrans, objTransItem, dQty * -1, Not bAllowNegStock, szCallingProc, objFromKeyboard, objThisEcr, bAllowNegStock, bErrorCorrect)
            Else
                Me.DeductPluStock(objTrans, objTransItem, dQty, Not bAllowNegStock, szCallingProc, objFromKeyboard, objThisEcr, bAllowNegStock, bErrorCorrect)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the ledger deposit chosen by the operator, or Nothing when unattended, when no
    ''' ledgers are listed, or when the dialog is not closed with OK. The refund state of the
    ''' transaction is passed to the selection form so it opens in refund mode for refund
    ''' transactions.
    ''' </summary>
    Private Function GetLedgerRec(ByVal arrRet As SoapApis.LedgerReference.cLedgerDepositListRec(), ByVal dPluPrice As Decimal, ByRef objService As cPosLinkLedgerDepositRequests, ByVal bShowPrintButton As Boolean, ByVal objTrans As EposDatabase.cTransaction, ByVal bUnattended As Boolean) As SoapApis.LedgerReference.cLedgerDepositListRec
        Dim bRefund As Boolean = False
        If Not objTrans Is Nothing Then
            bRefund = objTrans.RefundFlags.IsRefund
        End If
        Dim objRet As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

        If bUnattended = False Then

            ' The form is opened in make-payment mode for the PLU price and the till's business
            ' date.
            Dim frmSelect As New frmStockNetSelectLedgerDeposit(CDbl(dPluPrice), frmStockNetSelectLedgerDeposit.enumMode.eMakePayment, mainModule.gblOptions.cThisECR.BusinessDate.Day, mainModule.gblOptions.cThisECR.BusinessDate.Month, mainModule.gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.ePrintCurrent, bRefund)
            ' The form size is scaled to the working area. It is then widened to end 60 pixels
            ' short of the working area width whenever it would otherwise leave more than that.
            ' For example, with a 1024-wide area and a scaled width of 800, the gap is 224, so the
            ' width becomes 964. A scaled width of 980 leaves a gap of 44 and is kept.
            Dim sizScaledForm As Size = EposDatabase.cUtilities.ScaleDimensions(frmSelect.Size, WorkingArea(), 0)

            If WorkingArea().Width - sizScaledForm.Width > 60 Then
                sizScaledForm.Width = WorkingArea().Width - 60
            End If
            frmSelect.Size = sizScaledForm

            ' InitList returning 0 means no rows were loaded. The operator is told, and the dialog
            ' is never shown.
            If frmSelect.InitList(arrRet) = 0 Then
                SafeShowMsgBox("Ledger Settlement", "No Ledgers Available For Settlement", frmPopupBase.ePWDIconType.eStockNet, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            Else
                frmSelect.BringToFront()
                frmSelect.ShowDialog(m_ObjBaseForm)
                If frmSelect.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    objRet = frmSelect.SelectedItem
                End If
            End If

            ' The form is disposed on every attended path, including the empty-list path where it
            ' was never shown.
            frmSelect.Dispose()
            frmSelect = Nothing

        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Builds card details for a loyalty top-up from the loyalty card already on the transaction.
    ''' If there is none, it first asks for loyalty details. This needs an operator, so unattended
    ''' calls fail with a message.
    ''' </summary>
    Private Function GetStockLinkLoyaltyTopUp_CardType(ByVal bUnattended As Boolean, ByVal objTrans As EposDatabase.cTransaction, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal dPluPrice As Double, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objJournal As CustomControl.CustomJournal) As cGetCardTypeResult
        Dim objResult As New cGetCardTypeResult

        If bUnattended = False Then
            'First Get The Loyalty Details
            Dim objEnterLoyalty As cEnterLoyaltyDetailsResult
            ' Loyalty entry is prompted only when the transaction has no loyalty card number yet.
            ' Otherwise a successful entry result is made up so that the existing card is used.
            If objTrans.LoyaltyCardNo.Length = 0 Then
                objEnterLoyalty = EnterStockLinkLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eDefault)
            Else
                objEnterLoyalty = New cEnterLoyaltyDetailsResult
                objEnterLoyalty.m_bError = False
                objEnterLoyalty.m_szText = String.Empty
            End If

            If objEnterLoyalty.m_bError = False Then
                ' Card number and scheme are taken from the transaction's last loyalty line, not
                ' from the entry result. If no such line exists, the result is error-free but has
                ' an empty card number and no scheme.
                Dim objLastLoyaltyLine As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard()
                If Not objLastLoyaltyLine Is Nothing Then
                    objResult.m_szCardNo = objLastLoyaltyLine.CardNo
                    objResult.m_lSchemeNo = objLastLoyaltyLine.m_lSchemeNo
                End If
            Else
                ' A failed or cancelled loyalty entry sets the error flag with no text. SellPlu
                ' therefore stops the sale without showing a message.
                objResult.m_bError = True
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = "Not Allowed Unattended"
        End If
        Return objResult
    End Function


    ''' <summary>
    ''' Renews a loyalty card for the PLU price. The flow is: ask for the card number, refuse cards
    ''' already renewed in this transaction, call the loyalty service to preview the renewal, and
    ''' ask the operator to confirm. Only after confirmation is the service called again, and the
    ''' card's dates and enabled state are returned for the new line.
    ''' </summary>
    Private Function GetRenewLoyaltyCard_CardType(ByVal bUnattended As Boolean, ByVal objTrans As EposDatabase.cTransaction, _
                                                  ByVal objThisEcr As EposDatabase.cECRRec, ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                                  ByVal dPluPrice As Double, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                  ByRef objRearForm As CustomControl.frmRearScreen, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                                  ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice, _
                                                  ByVal objJournal As CustomControl.CustomJournal) As cGetCardTypeResult
        Dim objResult As New cGetCardTypeResult

        If bUnattended = False Then
            'First Get The Card No
            Dim szEntry As String = cUsrTxt.Txt("Enter Card Number")
            ' The prompt gains an " OffLine" suffix only when a loyalty comms status exists and
            ' reports comms not OK.
            If mainModule.gblOptions.objLoyaltyCommsStatus IsNot Nothing AndAlso mainModule.gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
                szEntry = szEntry & " OffLine"
            End If
            objResult.m_szCardNo = String.Empty
            objResult.m_bManualCardEntry = False
            Dim oEntryForm As New frmEntry(szEntry, cMagCardConfig.eNumCardTypes.eLoyalty, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.e120_HideLoyaltyNumberOnScreen), String.Empty)
            oEntryForm.InitWithBkSpace()
            oEntryForm.ShowDialog(m_ObjBaseForm)
            If oEntryForm.DialogResult = Windows.Forms.DialogResult.OK Then
                objResult.m_szCardNo = oEntryForm.ReturnString
                ' Manual entry is recorded only when a non-empty number was typed rather than
                ' swiped.
                If objResult.m_szCardNo.Length > 0 AndAlso oEntryForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eManualEntry Then
                    objResult.m_bManualCardEntry = True
                End If
            Else
                objResult.m_szCardNo = String.Empty
            End If
            oEntryForm.Dispose()
            oEntryForm = Nothing

            ' An empty card number, including a cancelled entry, ends with an error flag and no
            ' text, so SellPlu stops silently.
            If objResult.m_szCardNo.Length > 0 Then
                'Check The Card No Is Not Already Used For Renewal In The Same Transaction
                Dim arrPaymentLineItems As ArrayList
                ' Only PLU lines that have not been error corrected are searched. A card on a
                ' corrected renewal line may therefore be renewed again. The card number
                ' comparison ignores case.
                arrPaymentLineItems = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.ePLU)
                For Each objTransItem As EposDatabase.cTransItem In arrPaymentLineItems
                    If objTransItem.CreditType = EposDatabase.cTransItem.eCreditType.eLoyaltyRenewal AndAlso objTransItem.CardNoUsed.ToLower() = objResult.m_szCardNo.ToLower() Then
                        objResult.m_bError = True
                        objResult.m_szError = "Card Number Already Associated With Renewal"
                        Exit For
                    End If
                Next
                If Not objResult.m_bError Then
                    Dim objService As New cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)
                    Dim objRenewCard As SoapApis.Loyalty.RenewLoyaltyCardResult
                    ' The first service call differs from the confirmed call only in its seventh
                    ' argument. Its result supplies the scheme number, customer name, expiry and
                    ' new renewal date shown to the operator.
                    objRenewCard = objService.RenewLoyaltyCard(objCurrentClerk.ClerkID, objResult.m_szCardNo, dPluPrice, objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year, True, True, True)
                    If Not objRenewCard Is Nothing Then
                        If Not objRenewCard.m_bError Then
                            'Ask The User If They Are sure
                            Dim lSchemeNo As Long = objRenewCard.m_lSchemeNo
                            ' The name and renewal date are assembled from the service result for
                            ' the confirmation text.
                            Dim szName As String = cUtilities.MakeName(0, objRenewCard.m_objCardRec.m_CustomerDetails.m_szTitle, objRenewCard.m_objCardRec.m_CustomerDetails.m_szForename, objRenewCard.m_objCardRec.m_CustomerDetails.m_szSurname)
                            Dim dtRenewDate As Date = cUtilities.MakeDate(objRenewCard.m_iRenewDay, objRenewCard.m_iRenewMonth, objRenewCard.m_iRenewYear)
                            Dim szMsg As String = "Renew Loyalty Card For " & szName & vbNewLine

                            If Not objRenewCard.m_objCardRec.m_SchemeDetails Is Nothing AndAlso Not objRenewCard.m_objCardRec.m_SchemeDetails.m_szDescription Is Nothing AndAlso objRenewCard.m_objCardRec.m_SchemeDetails.m_szDescription.Length > 0 Then
                                szMsg &= "Scheme " & EposDatabase.cUtilities.StringtoString(objRenewCard.m_objCardRec.m_SchemeDetails.m_szDescription) & vbNewLine
                            End If

                            ' The expiry line is included only when the expiry year is later than
                            ' 1900. Dates at or before 1900 are left out of the message.
                            If objRenewCard.m_objCardRec.m_dtDateExpired.Year > 1900 Then
                                szMsg &= "Expiry Date " & EposDatabase.cUtilities.FormatDate(objRenewCard.m_objCardRec.m_dtDateExpired) & vbNewLine
                            End If
                            szMsg &= "New Renewal Date " & EposDatabase.cUtilities.FormatDate(dtRenewDate)
                            Dim eButton As frmPopupBase.eButtonSelected
                            If bUnattended = False Then
                                ' The confirmation defaults to Cancel. Any answer other than OK
                                ' sets the error flag without text.
                                eButton = SafeShowMsgBox("Renew Card " & objResult.m_szCardNo, szMsg, frmPopupBase.ePWDIconType.eStockNet, "OK", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                            Else
                                eButton = frmPopupBase.eButtonSelected.eButton1
                            End If
                            If eButton = frmPopupBase.eButtonSelected.eButton1 Then
                                ' Only this second call's result supplies the returned expiry,
                                ' issue date and enabled flag. The scheme number comes from the
                                ' first call.
                                objRenewCard = objService.RenewLoyaltyCard(objCurrentClerk.ClerkID, objResult.m_szCardNo, dPluPrice, objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year, False, True, True)
                                If Not objRenewCard Is Nothing Then
                                    If Not objRenewCard.m_bError Then
                                        'Ok Renewal Has Been Done And Return All Details To Continue Transaction
                                        objResult.m_lSchemeNo = lSchemeNo
                                        objResult.m_dtCardExpired = objRenewCard.m_objCardRec.m_dtDateExpired
                                        objResult.m_dtCardIssued = objRenewCard.m_objCardRec.m_dtDateIssued
                                        objResult.m_bCardEnabled = objRenewCard.m_objCardRec.m_bEnabled
                                        ' A non-zero last top-up value is what makes SellPlu copy
                                        ' it onto the new line.
                                        objResult.m_dLastTopupValue = 1
                                        ' Loyalty details for the renewed card are entered into
                                        ' the transaction with the confirmation never shown. This
                                        ' links the card to the sale without a second prompt.
                                        EnterStockLinkLoyaltyDetails(objJournal, objTrans, objResult.m_szCardNo, -1, False, False, objCurrentClerk, True, objKeyEventArgs, objRearForm, False, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eNeverShow)
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szError = objRenewCard.m_szError
                                    End If
                                Else
                                    ' When the service returns nothing, its last exception text
                                    ' becomes the error shown by SellPlu.
                                    objResult.m_bError = True
                                    objResult.m_szError = objService.LastException
                                End If
                            Else
                                objResult.m_bError = True
                            End If
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = objRenewCard.m_szError
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = objService.LastException
                    End If
                    ' The service object is disposed after both calls. This happens on every path
                    ' that created it.
                    objService.Dispose()
                    objService = Nothing
                End If
            Else
                objResult.m_bError = True
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = "Not Allowed Unattended"
        End If

        Return objResult
    End Function

End Class
