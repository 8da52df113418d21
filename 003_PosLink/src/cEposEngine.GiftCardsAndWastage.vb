' Handles several till function keys inside the engine: topping up a gift card through one of
' three card providers, switching wastage mode on or off for the current transaction, recording a
' drawer float, and redirecting KP or KV output. Each function reads its settings from a
' function-flags object built from the cFunctionsRec, prompts the operator with modal dialogs
' owned by m_ObjBaseForm, and returns a KEYRETURN_STRUCT to the engine. A failure sets iRetCode to
' ResultError and usually clears bResetFunctionBarPage; a message is added where the code supplies
' one. Gift card and wastage results are written back onto the shared cTransaction and its flag
' objects, while the float is saved to report totals rows for the terminal and the clerk.
Imports EposDatabase
Imports CustomControl
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Functions"


    ''' <summary>
    ''' Gets a value first, then a card number, then sends the credit to the provider chosen by the
    ''' flags' gift card type (Toggle, StockLink or Commerce One). Any cancelled or empty prompt
    ''' sets bCancel, which skips every later stage and ends in the plain ResultError at the bottom.
    ''' Training transactions skip the provider calls, so no card is touched and no line is added.
    ''' </summary>
    Private Function AddGiftCard_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, _
                               ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                ByRef objRearform As frmRearScreen, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT

        ' The Commerce One usage string and source are passed as they stand into
        ' cComoRequests.CreditGiftCard. They only change from their defaults when an original
        ' transaction item is present.
        Dim eComoSource As EposDatabase.cTransItem.eComoIdentifier
        Dim objret As New KEYRETURN_STRUCT
        objret = New KEYRETURN_STRUCT

        ' The flags object exposes a preset value (m_dValue), the provider type (m_eGiftCardType)
        ' and per-function switches such as eDiscountFromOtherPayment. Later stages use all three.
        Dim objFlags As New EposDatabase.FunctionFlags.cAddGiftCard(objRec)
        Dim bCancel As Boolean = False
        Dim dValue As Double = 0
        Dim szCardNo As String = String.Empty
        Dim lReason As Long = 0
        Dim szosCardNoUsage As String = String.Empty
        ' A preset value above zero is used without prompting. For example, m_dValue = 10 gives
        ' dValue = 10 straight away, while 0 or a negative value opens the value entry form.
        If objFlags.m_dValue <= 0 Then
            ' Value-only entry with a 10-character limit. DecimalPlaces = 2 lets the operator key
            ' amounts such as 25.50.
            Dim objfrmEntry As frmEntry = New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumValueOnly, 10, False, False, String.Empty)
            objfrmEntry.DecimalPlaces = 2
            objfrmEntry.ShowDialog(m_ObjBaseForm)
            If (objfrmEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                dValue = objfrmEntry.ReturnValue
            Else
                bCancel = True
            End If
            ' The form is disposed whether the dialog returned OK or was cancelled.
            objfrmEntry.Dispose()
            objfrmEntry = Nothing
        Else
            dValue = objFlags.m_dValue
        End If

        If bCancel = False Then
            ' Guards against an OK with a zero or negative amount. Setting bCancel here routes the
            ' function to the final error branch, which keeps ResultError but leaves this message
            ' in place.
            If dValue <= 0 Then
                objret.bResetFunctionBarPage = False
                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                objret.szText = cUsrTxt.Txt("No Value Entered")
                bCancel = True
            End If
        End If

        If (bCancel = False) Then

            ' The only difference between the three card-number prompts is the card type the entry
            ' form accepts: mag account for Toggle, gift card only for Commerce One, and manual
            ' card only for StockLink and any other type.
            Select Case objFlags.m_eGiftCardType
                Case EposDatabase.FunctionFlags.cAddGiftCard.eGiftCardType.eToggle
                    Dim objfrmEntry As frmEntry = New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Number"), cMagCardConfig.eNumCardTypes.eNumMagAccount, 0, False, False, String.Empty)
                    ' When the option flag is set, the keypad shows a swipe prompt built from the
                    ' configured gift card description.
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowToggleGiftCardCaption) = True Then
                        objfrmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                    End If
                    objfrmEntry.ShowDialog(m_ObjBaseForm)
                    If (objfrmEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                        szCardNo = objfrmEntry.ReturnString
                    End If
                    ' ReturnString is read only on OK, so a cancelled dialog leaves szCardNo empty
                    ' and cancels in the same way as a blank entry.
                    If szCardNo.Length = 0 Then
                        bCancel = True
                    End If
                    objfrmEntry.Dispose()
                    objfrmEntry = Nothing

                Case EposDatabase.FunctionFlags.cAddGiftCard.eGiftCardType.eCommerceOne
                    Dim cOriginalTransRef As EposDatabase.cTransItem = Nothing

                    ' If an original transaction item is present, its card usage and source are
                    ' reused and no card number is prompted for. Otherwise the operator is asked
                    ' to enter or swipe the card.
                    If Not cOriginalTransRef Is Nothing Then
                        szosCardNoUsage = cOriginalTransRef.CardNoUsed
                        eComoSource = cOriginalTransRef.ComoSource
                    Else
                        Dim objfrmEntry As frmEntry = New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Number"), cMagCardConfig.eNumCardTypes.eNumGiftCardOnly, 0, False, False, String.Empty)
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowToggleGiftCardCaption) = True Then
                            objfrmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If
                        objfrmEntry.ShowDialog(m_ObjBaseForm)
                        If (objfrmEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                            szCardNo = objfrmEntry.ReturnString
                        End If
                        If szCardNo.Length = 0 Then
                            bCancel = True
                        End If
                        objfrmEntry.Dispose()
                        objfrmEntry = Nothing
                    End If

                Case Else
                    ' This branch also serves StockLink, so StockLink cards are captured through
                    ' manual card entry only.
                    Dim objfrmEntry As frmEntry = New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Number"), cMagCardConfig.eNumCardTypes.eNumManualCardOnly, 0, False, False, String.Empty)
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowToggleGiftCardCaption) = True Then
                        objfrmEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                    End If
                    objfrmEntry.ShowDialog(m_ObjBaseForm)
                    If (objfrmEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                        szCardNo = objfrmEntry.ReturnString
                    End If
                    If szCardNo.Length = 0 Then
                        bCancel = True
                    End If
                    objfrmEntry.Dispose()
                    objfrmEntry = Nothing
            End Select

        End If


        If bCancel = False Then
            ' With no transaction, both flags stay False. The card is then treated as a normal,
            ' non-training credit.
            Dim bIsRefund As Boolean = False
            Dim bIsTraining As Boolean = False

            If objTrans Is Nothing = False Then
                bIsRefund = (objTrans.RefundFlags.IsRefund)
                bIsTraining = objTrans.TrainingTrack
            End If

            Dim objGCResult As cGiftCardRequests.cGiftCardCreditDebitResult
            ' In training mode a successful result with a zero balance is built locally, and none
            ' of the provider branches run. The function then returns with objret still holding
            ' its initial values, so no card is credited and no sale line is added.
            If bIsTraining = True Then
                objGCResult = New cGiftCardRequests.cGiftCardCreditDebitResult
                objGCResult.m_dNewBalance = 0
                objGCResult.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eNOError
                objGCResult.m_szError = String.Empty
            Else

                Select Case objFlags.m_eGiftCardType

                    Case EposDatabase.FunctionFlags.cAddGiftCard.eGiftCardType.eToggle

                        Dim objInterfaceOptions As cInterfaces.cToggleInterface
                        ' Toggle connection details (URL, credentials, merchant reference,
                        ' timeout, unit) are loaded from the interface configuration under the
                        ' application path. They are then passed into the request object together
                        ' with the company and location codes.
                        objInterfaceOptions = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eToggle, gblOptions.szAppPath)
                        With objInterfaceOptions
                            Dim objToggle As New cToggleRequests(gblOptions.cThisECR, gblOptions.szAppPath, .URL, .UserName, .Password, .MerchantRef, .TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, .UnitID, gblOptions.szVersionString)
                            Dim ToggleResult As cToggleRequests.cGiftCardCreditDebitResult
                            ' Credit is the default. A refund transaction flips the request to a
                            ' debit, so refunding a card top-up takes the value back off the card.
                            Dim TransType As cToggleRequests.eTransactionType = cToggleRequests.eTransactionType.eCredit
                            If objTrans Is Nothing = False Then
                                If objTrans.RefundFlags.IsRefund = True Then
                                    TransType = cToggleRequests.eTransactionType.eDebit
                                End If
                            End If
                            ToggleResult = objToggle.DebitGiftCard(szCardNo, dValue, TransType)
                            ' Any non-zero Toggle error code becomes a ResultError. The provider's
                            ' error text is shown under a title that carries the masked card
                            ' number, and no sale line is added.
                            If ToggleResult.m_iErrorCode <> 0 Then
                                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objret.szText = ToggleResult.m_szError
                                objret.szMsgBoxTitleText = cUsrTxt.Txt("Toggle Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                            Else
                                Dim objgcitem As cTransItem
                                ' On success a Toggle gift card sale line is added to the
                                ' transaction. It is then stamped with the provider's transaction
                                ' reference, its message, the topped-up value and the card balance
                                ' the provider returned.
                                objgcitem = objTrans.AddGiftCardSale(objJournal, CurrencySymbolFormatted, dValue, objCurrentClerk, gblOptions.cThisECR, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szCardNo, lReason, String.Empty, cTransItem.eCardType.eToggle)
                                objgcitem.TransactionRef = ToggleResult.m_szLastOriginator_txn_ref
                                objgcitem.StringData1 = ToggleResult.m_szMessage
                                objgcitem.LastTopUpValue = dValue
                                objgcitem.CardBalance = ToggleResult.m_dBalance
                            End If
                            ' The Toggle request object is disposed on both the success and the
                            ' error path.
                            objToggle.Dispose()
                            objToggle = Nothing
                        End With

                    Case EposDatabase.FunctionFlags.cAddGiftCard.eGiftCardType.StockLink

                        ' GetGiftCardReason sets bCancel by reference when no reason is chosen. In
                        ' that case the StockLink service is never contacted.
                        lReason = GetGiftCardReason(bCancel)

                        If bCancel Then
                            objret.bResetFunctionBarPage = False
                            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Else

                            ' The StockLink client is built from the global web service settings,
                            ' the loyalty service URL and timeout, the terminal number and the
                            ' proxy details.
                            Dim objStockLink As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                      cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                      cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR.EcrNo, _
                                                                      cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
                            Dim objGetDetailsResult As cGiftCardRequests.cGetGiftCardDetailsResult
                            ' A Nothing result means the call itself failed, and the client's
                            ' LastException text is shown. A result with an error code of eError
                            ' is a service-side failure reported in m_szError.
                            objGetDetailsResult = objStockLink.GetGiftCardDetails(szCardNo)
                            If objGetDetailsResult Is Nothing Then
                                bCancel = True
                                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objret.szText = objStockLink.LastException
                                objret.szMsgBoxTitleText = cUsrTxt.Txt("StockLink Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                            Else

                                If objGetDetailsResult.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eError Then
                                    bCancel = True
                                    objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objret.szText = objGetDetailsResult.m_szError
                                    objret.szMsgBoxTitleText = cUsrTxt.Txt("StockLink Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                                Else

                                    ' An expiry year of 1900 or earlier is treated as no expiry,
                                    ' so the date check is skipped. A card with an expiry date
                                    ' earlier than now is rejected.
                                    If objGetDetailsResult.m_dtExpireDate.Year > 1900 Then
                                        If Date.Now > objGetDetailsResult.m_dtExpireDate Then
                                            bCancel = True
                                            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objret.szText = cUsrTxt.Txt("Card Expired On: #1", New String() {cUtilities.FormatDateString(objGetDetailsResult.m_dtExpireDate, False, "/")})
                                            objret.szMsgBoxTitleText = cUsrTxt.Txt("StockLink Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                                        End If
                                    End If

                                    ' On refunds the card must already exist. A card-not-found
                                    ' result is rejected here rather than crediting a new card.
                                    If objTrans.RefundFlags.IsRefund Then
                                        If objGetDetailsResult.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eCardNotFound Then
                                            bCancel = True
                                            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objret.szText = cUsrTxt.Txt("Card does not Exist")
                                            objret.szMsgBoxTitleText = cUsrTxt.Txt("StockLink Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                                        Else

                                            Dim aryRefundLines As ArrayList
                                            ' The refundable amount is the card balance plus the
                                            ' TotalValue of every StockLink line for this card
                                            ' already in the transaction. For example, a balance
                                            ' of 20.00 and one line worth 5.00 allow up to 25.00,
                                            ' so refunding 30.00 fails and 25.00 passes.
                                            aryRefundLines = objTrans.GetGiftCardsLines(szCardNo, cTransItem.eCardType.StockLink)
                                            Dim dAvailableRefund As Decimal = objGetDetailsResult.m_dBalance
                                            For Each objItem As EposDatabase.cTransItem In aryRefundLines
                                                dAvailableRefund = dAvailableRefund + objItem.TotalValue
                                            Next

                                            If dValue > dAvailableRefund Then
                                                bCancel = True
                                                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objret.szText = cUsrTxt.Txt("Insufficient Card Balance to Refund")
                                                objret.szMsgBoxTitleText = cUsrTxt.Txt("StockLink Error Card: #1", New String() {cUtilities.MaskCard(szCardNo)})
                                            End If
                                        End If
                                    End If

                                End If

                                ' The card is only sold or credited while the return code is still
                                ' ResultOK. Each failed check above sets ResultError, which skips
                                ' this whole block.
                                If objret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                    ' With eDiscountFromOtherPayment set, only a StockLink gift
                                    ' card sale line (carrying the reason code) is added to the
                                    ' transaction, and the service is not credited here. Without
                                    ' it, the card is credited directly through the web service.
                                    If objFlags.GetFlag(EposDatabase.FunctionFlags.cAddGiftCard.Flags.eDiscountFromOtherPayment) = True Then
                                        objTrans.AddGiftCardSale(objJournal, CurrencySymbolFormatted, dValue, objCurrentClerk, gblOptions.cThisECR, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szCardNo, lReason, String.Empty, cTransItem.eCardType.StockLink)
                                    Else

                                        ' The credit passes the reason code, the clerk ID and the
                                        ' refund flag, so the service can tell a refund from a
                                        ' top-up.
                                        objGCResult = objStockLink.CreditGiftCard(szCardNo, dValue, lReason, 0, objCurrentClerk.ClerkID, bIsRefund)


                                        ' An error code of 0 counts as success. Any other code
                                        ' becomes a ResultError showing the service's error text.
                                        Select Case objGCResult.m_eErrorCode
                                            Case 0
                                                objret.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                            Case Else
                                                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objret.szText = objGCResult.m_szError
                                        End Select

                                        ' On success the OK result is flagged to show its text, so
                                        ' the operator sees a confirmation such as "Credit 10.00
                                        ' Successful" under the gift card description.
                                        If bCancel = False Then
                                            If objret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                                objret.bShowTextIfOKResult = True
                                                objret.szMsgBoxTitleText = cGlobalOptions.GetOption.GiftCardDescription
                                                objret.szText = cUsrTxt.Txt("Credit") & " " & FormatVal(dValue) & " " & cUsrTxt.Txt("Successful")
                                            End If
                                        Else
                                            objret.bResetFunctionBarPage = False
                                            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        End If
                                    End If
                                End If

                            End If

                            ' The StockLink client is disposed on every path that created it,
                            ' including the lookup failures.
                            objStockLink.Dispose()
                            objStockLink = Nothing
                        End If

                    Case EposDatabase.FunctionFlags.cAddGiftCard.eGiftCardType.eCommerceOne
                        Dim objInterfaceOptions As cInterfaces.cComoInterface
                        ' Commerce One settings (URL, API key, timeout) come from the interface
                        ' configuration. They are combined with the terminal number and
                        ' description, and with the location and company codes.
                        objInterfaceOptions = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eCommerceOneCards, gblOptions.szAppPath)
                        With objInterfaceOptions
                            Dim objComoGC As New cComoRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, .URL, .APIKey, .TimeOut, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                            Dim objResult As cComoRequests.cCreditGiftCardResult
                            ' The whole transaction is passed to the provider together with the
                            ' card usage and source captured earlier.
                            objResult = objComoGC.CreditGiftCard(szCardNo, dValue, objTrans, szosCardNoUsage, eComoSource)
                            objComoGC.Dispose()
                            ' The client is already disposed at this point; only the returned
                            ' result object is inspected. A failed credit returns ResultError with
                            ' the provider's error text.
                            If objResult.m_bError Then
                                objret.bResetFunctionBarPage = False
                                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objret.szText = objResult.m_szError
                            Else
                                ' A sale line is added only when eDiscountFromOtherPayment is set.
                                ' It uses the provider's authorised amount and confirmation rather
                                ' than the keyed value, so the line matches what the provider
                                ' approved.
                                If objFlags.GetFlag(EposDatabase.FunctionFlags.cAddGiftCard.Flags.eDiscountFromOtherPayment) = True Then
                                    objTrans.AddGiftCardSale(objJournal, CurrencySymbolFormatted, objResult.m_dAuthAmount, objCurrentClerk, gblOptions.cThisECR, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szCardNo, lReason, objResult.m_szConfirmation, cTransItem.eCardType.eComo)
                                End If
                            End If
                        End With

                End Select
            End If

        Else

            ' Reached for any cancelled prompt or rejected value. Messages set earlier, such as
            ' "No Value Entered", are kept.
            objret.bResetFunctionBarPage = False
            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

        Return objret
    End Function

    ''' <summary>
    ''' Toggles wastage mode on the current transaction. Pressing the key while wastage is off tries
    ''' to switch it on, and pressing it while on tries to switch it off. Both directions are
    ''' refused when items make the change unsafe, and the journal gets a mode-change line keyed by
    ''' the function type.
    ''' </summary>
    Private Function EnterWastage_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetInternal As New KEYRETURN_STRUCT

        Dim objFlags As New EposDatabase.FunctionFlags.cWastage(objRec)
        Dim bHasMedia As Boolean = True
        objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRetInternal.szText = String.Empty
        ' The generic transaction check replaces the preset OK result. Only if it passes is the
        ' transaction further limited to clerk-sale tracks, and the error names the track that was
        ' refused.
        objRetInternal = CheckNormalTransaction(objTrans, False)
        If objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.eTrackClerkSale Then
                    objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetInternal.szText = cUsrTxt.Txt("You Cannot Enter Wastage On #1 Transactions", New String() {objTrans.TrackDescription})
                End If
            End If
        End If

        ' Any failure so far returns at once, without touching the wastage flags.
        If objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError Then
            EnterWastage_Function = objRetInternal
        Else

            Dim bMode As Boolean = False

            If objTrans Is Nothing = False Then

                ' bMode holds the current wastage state, which decides whether this key press
                ' turns the mode on or off.
                bMode = objTrans.WastageFlags.IsWastage

                If bMode = False Then
                    ' Switching wastage on is refused in training mode. Clearing bHasMedia also
                    ' skips the on/off logic below.
                    If objTrans.TrainingTrack = True Then
                        objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetInternal.szText = cUsrTxt.NotAllowedInTrainingMode
                        objRetInternal.bResetFunctionBarPage = False
                        bHasMedia = False
                    Else
                        Dim objMedia As New EposDatabase.cMedia

                        ' The media cache is scanned for at least one media record of type
                        ' eWastage; the first match ends the loop. If the cache is Nothing,
                        ' bHasMedia keeps its initial True and the check passes.
                        Dim objMediaHash As System.Collections.Hashtable = objMedia.GetCache
                        If Not objMediaHash Is Nothing Then
                            bHasMedia = False
                            Dim objHashEntry As DictionaryEntry
                            For Each objHashEntry In objmediaHash
                                Dim objMediaRec As cMediaRec = objHashEntry.Value
                                If Not objmediarec Is Nothing Then
                                    If objmediarec.MediaType = cMediaRec.eNumMediaTypes.eWastage Then
                                        bHasMedia = True
                                        Exit For
                                    End If
                                End If
                            Next

                        End If

                        ' Without a wastage media type, the mode could not be tendered, so
                        ' switching on is refused.
                        If bHasMedia = False Then
                            objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetInternal.szText = cUsrTxt.Txt("No Wastage Media Setup")
                            objRetInternal.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
                        End If
                    End If
                End If

                If bHasMedia Then
                    ' Turning off is allowed only when PluCount reports no items. It then clears
                    ' the journal mode caption and resets all wastage flags.
                    If bMode = True Then
                        'turn off
                        If objTrans.PluCount(True, False) <> 0 Then
                            objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetInternal.szText = cUsrTxt.Txt("Cannot Turn Off Wastage Mode When Items Have Been Added")
                            objRetInternal.bResetFunctionBarPage = False
                        Else
                            objJournal.ModeText = String.Empty
                            objTrans.WastageFlags.Reset()
                            objRetInternal.szJournalText = cUsrTxt.Txt("Wastage Mode Off")
                            objRetInternal.lJournalOffset = objRec.m_eFunctionType
                        End If
                    Else
                        ' Turning on is refused for refunds, for non clerk-sale tracks and once
                        ' any item has been sold. These checks run in that order, and only the
                        ' first failure's message is reported.
                        If objTrans.RefundFlags.IsRefund = True Then
                            objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetInternal.szText = cUsrTxt.Txt("Not Allowed In Refund Mode")
                            objRetInternal.bResetFunctionBarPage = False
                        ElseIf objTrans.TrackType <> cTransaction.eTrackType.eTrackClerkSale Then
                            objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetInternal.szText = cUsrTxt.Txt("Only Allowed In Clerk Sale")
                            objRetInternal.bResetFunctionBarPage = False 'True means we want to return to normal display after function bar page removed
                        ElseIf objTrans.SubTotalItemCount(False, True) <> 0 Then
                            objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetInternal.szText = cUsrTxt.Txt("Cannot Enter Wastage Mode Items Already Sold")
                            objRetInternal.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
                        Else

                            ' A reason is asked for only when the flag is set and wastage reason
                            ' codes exist in the cache. With no codes cached, wastage starts
                            ' without a reason.
                            If objFlags.GetFlag(EposDatabase.FunctionFlags.cWastage.Flags.eSelectReason) = True Then
                                Dim objReasonCode As New EposDatabase.cReasonCodes
                                If objReasonCode.CacheCount(cReasonCodes.eReasonCodes.eWastageReasonCodes) > 0 Then
                                    Dim objSelect As New frmSelectReasonCode
                                    objSelect.InitList(cReasonCodes.eReasonCodes.eWastageReasonCodes, Nothing)
                                    objSelect.ShowDialog(m_ObjBaseForm)
                                    ' The selected reason is looked up again in the cache. If it
                                    ' is not found, the mode still switches on with no reason
                                    ' stored.
                                    If objSelect.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                        Dim objCodeRec As EposDatabase.cReasonCodesRec
                                        objCodeRec = objReasonCode.FindCache(cReasonCodes.eReasonCodes.eWastageReasonCodes, objSelect.SelectedReason)
                                        If Not objCodeRec Is Nothing Then
                                            objTrans.WastageFlags.m_lSelectedReason = objCodeRec.m_lCodeNo
                                            objTrans.WastageFlags.m_szReasonDesc = objCodeRec.Description
                                        End If
                                    Else
                                        ' Cancelling the reason list blocks wastage mode, with no
                                        ' message shown.
                                        objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRetInternal.bResetFunctionBarPage = False
                                    End If
                                    objSelect.Dispose()
                                    objSelect = Nothing
                                End If
                            End If

                            ' The function flags are copied onto the transaction's wastage flags
                            ' here, so receipt and comment behaviour is fixed at the moment the
                            ' mode starts.
                            If objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                Dim objControl As New cControl
                                objTrans.WastageFlags.IsWastage = True
                                objJournal.ModeText = objTrans.WastageFlags.JournalText
                                objTrans.WastageFlags.m_bExtraReceipt = objFlags.GetFlag(EposDatabase.FunctionFlags.cWastage.Flags.eExtraReceipt)
                                objTrans.WastageFlags.m_bPromptForComments = objFlags.GetFlag(EposDatabase.FunctionFlags.cWastage.Flags.ePromptForComments)
                                objTrans.WastageFlags.m_iMethod = objFlags.m_eWastageMethod
                                ' NextNumber takes the next wastage control number as the POS
                                ' reference. Each successful switch-on therefore uses up one
                                ' number.
                                objTrans.WastageFlags.m_lPosReference = objcontrol.NextNumber(cControl.ControlTypes.eWastage)
                                objTrans.WastageFlags.m_bDontShowPricesOnReceipt = objFlags.GetFlag(EposDatabase.FunctionFlags.cWastage.Flags.eDontShowPricesOnReceipt)

                                ' A fresh GUID is generated for each wastage session started.
                                objTrans.WastageFlags.RequestGuid = System.Guid.NewGuid.ToString()
                                objRetInternal.szJournalText = cUsrTxt.Txt("Wastage Mode On")
                                objRetInternal.lJournalOffset = objRec.m_eFunctionType
                            End If
                        End If
                    End If
                End If

            Else
                ' Reached when there is no transaction at all.
                objRetInternal.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetInternal.szText = cUsrTxt.NoTransaction
                objRetInternal.bResetFunctionBarPage = False
            End If

            EnterWastage_Function = objRetInternal

        End If

    End Function


    ''' <summary>
    ''' Prompts for a float amount, pre-filled with the float already stored for this terminal. A
    ''' positive amount is saved twice, once as a terminal total and once as a clerk total, after
    ''' which the drawer is opened and a float document is printed. A cancelled or non-positive
    ''' entry changes nothing and returns ResultError.
    ''' </summary>
    Private Function EnterFloatAmount_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearDisplay As cRearDisplay, _
                                               ByVal objThisECR As EposDatabase.cECRRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objret As New KEYRETURN_STRUCT
        objret.szText = String.Empty
        objret.szJournalText = String.Empty

        Dim objFlags As New EposDatabase.FunctionFlags.cEnterFloat(objRec)
        ' A value-only entry form with a 10-character limit, set to 2 decimal places before it is
        ' shown.
        Dim objSingleEntry As New frmEntry(cUsrTxt.Txt("Enter Float"), cMagCardConfig.eNumCardTypes.eNumValueOnly, 10, False, False, String.Empty)
        Dim dFloatValue As Double = 0
        Dim objReportTotals As New EposDatabase.cReportTotals
        ' The terminal-level float row is keyed by terminal, report type eEnterFloat and offset
        ' eFloat. Its RepValueL1 pre-fills the dialog, so a stored float of 50.00 appears as
        ' 50.00.
        If objReportTotals.Find(objThisECR.EcrNo, cReportTotals.eNumReports.eEnterFloat, cReportTotals.eFunctionCounts.eFloat, 0, 0) Then
            dFloatValue = objReportTotals.DoubleValue("RepValueL1")
        End If
        objReportTotals.Close()
        objSingleEntry.DecimalPlaces = 2
        If dFloatValue <> 0 Then
            objSingleEntry.SetValue(dFloatValue)
        End If
        objSingleEntry.ShowDialog(m_ObjBaseForm)
        If (objSingleEntry.DialogResult = System.Windows.Forms.DialogResult.OK) Then
            dFloatValue = objSingleEntry.ReturnValue
            ' Zero or negative values are rejected without writing any totals.
            If dFloatValue > 0 Then
                ' Edits the existing terminal float row or creates one. The key fields are written
                ' in both cases, so a new row matches the same Find next time.
                If objReportTotals.Find(objThisECR.EcrNo, cReportTotals.eNumReports.eEnterFloat, cReportTotals.eFunctionCounts.eFloat, 0, 0) Then
                    objReportTotals.Edit()
                Else
                    objReportTotals.AddNew()
                    objReportTotals.SetFields("TerminalNo", objThisECR.EcrNo)
                End If
                objReportTotals.SetFields("ReportType", cReportTotals.eNumReports.eEnterFloat)
                objReportTotals.SetFields("ReportOffset", cReportTotals.eFunctionCounts.eFloat)
                objReportTotals.SetFields("SubReportOffset", 0)
                objReportTotals.SetFields("SubReportOffset2", 0)
                ' All four level columns get quantity 1 and the same value. The float is replaced,
                ' not added to: entering 150.00 after 100.00 leaves 150.00 in RepValueL1 to
                ' RepValueL4.
                For lCount As Integer = 1 To 4
                    objReportTotals.SetFields("RepQuantityL" & lCount, 1)
                    objReportTotals.SetFields("RepStockQuantityL" & lCount, 1)
                    objReportTotals.SetFields("RepValueL" & lCount, dFloatValue)
                Next
                ' The sales data is written with the business date and current session before
                ' Update saves the row. Close is called before the same object is reused for the
                ' clerk row.
                objReportTotals.WriteSalesData(gblOptions.szAppPath, objReportTotals, objThisECR.BusinessDate, objThisECR.EcrNo, GetCurrentSession)
                objReportTotals.Update()
                objReportTotals.Close()

                ' The clerk row is keyed differently, with the clerk ID as ReportOffset and eFloat
                ' as SubReportOffset. Each clerk therefore keeps their own float alongside the
                ' terminal total.
                If objReportTotals.Find(objThisECR.EcrNo, cReportTotals.eNumReports.eEnterFloatClerk, objCurrentClerk.ClerkID, cReportTotals.eFunctionCounts.eFloat, 0) Then
                    objReportTotals.Edit()
                Else
                    objReportTotals.AddNew()
                    objReportTotals.SetFields("TerminalNo", objThisECR.EcrNo)
                End If
                objReportTotals.SetFields("ReportType", cReportTotals.eNumReports.eEnterFloatClerk)
                objReportTotals.SetFields("ReportOffset", objCurrentClerk.ClerkID)
                objReportTotals.SetFields("SubReportOffset", cReportTotals.eFunctionCounts.eFloat)
                objReportTotals.SetFields("SubReportOffset2", 0)
                For lCount As Integer = 1 To 4
                    objReportTotals.SetFields("RepQuantityL" & lCount, 1)
                    objReportTotals.SetFields("RepStockQuantityL" & lCount, 1)
                    objReportTotals.SetFields("RepValueL" & lCount, dFloatValue)
                Next
                objReportTotals.WriteSalesData(gblOptions.szAppPath, objReportTotals, objThisECR.BusinessDate, objThisECR.EcrNo, GetCurrentSession)
                objReportTotals.Update()
                objReportTotals.Close()

                ' The drawer opens according to the function's m_iOpensDrawer setting, and the
                ' unattended flag is passed on. Printing follows only after both totals rows have
                ' been written.
                OpenDrawerFromFunction(objFlags.m_iOpensDrawer, objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
                cPrinting.PrintFloatDoc(gblOptions.szAppPath, CurrencySymbolFormatted, dFloatValue, False, objCurrentClerk, objThisECR)

            Else
                ' A non-positive amount returns ResultError with no message.
                objret.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
                objret.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else
            objret.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        ' The entry form is disposed on every path before the result is returned.
        objSingleEntry.Dispose()
        objSingleEntry = Nothing

        EnterFloatAmount_Function = objret
    End Function

    ''' <summary>
    ''' Shows the redirect form in KP mode. On OK, the KP redirector settings are reloaded from the
    ''' application path and a redirect sender is started with this engine. Cancelling returns
    ''' ResultError with no message.
    ''' </summary>
    Private Function KPRedirect_Function(ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objret As New KEYRETURN_STRUCT
        objret.szText = String.Empty
        objret.szJournalText = String.Empty

        Dim objFlags As New EposDatabase.FunctionFlags.cKPRedirect(objRec)

        Dim objKPRedirect As New frmKPRedirect(objFlags, frmKPRedirect.eKPKVType.eKP)
        objKPRedirect.ShowDialog(m_ObjBaseForm)
        If objKPRedirect.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The redirectors are reloaded before the sender starts, so the sender works from the
            ' settings just saved by the form.
            EposDatabase.cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKP)
            Dim objRedirect As New cSendKVKPRedirect()
            objRedirect.Start("KPRedirect", Me)
        Else
            objret.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objKPRedirect.Dispose()

        KPRedirect_Function = objret
    End Function

    ''' <summary>
    ''' Mirrors KPRedirect_Function, using the eKV form mode, the KV redirector records and the
    ''' "KVRedirect" label. The form is disposed on both the OK path and the cancel path.
    ''' </summary>
    Private Function KVRedirect_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objret As New KEYRETURN_STRUCT
        objret.szText = String.Empty
        objret.szJournalText = String.Empty


        Dim objFlags As New EposDatabase.FunctionFlags.cKVRedirect(objRec)
        Dim objKVRedirect As New frmKPRedirect(objFlags, frmKPRedirect.eKPKVType.eKV)
        objKVRedirect.ShowDialog(m_ObjBaseForm)
        ' On OK the KV redirector settings are reread, and then the sender is started with this
        ' engine.
        If objKVRedirect.DialogResult = Windows.Forms.DialogResult.OK Then
            EposDatabase.cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKV)
            Dim objRedirect As New cSendKVKPRedirect()
            objRedirect.Start("KVRedirect", Me)
        Else
            objret.bResetFunctionBarPage = False          ' means dont re-display the keyed function bar page after returning to engine
            objret.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objKVRedirect.Dispose()

        KVRedirect_Function = objret

    End Function


#End Region

End Class
