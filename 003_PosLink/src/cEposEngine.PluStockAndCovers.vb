' Resolves the card or account that a credit-type PLU applies to, deducts PLU stock through
' background count-down threads, obtains another clerk's security override and records covers on
' the current transaction. GetPLUCardType routes each credit type to an inline prompt or to a
' helper such as GetPLULedgerSettlement_CardType, and it always returns a cGetCardTypeResult whose
' m_bError tells the caller whether to go on. DeductPluStock starts a cDeductThread for each sold,
' refunded or wasted line. DeductThread_OnComplete applies that thread's outcome to the keyboard
' and the stock API once the thread reports back. EnterCovers_Function calls ClerkSecurityOverride
' when a covers count above the configured maximum needs another clerk's authority. Most steps
' take a bUnattended flag; when it is set, dialogs are skipped and the step either fails or stores
' its message in the result instead.
Imports CustomControl
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Picks the ledger deposit record that a ledger-settlement PLU settles, and the amount to
    ''' settle. dTotalVal is ByRef: it may arrive as 0 and be filled by a value prompt, and it is
    ''' capped to the ledger's available balance, so the caller sees the amount actually settled. On
    ''' success m_lSchemeNo holds the ledger reference and m_szStringData1 holds the record as text;
    ''' any failure leaves m_bError True.
    ''' </summary>
    Private Function GetPLULedgerSettlement_CardType(ByVal dPluPrice As Double, _
                                                     ByRef dTotalVal As Double, _
                                                     ByVal objTrans As EposDatabase.cTransaction, _
                                                     ByVal bUnattended As Boolean) As cGetCardTypeResult
        ' Stays Nothing unless a ledger is chosen, which the check after selection relies on.
        Dim objRecord As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

        ' The request object is built from the terminal, company and location codes, web service
        ' credentials, licence, version and proxy details, and it is disposed at the end of the
        ' method.
        Dim oPLServer As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                           cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                                                           gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As SoapApis.LedgerReference.cGetLedgerDepositListResult = Nothing
        Dim objCardResult As New cGetCardTypeResult
        Dim bAllowManualLedgerEntry As Boolean = False
        ' Starts at 0 on every call, so when manual entry is allowed the customer prompt below is
        ' always shown.
        Dim lManualLedgerCustNo As Long = 0

        ' The flag chooses between listing the ledgers of one keyed-in customer and listing all
        ' ledgers.
        bAllowManualLedgerEntry = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EposLedgerSettlementManualEtry)

        If bAllowManualLedgerEntry Then
            If lManualLedgerCustNo < 1 Then
                ' Numeric prompt with no decimal point and up to 18 characters; OK returns the
                ' customer number through ReturnLong.
                Dim frmPrompt As New frmEntry("Enter Customer No.", cMagCardConfig.eNumCardTypes.eNumericNoDot, 18, False, False, String.Empty)
                frmPrompt.ShowDialog(m_ObjBaseForm)
                If frmPrompt.DialogResult = DialogResult.OK Then
                    lManualLedgerCustNo = frmPrompt.ReturnLong
                Else
                    ' Cancelling the customer prompt sends no request, so objResult stays Nothing.
                    objCardResult.m_bError = True
                    objCardResult.m_szError = String.Empty
                End If
                frmPrompt.Dispose()
                frmPrompt = Nothing
            End If

            ' A customer number of 0 or less, for example an OK with nothing keyed, also sends no
            ' request.
            If objCardResult.m_bError = False Then
                If lManualLedgerCustNo > 0 Then
                    ' Both list calls pass the current day, month, year, hour and minute and ask
                    ' for ListWithBalance mode; the debit and credit totals read further down come
                    ' from these records.
                    objResult = oPLServer.GetLedgerDepositListByCustomer(lManualLedgerCustNo, Date.Now.Day, Date.Now.Month, _
                                                                         Date.Now.Year, Date.Now.Hour, Date.Now.Minute, SoapApis.LedgerReference.enumLedgerDepositListMode.ListWithBalance)
                Else
                    objCardResult.m_bError = True
                    objCardResult.m_szError = String.Empty
                End If
            End If
        Else
            objResult = oPLServer.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, _
                                                       SoapApis.LedgerReference.enumLedgerDepositListMode.ListWithBalance)
        End If
        ' The result fields are reset here, before the server response decides the outcome. When
        ' no request was sent, objResult is still Nothing and the branch below marks the error.
        objCardResult.m_szCardNo = String.Empty
        objCardResult.m_lSchemeNo = 0
        objCardResult.m_bError = False
        objCardResult.m_szError = String.Empty

        ' A Nothing result covers both a failed call and no call at all. When attended, the reason
        ' is shown in a message box; when unattended, it is copied to m_szError for the caller.
        ' LastException text, when present, is used instead of the generic no-ledgers message.
        If objResult Is Nothing Then
            If bUnattended = False Then

                If oPLServer.LastException.Length > 0 Then
                    SafeShowMsgBox("Failed To Communicate To Server", oPLServer.LastException, 30, cUsrTxt.Txt("OK"), _
                                   String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                Else
                    SafeShowMsgBox("Ledger Settlement", "No Ledgers Available For Settlement", 30, cUsrTxt.Txt("OK"), _
                                   String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            Else
                If oPLServer.LastException.Length > 0 Then
                    objCardResult.m_szError = oPLServer.LastException
                Else
                    objCardResult.m_szError = "No Ledgers Available For Settlement"
                End If
            End If
            objCardResult.m_bError = True
        ElseIf objResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.eOK Then

            Dim bAllowAutoLedgerSelectionIfOneEntry As Boolean = True

            ' With manual entry, a one-record list is used as is, without calling GetLedgerRec,
            ' while a Nothing list or a list of several records goes through GetLedgerRec. Without
            ' manual entry, every list goes through GetLedgerRec, which also receives the PLU
            ' price as a Decimal and the auto-select flag.
            If bAllowManualLedgerEntry Then
                If objResult.m_arrRecords Is Nothing Then
                    objRecord = GetLedgerRec(objResult.m_arrRecords, CDec(dPluPrice), oPLServer, bAllowAutoLedgerSelectionIfOneEntry, objTrans, bUnattended)
                ElseIf objResult.m_arrRecords.Length = 1 Then
                    objRecord = objResult.m_arrRecords(0)
                Else
                    objRecord = GetLedgerRec(objResult.m_arrRecords, CDec(dPluPrice), oPLServer, bAllowAutoLedgerSelectionIfOneEntry, objTrans, bUnattended)
                End If
            Else
                objRecord = GetLedgerRec(objResult.m_arrRecords, CDec(dPluPrice), oPLServer, bAllowAutoLedgerSelectionIfOneEntry, objTrans, bUnattended)
            End If

            ' If no ledger is chosen, the method ends with an error and no value prompt.
            If objRecord Is Nothing = False Then

                ' A zero dTotalVal is treated as no amount given, so an attended till asks for
                ' one; Cancel, or an entry of 0 or less, is an error. An unattended call cannot
                ' ask, so it fails.
                If dTotalVal = 0 Then
                    If Not bUnattended Then
                        Dim frmPrompt2 As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumeric, 10, False, False, String.Empty)
                        ' The value prompt takes two decimal places and at most 6 characters.
                        frmPrompt2.DecimalPlaces = 2
                        frmPrompt2.MaxEntryLength = 6
                        frmPrompt2.ShowDialog(m_ObjBaseForm)
                        If frmPrompt2.DialogResult = DialogResult.OK Then
                            dTotalVal = frmPrompt2.ReturnValue
                            If dTotalVal <= 0 Then
                                objCardResult.m_bError = True
                            End If
                        Else
                            objCardResult.m_bError = True
                        End If
                        frmPrompt2.Dispose()
                        frmPrompt2 = Nothing
                    Else
                        objCardResult.m_bError = True
                    End If
                End If

                If objCardResult.m_bError = False Then
                    ' The available balance is debits minus credits, rounded to 2 places. Example:
                    ' debits of 120.50 and credits of 100.00 give 20.50, so a requested 25.00 is
                    ' cut to 20.50 while a requested 15.00 stays 15.00.
                    Dim dAvailableBalance As Double = Math.Round(objRecord.m_dTotalDebits - objRecord.m_dTotalCredits, 2)


                    ' Capping can only lower the value. If debits equal credits, the balance is 0
                    ' and dTotalVal becomes 0.0. If credits exceed debits by 5.00, dTotalVal
                    ' becomes -5.00. Both cases fail the check below.
                    If dAvailableBalance < dTotalVal Then
                        dTotalVal = dAvailableBalance
                    End If
                    ' After capping, an exact zero or a negative available balance means the ledger
                    ' has nothing left to settle.
                    If dTotalVal = 0.0 OrElse dAvailableBalance < 0.0 Then
                        If Not bUnattended Then
                            SafeShowMsgBox("Ledger Balance", "No Balance Available", 30, cUsrTxt.Txt("OK"), _
                                           String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        End If
                        objCardResult.m_bError = True
                    Else
                        ' The chosen record's m_lRef becomes the scheme number, and the whole
                        ' record is passed back as text through m_szStringData1.
                        objCardResult.m_lSchemeNo = objRecord.m_lRef
                        objCardResult.m_szStringData1 = LedgerDepositListRec_ToString(objRecord)
                    End If
                End If
            Else
                objCardResult.m_bError = True
            End If
        Else
            ' The server answered with a status other than eOK. Its m_szMessage is shown only when
            ' attended; unattended callers get only m_bError.
            If Not bUnattended Then
                SafeShowMsgBox("Server Error", objResult.m_szMessage, 30, cUsrTxt.Txt("OK"), _
                               String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
            objCardResult.m_bError = True
        End If
        ' Disposed on every path that reaches the end, whether or not a request was sent.
        oPLServer.Dispose()
        oPLServer = Nothing

        Return objCardResult
    End Function
    ''' <summary>
    ''' Resolves the card, account or scheme that a credit-type PLU applies to, according to
    ''' eCreditType. dTotalVal is ByRef and can be changed by the deposit and ledger cases. Credit
    ''' types with no Case here return the defaults set below, with m_bError False.
    ''' </summary>
    Private Function GetPLUCardType(ByRef objJournal As CustomJournal, ByRef objTrans As EposDatabase.cTransaction, _
                                    ByVal eCreditType As EposDatabase.cTransItem.eCreditType, ByRef dTotalVal As Double, _
                                    ByVal dPluPrice As Double, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                    ByRef objRearForm As CustomControl.frmRearScreen, _
                                    ByVal bUnattended As Boolean, ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal objCCTVDevice As EposDatabase.cCCTVDevice, ByVal objThisEcr As EposDatabase.cECRRec) As cGetCardTypeResult

        ' These defaults serve the cases that fill the result in place. Cases that assign a
        ' helper's result replace this object and its defaults entirely.
        Dim objCardResult As New cGetCardTypeResult

        objCardResult.m_szCardNo = String.Empty
        objCardResult.m_lSchemeNo = 0
        objCardResult.m_bError = False
        objCardResult.m_szError = String.Empty
        objCardResult.m_szEmail = String.Empty
        objCardResult.m_szStringData1 = String.Empty
        objCardResult.m_dLastTopupValue = 0.0
        objCardResult.m_dBalance = 0

        Select Case eCreditType

            ' Uses the last loyalty card recorded on the transaction. With no transaction or no
            ' loyalty card, the card number stays empty and no error is raised.
            Case EposDatabase.cTransItem.eCreditType.eLoyaltyReward
                ' Get Last Loyalty Card Number Used
                If objTrans Is Nothing = False Then
                    Dim objLoyaltyInfo As EposDatabase.cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard()
                    If objLoyaltyInfo Is Nothing = False Then
                        objCardResult.m_szCardNo = objLoyaltyInfo.CardNo
                        objCardResult.m_lSchemeNo = objLoyaltyInfo.m_lSchemeNo
                    End If
                End If

            Case EposDatabase.cTransItem.eCreditType.eGiftCertCashable
                ' Refunds are limited to the account balance that the deposit lookup reports.
                ' Example: with a balance of 15.00 and a refund of 20.00, an attended operator can
                ' accept a 15.00 refund, which rewrites dTotalVal, or cancel with an error; an
                ' unattended call always errors.
                objCardResult = GetPLUDepositRecieved_CardType(dPluPrice, dTotalVal, objCurrentClerk, objTrans)
                If objCardResult.m_bError = False Then

                    If objCardResult.m_bRefund Then
                        If dTotalVal > CDbl(objCardResult.m_dBalance) Then
                            If Not bUnattended Then

                                ' Button 1 is the refund-the-balance choice and button 2 is
                                ' Cancel; any result other than button 1 refuses the refund.
                                If SafeShowMsgBox("Deposit Refund", "You Can Not Refund More Than " & FormatVal(CDbl(objCardResult.m_dBalance)) & " For This Account", 30, "Refund " & FormatVal(CDbl(objCardResult.m_dBalance)), _
                                  "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                                    dTotalVal = CDbl(objCardResult.m_dBalance)
                                Else
                                    objCardResult.m_bError = True
                                    objCardResult.m_szError = "Refund Exceed Value On Account"
                                End If
                            Else
                                objCardResult.m_bError = True
                                objCardResult.m_szError = "Refund Exceed Value On Account"
                            End If
                        End If
                    End If
                End If

            Case EposDatabase.cTransItem.eCreditType.eLedgerSettlement
                ' Ledger settlement receives dTotalVal ByRef, so the value prompted or capped
                ' there reaches the caller.
                objCardResult = GetPLULedgerSettlement_CardType(dPluPrice, dTotalVal, objTrans, bUnattended)

            Case EposDatabase.cTransItem.eCreditType.eStockLinkLoyalty
                ' Alphanumeric swipe prompt; on OK, the swiped string and the loyalty scheme
                ' number reported by the form are kept.
                Dim frmPrompt As New frmEntry(cUsrTxt.Txt("Swipe Card"), cMagCardConfig.eNumCardTypes.eAlphaNumericNoSpace, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlagKeyPadSpecials), String.Empty)
                Dim bAbort As Boolean = False

                frmPrompt.ShowDialog(m_ObjBaseForm)

                If frmPrompt.DialogResult = DialogResult.OK Then
                    objCardResult.m_szCardNo = frmPrompt.ReturnString
                    objCardResult.m_lSchemeNo = frmPrompt.LoyaltySchemeNo
                End If

                ' m_szCardNo starts as String.Empty, so a cancelled prompt and an empty swipe both
                ' end here as an error.
                If objCardResult.m_szCardNo.Length = 0 Then
                    bAbort = True
                End If
                frmPrompt.Dispose()
                frmPrompt = Nothing

                If bAbort Then
                    objCardResult.m_bError = True
                End If

            Case EposDatabase.cTransItem.eCreditType.eGivexGiftCard
                Dim bIsSysNameGiftCard As Boolean = False
                ' The Givex gift card and the non-cashable gift certificate use the same Givex
                ' number prompt; when the flag comes back True, the card is refused with an error.
                objCardResult = PromptForGivexNumber(bIsSysNameGiftCard, True, bUnattended, False)
                If bIsSysNameGiftCard Then
                    ' dont accept in pos use givex pin settlement
                    objCardResult.m_bError = True
                End If

            Case EposDatabase.cTransItem.eCreditType.ePromotion
                ' Promotion, top-up card and gift card share one helper, and eCreditType is passed
                ' on to it.
                objCardResult = GetPLUGiftCard_CardType(objTrans, eCreditType, objCurrentClerk, bUnattended, dPluPrice)
            Case EposDatabase.cTransItem.eCreditType.eTopupCard
                objCardResult = GetPLUGiftCard_CardType(objTrans, eCreditType, objCurrentClerk, bUnattended, dPluPrice)

            Case EposDatabase.cTransItem.eCreditType.eGiftCertNonCashable
                Dim bIsSysNameGiftCard As Boolean = False
                objCardResult = PromptForGivexNumber(bIsSysNameGiftCard, True, bUnattended, False)
                If bIsSysNameGiftCard Then
                    ' dont accept in pos use givex pin settlement
                    objCardResult.m_bError = True
                End If

            Case EposDatabase.cTransItem.eCreditType.ePosLinkCashless
                ' The PosLink cashless lookup gets the credit type and current clerk but not the
                ' PLU price.
                objCardResult = GetPosLinkCashless_CardType(objTrans, eCreditType, objCurrentClerk, bUnattended)
            Case EposDatabase.cTransItem.eCreditType.eGiftCard
                objCardResult = GetPLUGiftCard_CardType(objTrans, eCreditType, objCurrentClerk, bUnattended, dPluPrice)

            Case EposDatabase.cTransItem.eCreditType.eStockLinkLoyaltyTopup
                ' The loyalty top-up and promotional loyalty card cases also get the journal,
                ' displays, broadcast, CCTV device and key event arguments, which the other
                ' helpers do not receive.
                objCardResult = GetStockLinkLoyaltyTopUp_CardType(bUnattended, objTrans, objThisEcr, objCurrentClerk, dPluPrice, objKeyEventArgs, objRearForm, objSalesBroadcast, objRearDisplay, objCCTVDevice, objJournal)

            Case EposDatabase.cTransItem.eCreditType.ePromotioonalLoyaltyCard
                objCardResult = GetRenewLoyaltyCard_CardType(bUnattended, objTrans, objThisEcr, objCurrentClerk, dPluPrice, objKeyEventArgs, objRearForm, objSalesBroadcast, objRearDisplay, objCCTVDevice, objJournal)

        End Select

        Return objCardResult
    End Function


    ''' <summary>
    ''' Deducts dQty of a transaction line from PLU or count-down group stock by starting a
    ''' cDeductThread; the thread's outcome arrives later in DeductThread_OnComplete. A start result
    ''' that asks for the item to be disabled is applied here, straight after the start call.
    ''' </summary>
    Private Sub DeductPluStock(ByVal objTrans As EposDatabase.cTransaction, _
                               ByVal objTransItem As EposDatabase.cTransItem, _
                               ByVal dQty As Double, _
                               ByVal bCallAPI As Boolean, _
                               ByVal szCallingModule As String, _
                               ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                               ByVal objThisEcr As EposDatabase.cECRRec, _
                               ByVal bAdvancedSystem As Boolean, _
                               ByVal bErrorCorrect As Boolean)

        ' Nothing happens for a missing line, an Offset of 0 or less, a zero quantity or a line
        ' that is not in the normal sales mode.
        If objTransItem Is Nothing = False _
        AndAlso objTransItem.Offset > 0 _
        AndAlso dQty <> 0.0 _
        AndAlso objTransItem.LineSalesMode = EposDatabase.cTransItem.eLineSalesMode.eSalesModeNormal Then

            Dim eType As EposDatabase.cPluStockRec.eNumCountDownType
            Dim lOffset As Long

            ' A count-down group takes priority over the item's own PLU. Example: CountDownGroup 7
            ' with Offset 120 counts down group 7, while CountDownGroup 0 counts down PLU 120. In
            ' both cases the item's Offset is still given to the thread as its last constructor
            ' argument.
            If objTransItem.CountDownGroup > 0 Then
                eType = EposDatabase.cPluStockRec.eNumCountDownType.eGroupCountDown
                lOffset = objTransItem.CountDownGroup
            Else
                eType = EposDatabase.cPluStockRec.eNumCountDownType.ePluCountDown
                lOffset = objTransItem.Offset
            End If

            Select Case objTransItem.LineSalesType

                ' Sold or refunded lines go through StartProcess, using the countdown,
                ' negative-stock and API feature flags as they are read at this moment.
                Case EposDatabase.cTransItem.eLineSaleType.eLineSoldOrRefunded

                    Dim bCallAPIOnStockLevel As Boolean
                    bCallAPIOnStockLevel = True

                    Dim dSendQty As Double = dQty

                    Dim objThread As New cDeductThread(eType, lOffset, dSendQty, Date.Now, gblOptions.szAppPath, objTransItem.Offset)
                    ' The handler is attached before the thread is started, so an early completion
                    ' is not missed; DeductThread_OnComplete detaches it again.
                    AddHandler objThread.OnComplete, AddressOf DeductThread_OnComplete

                    Dim oStartStock As cDeductThread.StartResult = objThread.StartProcess(objThisEcr, _
                                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AlowLessCountDownLevelOldAPI), _
                                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowNewCountDownPluFeature), _
                                                                                          False, dSendQty, szCallingModule, _
                                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EnableNegitiveStockLevels), _
                                                                                          True, bAdvancedSystem, False, bCallAPIOnStockLevel, 0.0, cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None, bErrorCorrect, _
                                                                                          CustomControl.KeyboardControl.eItemChange.None)

                    ' m_dStockQty from the start result is passed along with the disable request.
                    If oStartStock.m_bDisableItem = True Then
                        EnableDisableItemProc(eType, lOffset, EngineEnums.EnumPluSelectMode.DisableItem, True, "DeductPLUStock", cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None, oStartStock.m_dStockQty)
                    End If

                ' Wastage uses the reason selected on the transaction's wastage flags, or 0 when
                ' there is none, and calls StartWastage instead of StartProcess. Other line sale
                ' types deduct nothing.
                Case EposDatabase.cTransItem.eLineSaleType.eLineWastage
                    Dim lWastageReason As Long = 0
                    If objTrans Is Nothing = False Then
                        If objTrans.WastageFlags Is Nothing = False Then
                            lWastageReason = objTrans.WastageFlags.m_lSelectedReason
                        End If
                    End If


                    Dim objThread As New cDeductThread(eType, lOffset, dQty, Date.Now, gblOptions.szAppPath, objTransItem.Offset)
                    AddHandler objThread.OnComplete, AddressOf DeductThread_OnComplete

                    Dim oStartWaste As cDeductThread.StartResult = objThread.StartWastage(objThisEcr, _
                                               cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AlowLessCountDownLevelOldAPI), _
                                               cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowNewCountDownPluFeature), _
                                               False, dQty, szCallingModule, _
                                               cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EnableNegitiveStockLevels), _
                                               True, bAdvancedSystem, False, True, lWastageReason, cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None, bErrorCorrect)

                    If oStartWaste.m_bDisableItem = True Then
                        EnableDisableItemProc(eType, lOffset, EngineEnums.EnumPluSelectMode.DisableItem, True, "DeductPLUStock", cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None, oStartWaste.m_dStockQty)
                    End If

            End Select
        End If
    End Sub
    ''' <summary>
    ''' Applies a finished deduction: it refreshes keyboard stock quantities, notifies the stock
    ''' API, and enables or disables the keyboard item as the event arguments request.
    ''' </summary>
    Private Sub DeductThread_OnComplete(ByVal sender As Object, ByVal e As cDeductThread.DeductEventArgs)
        Dim oDeductThread As cDeductThread = CType(sender, cDeductThread)
        ' Detached first, so later raises from this thread object no longer call this handler and
        ' its event list no longer references this engine.
        RemoveHandler oDeductThread.OnComplete, AddressOf DeductThread_OnComplete

        Try

            If e Is Nothing = False Then
                If e.m_StockRec Is Nothing = False Then

                    ' Only stock records with PLU countdown enabled are acted on; other records
                    ' are just logged with their type and offset.
                    If e.m_StockRec.m_bEnablePluCountdown = True Then
                        ' The keyboard stock quantities are refreshed unless the event asks to
                        ' skip that update.
                        If e.m_bIgnoreKeyboardUpdate = False Then
                            SetKeyboardStockQtys(gblOptions.szAppPath, EposDatabase.cLog.eLogType.KeyboardStockQtys, e.m_StockRec, True)
                        End If

                        ' A Disabled state sends the offset in CallStockAPI's second list and an
                        ' Enabled state sends it in the first, each with the record's current
                        ' countdown quantity; any other state sends nothing.
                        Select Case e.m_eSetAPIState

                            Case cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Disabled
                                Dim oOffSets As New ArrayList
                                oOffSets.Add(e.m_StockRec.m_lOffset)
                                CallStockAPI(Nothing, oOffSets, False, True, e.m_StockRec.PluCountDownQty)

                            Case cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Enabled
                                Dim oOffSets As New ArrayList
                                oOffSets.Add(e.m_StockRec.m_lOffset)
                                CallStockAPI(oOffSets, Nothing, False, True, e.m_StockRec.PluCountDownQty)

                        End Select

                        ' The calling module is prefixed with DeductPLUStock. so the item change
                        ' can be traced to this path; eItemChange.None leaves the keyboard as it
                        ' is.
                        Select Case e.m_eKeyboardChange

                            Case CustomControl.KeyboardControl.eItemChange.Enabled
                                EnableDisableItemProc(e.m_StockRec.m_eType, _
                                                      e.m_StockRec.m_lOffset, _
                                                      EngineEnums.EnumPluSelectMode.EnableItem, _
                                                      e.m_bCallAPI, "DeductPLUStock." & e.m_szCallingModule, _
                                                      e.m_eSetAPIState, _
                                                      e.m_StockRec.PluCountDownQty)

                            Case CustomControl.KeyboardControl.eItemChange.Disabled
                                EnableDisableItemProc(e.m_StockRec.m_eType, _
                                                      e.m_StockRec.m_lOffset, _
                                                      EngineEnums.EnumPluSelectMode.DisableItem, _
                                                      e.m_bCallAPI, "DeductPLUStock." & e.m_szCallingModule, _
                                                      e.m_eSetAPIState, _
                                                      e.m_StockRec.PluCountDownQty)

                            Case CustomControl.KeyboardControl.eItemChange.None

                        End Select
                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.DeductPLUStock, "Not Enable CountDown For Type: " & e.m_StockRec.m_eType & " Offset: " & e.m_StockRec.m_lOffset)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions go to DoAssert instead of back to the code that raised the event.
            DoAssert(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks another clerk to authorise an action the current clerk may not perform. Success is
    ''' signalled by m_objClerkSecurity being set, together with m_lClerkUsed and ClerkDescription;
    ''' an empty result means the request was denied, cancelled or made unattended.
    ''' </summary>
    Private Function ClerkSecurityOverride(ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                 ByVal szDialogPrompt As String, _
                                 ByVal bUnattended As Boolean, ByRef objTrans As EposDatabase.cTransaction, Optional ByVal bShowPreWarningDialog As Boolean = False) As cClerkSecurityOverrideResult

        Dim objResult As New cClerkSecurityOverrideResult
        ' When called from a thread other than the UI thread, the method re-invokes itself on the
        ' base form's thread with the same arguments so its dialogs run there. If Invoke throws,
        ' DoAssert is called and an empty result is returned.
        If Me.InvokeRequired Then

            Dim objDelegateTaxRef As New DelegateClerkSecurityOverride(AddressOf ClerkSecurityOverride)

            Try
                objResult = CType(m_ObjBaseForm.Invoke(objDelegateTaxRef, New Object() {objCurrentClerk, szDialogPrompt, bUnattended, objTrans, bShowPreWarningDialog}), cClerkSecurityOverrideResult)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        ElseIf Not bUnattended Then

            ' Unattended calls reach none of this and get an empty result.
            Dim bShowClerkPopups As Boolean = True

            ' With the pre-warning, the prompt is first shown as an error with OK and Clerk
            ' Override buttons. OK ends without an override; any other answer goes on to the clerk
            ' entry.
            If bShowPreWarningDialog Then

                If Not bUnattended Then
                    If SafeShowMsgBox("Clerk Error", szDialogPrompt, 30, "OK", "Clerk Override", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton1 Then
                        bShowClerkPopups = False

                    End If
                Else
                    bShowClerkPopups = False
                End If
            End If

            If bShowClerkPopups Then
                Dim frmEntry As New frmClerkOverideEntry
                Dim objClerk As EposDatabase.cClerkRec
                Dim objClerkSecurityCache As New EposDatabase.cClerkSecurity

                ' After a pre-warning, the entry form asks only for a clerk code because the
                ' reason has already been shown; otherwise the reason itself becomes the form's
                ' message.
                If bShowPreWarningDialog Then
                    frmEntry.MessageText = cUsrTxt.Txt("Enter Clerk Code")
                Else
                    frmEntry.MessageText = cUsrTxt.Txt(szDialogPrompt)
                End If

                frmEntry.Title = cUsrTxt.Txt("Security Error")
                ' The entry form closes itself after the configured dialog timeout.
                frmEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                frmEntry.ShowDialog(m_ObjBaseForm)
                If frmEntry.DialogResult = DialogResult.OK Then
                    objClerk = frmEntry.ClerkEntered
                    If objClerk Is Nothing = False Then

                        ' A disabled clerk, a clerk whose training flag differs from the current
                        ' clerk's, or a security level with no cached record each leave the result
                        ' empty and show their own message. With no current clerk, the training
                        ' check is skipped.
                        If objClerk.ClerkDisabled = False Then

                            Dim bIsTrainingClerk As Boolean = True

                            If objCurrentClerk Is Nothing = False Then
                                If objClerk.TrainingClerk <> objCurrentClerk.TrainingClerk Then
                                    bIsTrainingClerk = False
                                End If
                            End If

                            If bIsTrainingClerk = False Then
                                If Not bUnattended Then
                                    SafeShowMsgBox("Error", cUsrTxt.Txt("Incompatible Clerk Type"), 30, _
                                    cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                End If
                            Else


                                ' Security is looked up by the overriding clerk's level on this
                                ' terminal, not by the current clerk's level.
                                objResult.m_objClerkSecurity = objClerkSecurityCache.FindCache(objClerk.SecurityLevel(gblOptions.cThisECR))

                                If objResult.m_objClerkSecurity Is Nothing = False Then

                                    objResult.m_lClerkUsed = objClerk.ClerkID
                                    objResult.ClerkDescription = objClerk.Description

                                    ' Each accepted override is journaled with the overriding
                                    ' clerk's description and ID, against the current clerk and
                                    ' transaction.
                                    EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Clerk Override: " & objClerk.Description, _
                                                                 EposDatabase.cTransaction.eManualJournalTypes.eOverrideClerk, _
                                                                 gblOptions.cThisECR, objCurrentClerk, objTrans, False, 0, _
                                                                 0, m_objPosError, GetCurrentSession, objClerk.ClerkID)
                                Else
                                    If Not bUnattended Then
                                        SafeShowMsgBox("Error", cUsrTxt.Txt("No Clerk Security"), 30, _
                                                       cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                    End If
                                End If
                            End If
                        Else
                            If Not bUnattended Then
                                SafeShowMsgBox("Error", cUsrTxt.Txt("Clerk Disabled"), 30, _
                                             cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    End If
                End If
                frmEntry.Dispose()
                frmEntry = Nothing
            End If
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Handles the covers key: it takes a count from the keypad or a prompt, optionally confirms
    ''' it, enforces the configured maximum with a manager override, then adds the covers to the
    ''' transaction. Unattended calls always return ResultError without changing anything.
    ''' </summary>
    Public Function EnterCovers_Function(ByRef objJournal As CustomControl.CustomJournal _
                                              , ByRef objTrans As EposDatabase.cTransaction _
                                              , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                              , ByRef objRearForm As CustomControl.frmRearScreen _
                                              , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                              , ByVal bUnattended As Boolean _
                                              , ByVal szKeyPadValue As String _
                                              , ByRef objRearDisplay As EposDatabase.cRearDisplay _
                                              , ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                              , ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                              ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim lCoversEntered As Integer = 0
        Dim objFunctionReturn As New KEYRETURN_STRUCT
        Dim bAbort As Boolean = False
        Dim bMaxCoversExceeded As Boolean = False
        Dim objCurrentSecurity As EposDatabase.cClerkSecurityRec = Nothing
        Dim objSecurityCache As New EposDatabase.cClerkSecurity

        ' The return starts as ResultOK with empty text; each error path sets iRetCode to
        ' ResultError and bResetFunctionBarPage to False.
        objFunctionReturn.szText = String.Empty
        objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

        If objCurrentClerk Is Nothing = False Then
            ' The current clerk's security record is read once, before the loop, and decides
            ' whether a manager override needs another clerk.
            objCurrentSecurity = objSecurityCache.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If

        If bUnattended = False Then
            ' A keypad value is used as the first count; a 0 here, or any later reset to 0, brings
            ' up the covers prompt on the next pass.
            lCoversEntered = cUtilities.StringToInt(szKeyPadValue)
            Dim bExitLoop As Boolean = False

            ' Each pass clears bAbort and bMaxCoversExceeded and the loop repeats until a branch
            ' sets bExitLoop. An OK with 0 covers passes no check and loops back to the prompt.
            While bExitLoop = False

                bAbort = False
                bMaxCoversExceeded = False

                If lCoversEntered = 0 Then
                    ' Numeric prompt of up to 4 characters; Cancel aborts the whole function.
                    Dim frmItemNo As New frmEntry(cUsrTxt.Txt("Enter Covers"), cMagCardConfig.eNumCardTypes.eNumeric, 4, False, False, String.Empty)
                    frmItemNo.ShowDialog(m_ObjBaseForm)
                    If frmItemNo.DialogResult = DialogResult.Cancel Then
                        lCoversEntered = 0
                        bAbort = True
                        bExitLoop = True
                    Else
                        ' CInt rounds a fractional entry to the nearest whole number, sending
                        ' halves to the even neighbour.
                        lCoversEntered = CInt(frmItemNo.ReturnValue)
                    End If
                    frmItemNo.Dispose()
                    frmItemNo = Nothing
                End If

                If bAbort = False Then

                    If lCoversEntered > 0 Then

                        Dim eButtonSelected As frmPopupBase.eButtonSelected

                        ' With confirmation on, button 1 (Cancel) aborts with ResultError, button
                        ' 2 (OK) accepts the count, and button 3 resets the count to 0 so the loop
                        ' prompts again. Any other result leaves the count in place and moves on
                        ' to the maximum check.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ConfirmCoversEntry) Then
                            eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Confirm Covers"), cUsrTxt.Txt("You Have Entered #1 Covers", {lCoversEntered}), 30, _
                                                      cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("OK"), cUsrTxt.Txt("Re-Enter Covers"), String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            Select Case eButtonSelected
                                Case frmPopupBase.eButtonSelected.eButton1
                                    bExitLoop = True
                                    bAbort = True
                                    lCoversEntered = 0
                                    objFunctionReturn.bResetFunctionBarPage = False
                                    objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                Case frmPopupBase.eButtonSelected.eButton2
                                    bExitLoop = True
                                    bMaxCoversExceeded = False
                                Case frmPopupBase.eButtonSelected.eButton3
                                    lCoversEntered = 0
                                    bExitLoop = False
                            End Select
                        End If

                        If lCoversEntered > 0 Then
                            ' A maximum of 0 or less means no limit. The limit applies only when
                            ' the count is strictly above it: with a maximum of 20, a count of 20
                            ' passes and a count of 25 enters the loop below.
                            If cGlobalOptions.GetOption.m_iMaxCovers > 0 Then
                                If lCoversEntered > cGlobalOptions.GetOption.m_iMaxCovers Then
                                    ' Runs at least once, because the count is above the maximum
                                    ' here. Cancel aborts, Re-Enter Covers zeroes the count and
                                    ' leaves the Do loop so the outer loop prompts again, and
                                    ' Manager Override checks authority. Any other result leaves
                                    ' the count unchanged and repeats the message.
                                    Do While lCoversEntered >= cGlobalOptions.GetOption.m_iMaxCovers
                                        bMaxCoversExceeded = True
                                        Dim bSecurityOverride As Boolean = False
                                        Dim objSecurityOverride As cClerkSecurityOverrideResult = Nothing
                                        ' The message shows the configured maximum in place of #1.
                                        eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Covers Error"), cUsrTxt.Txt("Covers Limited To #1", {cGlobalOptions.GetOption.m_iMaxCovers}), 30, _
                                                                   cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Re-Enter Covers"), cUsrTxt.Txt("Manager Override"), String.Empty, frmPopupBase.eButtonSelected.eButton1)

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then ' Cancel
                                            lCoversEntered = 0
                                            bExitLoop = True
                                            bAbort = True
                                        End If

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then ' Prompt Again
                                            bExitLoop = False
                                            lCoversEntered = 0
                                            Exit Do
                                        End If

                                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton3 Then ' Manager Override
                                            ' The current clerk's own m_bAllowMaxQtyCoversOverride
                                            ' is tried first; ClerkSecurityOverride is asked only
                                            ' when that is False or there is no security record.
                                            If objCurrentSecurity Is Nothing = False Then
                                                bSecurityOverride = objCurrentSecurity.m_bAllowMaxQtyCoversOverride
                                            End If

                                            If bSecurityOverride = False Then
                                                objSecurityOverride = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Override Max Covers"), bUnattended, objTrans, False)

                                                If objSecurityOverride.m_objClerkSecurity Is Nothing = False Then
                                                    bSecurityOverride = objSecurityOverride.m_objClerkSecurity.m_bAllowMaxQtyCoversOverride
                                                    If bSecurityOverride Then
                                                        ' The overriding clerk's ID is stored on the key
                                                        ' event arguments and is later passed to both
                                                        ' AddCovers and CalcOnCoversAdjustments.
                                                        objKeyEventArgs.SecurityClerkOverride = objSecurityOverride.m_lClerkUsed
                                                    End If
                                                End If

                                                ' When the override is denied, the text is set to
                                                ' Access Denied and bAbort ends the function with
                                                ' ResultError.
                                                If bSecurityOverride = False Then
                                                    objFunctionReturn.szText = cUsrTxt.Txt("Access Denied")
                                                    bExitLoop = True
                                                    bMaxCoversExceeded = True
                                                    bAbort = True
                                                End If
                                            End If

                                            ' When the override is granted, the count above the
                                            ' maximum is accepted as entered.
                                            If bSecurityOverride Then
                                                bExitLoop = True
                                                bMaxCoversExceeded = False
                                                bAbort = False
                                            End If
                                        End If
                                        If bExitLoop Then
                                            Exit Do
                                        End If
                                    Loop
                                Else
                                    bExitLoop = True
                                End If
                            Else
                                bExitLoop = True
                            End If
                        End If
                    End If
                End If

                If bExitLoop Then
                    Exit While
                End If
            End While

            ' Covers are added only when nothing has aborted, no limit is left unresolved, and a
            ' transaction exists for which IsNoneSaleTypeExEngineer is False. When that property
            ' is True, ResultOK comes back with nothing added and bCoversEntered left unset.
            If bAbort = False Then
                If bMaxCoversExceeded = False Then
                    If objTrans Is Nothing = False Then
                        If objTrans.IsNoneSaleTypeExEngineer = False Then

                            objFunctionReturn.bCoversEntered = True
                            objTrans.AddCovers(objJournal, lCoversEntered, objCurrentClerk, gblOptions.cThisECR, _
                                                               CurrencySymbolFormatted, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm, bUnattended)

                            ' Covers-based adjustments are recalculated only when the
                            ' transaction's covers total, read through Covers(False), is non-zero
                            ' after the covers are added.
                            If objTrans.Covers(False) <> 0 Then
                                objTrans.CalcOnCoversAdjustments(gblOptions.szAppPath, EposDatabase.cLog.eLogType.General, objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, bUnattended, gblOptions.cThisECR.EcrLocation)
                            End If
                        End If
                    Else
                        ' With no transaction, the function returns ResultError with the
                        ' no-transaction text.
                        objFunctionReturn.bResetFunctionBarPage = False
                        objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objFunctionReturn.szText = cUsrTxt.NoTransaction
                    End If
                Else
                    objFunctionReturn.bResetFunctionBarPage = False
                    objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                objFunctionReturn.bResetFunctionBarPage = False
                objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else
            '   (Unattened)
            objFunctionReturn.bResetFunctionBarPage = False
            objFunctionReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

        Return objFunctionReturn
    End Function

End Class
