' Takes a card (EFT) payment through a chip-and-PIN dialog, and runs the credit-type lines of a
' transaction, such as gift card and loyalty top-ups, as part of the engine class. HandleEFTMedia
' picks an EFT device. When a base form exists, it can offer pre-authorised cards already on the
' transaction or ask whether the customer is present. It flags scheduled day-end and cash-float
' events, then shows the chip-and-PIN form in a loop until the form returns a result that is not a
' restart request. On success it copies the card details into a cMediaCardResult and adds
' cashback, charity and gratuity lines to the transaction. HandleTopUpServices walks the
' transaction items and sends each uncancelled credit line to a handler chosen by its credit type,
' stopping at the first failure, and counts deposit, ledger-settlement and PlayLink lines through
' ByRef counters. Both methods report status through a return object rather than by throwing.
Option Strict Off
Option Explicit On

Imports CustomControl
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Returns ResultOK with the card details and the final value, or ResultError. On ResultError,
    ''' m_szText is empty when the operator cancelled or the device reported a failure, so the
    ''' caller only shows a message for setup, lock and form-creation errors. dValue is only the
    ''' requested amount; the device result can replace it. The transaction, journal and display
    ''' objects are used to add extra lines such as cashback.
    ''' </summary>
    Private Function HandleEFTMedia(szAppPath As String,
                                    objThisEcr As EposDatabase.cECRRec,
                                    ByRef objJournal As CustomControl.CustomJournal,
                                    ByRef objTrans As EposDatabase.cTransaction,
                                    dValue As Double,
                                    objMediaRec As EposDatabase.cMediaRec,
                                    ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objRearForm As CustomControl.frmRearScreen,
                                    eSource As EposDatabase.cTransItem.eAddSource,
                                    ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                    ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                    ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As cMediaCardResult

        ' The result starts as OK with the requested value and empty strings, so any early return
        ' hands the caller fully defined fields.
        Dim objResult As New cMediaCardResult
        objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK
        objResult.m_szText = String.Empty
        objResult.m_dValue = dValue
        objResult.m_szCardToken = String.Empty
        objResult.m_szCardNumberHash = String.Empty
        objResult.m_szJournalText = String.Empty
        objResult.m_objEFTDeviceUsed = Nothing

        ' This check may set m_iRetCode to an error; in that case every step below is skipped and
        ' the result is returned as that check left it.
        IsTrainingOrEngineerCheck(objTrans, objResult)
        If objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
            ' m_bCancel tells an operator cancel apart from having no device: a cancel returns
            ' ResultError with empty text, while no device returns the "No EFT Devices Configured"
            ' message.
            Dim objDeviceDetailsResultPayment As cGetDeviceDetailsResult = GetDeviceDetails(objThisEcr, False, objMediaRec)
            If objDeviceDetailsResultPayment.m_objSelectedDevice Is Nothing Then
                objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
                If objDeviceDetailsResultPayment.m_bCancel Then
                Else
                    objResult.m_szText = cUsrTxt.Txt("No EFT Devices Configured")
                End If
                Return objResult
            End If

            ' A device becomes locked further down when the terminal reports a decryption failure,
            ' and every later payment on it stops here until it is unlocked.
            If objDeviceDetailsResultPayment.m_objSelectedDevice.DeviceLocked = True Then
                objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
                objResult.m_szText = cUsrTxt.Txt("Device Is Locked")
                Return objResult
            End If

            ' This Handles Card PreAuth Payments Like On Fuel
            Dim bCustomerPresent As Boolean = False
            ' This stays Nothing unless the operator picks a pre-authorised card; it is passed to
            ' the chip-and-PIN form either way.
            Dim objPrevCardDetails As cCreditCardDetails = Nothing
            Dim bIsRefund As Boolean
            Dim objChipPinResult As cChipPinResult
            Dim bRefundOfSale As Boolean
            Dim bIsLoyaltyPayment As Boolean

            ' The pre-auth picker and the customer-present prompt are only shown when there is a
            ' base form to own the dialogs; without one, no previous card is used and
            ' bCustomerPresent stays False.
            If m_ObjBaseForm IsNot Nothing Then
                ' The items returned for this device's EFT system hold encoded card data in
                ' StringData1, which is decoded below.
                Dim objTransItems As ArrayList = objTrans.GetCreditCardDetails(CInt(objDeviceDetailsResultPayment.m_objSelectedDevice.m_eEftSystem))

                Dim iLoop As Integer = 0
                If objTransItems.Count > 0 Then
                    Dim objSelectCard As New frmListSelection
                    objSelectCard.Title = cUsrTxt.Txt("Pay By Pre-Auth Card ?")
                    Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

                    ' Need a Group By on the Card Number
                    Dim objTransItem As EposDatabase.cTransItem
                    ' Keyed by card token, so repeated auths on one card become a single row. For
                    ' example, auths of 20.00 and 15.00 on the same token give one entry with
                    ' AuthVal 35.00, summed into the first decoded object. Items with an empty
                    ' token are never offered.
                    Dim objHashTable As New Hashtable
                    For Each objTransItem In objTransItems
                        Dim objDataCard As New EposDatabase.cCreditCardDetails
                        objDataCard.DedcodeString(objTransItem.StringData1)
                        If objDataCard.Token.Length > 0 Then
                            If objHashTable.ContainsKey(objDataCard.Token) Then
                                Dim objCardDets As cCreditCardDetails = CType(objHashTable(objDataCard.Token), cCreditCardDetails)
                                objCardDets.AuthVal += objDataCard.AuthVal
                            Else
                                objHashTable.Add(objDataCard.Token, objDataCard)
                            End If
                        End If
                    Next

                    ' The four column indexes here match the first argument of the SetItem calls
                    ' below.
                    objSelectCard.AddCol(1, "XXXXXXXXXXXXXXXX", "Card")
                    objSelectCard.AddCol(2, "XXXX", "Start Date")
                    objSelectCard.AddCol(3, "XXXX", "Exp Date")
                    objSelectCard.AddCol(4, "XXXXXXX", "Auth Value")

                    ' Hashtable enumeration order is not defined, so the rows need not follow the
                    ' order of the transaction items.
                    For Each objHashItem In objHashTable
                        Dim objaHash As DictionaryEntry = CType(objHashItem, DictionaryEntry)
                        Dim objThisCard As EposDatabase.cCreditCardDetails
                        objThisCard = CType(objaHash.Value, EposDatabase.cCreditCardDetails)

                        objItem = New CustomControl.RoundedListview.RoundedListViewItem
                        ' The card object is attached to the row so that the chosen row can be
                        ' returned as the card details.
                        objItem.ItemData = objThisCard

                        objItem.SetItem(1, 1, objThisCard.CardNumber)
                        objItem.SetItem(2, 1, objThisCard.StartDate)
                        objItem.SetItem(3, 1, objThisCard.CardExpiryDate)
                        objItem.SetItem(4, 1, FormatVal(objThisCard.AuthVal))

                        objSelectCard.AddItem(objItem)
                        iLoop += 1
                    Next

                    ' If every item had an empty token, nothing was added and the picker is never
                    ' shown, although it is still disposed.
                    If iLoop > 0 Then
                        objSelectCard.SetDisplayType(1, True, 1, 0)
                        objSelectCard.ShowDialog(m_ObjBaseForm)
                        If objSelectCard.DialogResult = Windows.Forms.DialogResult.OK Then
                            ' Assigned without a cast, which Option Strict Off allows; the
                            ' conversion to cCreditCardDetails happens at run time.
                            objPrevCardDetails = objSelectCard.SelectedItem
                        End If
                    End If
                    ' Errors while disposing the dialog are ignored so they cannot stop the
                    ' payment.
                    Try
                        objSelectCard.Dispose()
                    Catch ex As Exception

                    End Try
                    objSelectCard = Nothing
                End If
                ' The customer-present question is only asked when no pre-auth card was chosen and
                ' the device is set to prompt.
                If objPrevCardDetails Is Nothing = True Then
                    If objDeviceDetailsResultPayment.m_objSelectedDevice.m_bPromptForCustomerPresent = True Then
                        ' The popup has a 30 timeout and defaults to the first button. The third
                        ' button (Cancel) ends the payment with ResultError and empty text. Any
                        ' other return value leaves bCustomerPresent at False.
                        Select Case SafeShowMsgBox(cUsrTxt.Txt("Customer Present"), cUsrTxt.Txt("Is Customer Present ?"), 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), cUsrTxt.Txt("Cancel"), String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            Case frmPopupBase.eButtonSelected.eButton1
                                bCustomerPresent = False
                            Case frmPopupBase.eButtonSelected.eButton2
                                bCustomerPresent = True
                            Case frmPopupBase.eButtonSelected.eButton3
                                objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
                                Return objResult
                        End Select
                    End If
                End If
            End If

            ' The refund flag comes from the transaction and is passed to the form, which then
            ' runs the card operation as a refund.
            bIsRefund = objTrans.RefundFlags.IsRefund()
            objChipPinResult = Nothing

            bRefundOfSale = False

            ' bIsLoyaltyPayment is True only when this ECR is in EngineerMode, and it is handed to
            ' the chip-and-PIN form.
            If objThisEcr.PosMode = cECRRec.eNumPosMode.EngineerMode Then
                bIsLoyaltyPayment = True
            Else
                bIsLoyaltyPayment = False
            End If

            If objDeviceDetailsResultPayment.m_objSelectedDevice IsNot Nothing Then
                ' Devices that need the file print monitor must have the watcher running before
                ' the card dialog opens. It is started when it was never created or when it has
                ' stopped.
                If objDeviceDetailsResultPayment.m_objSelectedDevice.NeedsFilePrintMonitor Then
                    If m_objOciusFileMonitor Is Nothing = True Then
                        StartFilePrintWatcher()
                    Else
                        If m_objOciusFileMonitor.MonitorRunning = False Then
                            StartFilePrintWatcher()
                        End If
                    End If
                End If
            End If

            Dim objTimer = New EposDatabase.cTimedEvent
            Dim bDayEndMO As Boolean = False
            Dim bCashFloatMO As Boolean = False

            Dim objTimedEventRecs() As EposDatabase.cTimedEventRec = Nothing

            ' Only whether InEvents returns any record matters. One or more records for this
            ' location set the flag; Nothing or an empty array leaves it False.
            objTimedEventRecs = objTimer.InEvents(cTimedEventRec.eEventTypes.eSchDayEnd, objThisEcr.EcrLocation)

            If objTimedEventRecs IsNot Nothing Then
                For Each objTimedEventRec As cTimedEventRec In objTimedEventRecs
                    bDayEndMO = True
                Next
            End If

            ' The same test is made for scheduled cash-float events, and the two flags are passed
            ' to the form.
            objTimedEventRecs = objTimer.InEvents(cTimedEventRec.eEventTypes.eSchCashFloat, objThisEcr.EcrLocation)

            If objTimedEventRecs IsNot Nothing Then
                For Each objTimedEventRec As cTimedEventRec In objTimedEventRecs
                    bCashFloatMO = True
                Next
            End If

            ' Each pass builds a fresh form for the same device. The loop repeats while the form
            ' gives no result or asks for eRestartApp, and it ends on success or on any other
            ' error.
            Do
                objResult.m_objEFTDeviceUsed = objDeviceDetailsResultPayment.m_objSelectedDevice
                Dim objChipAndPinForm As frmChipAndPinProcess
                Dim szError As String = String.Empty
                Try
                    ' If the form cannot be constructed, the exception is asserted and its message
                    ' is kept; the Else branch below then returns ResultError with that text
                    ' without retrying.
                    objChipAndPinForm = New frmChipAndPinProcess(szAppPath, objResult.m_dValue, bIsRefund, objTrans, cChipAndPin.enumChipPinMode.ChipAndPinGo, EposDatabase.FunctionFlags.cOciusReport.eOciusReports.None, Nothing, objDeviceDetailsResultPayment.m_objSelectedDevice, bCustomerPresent, objThisEcr.EcrNo, objMediaRec, CurrencySymbol, objPrevCardDetails, bIsLoyaltyPayment, objCurrentClerk, objThisEcr, bDayEndMO, bCashFloatMO, objThisEcr.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                Catch ex As Exception
                    DoAssert(ex)
                    szError = ex.Message
                    objChipAndPinForm = Nothing
                End Try

                If objChipAndPinForm Is Nothing = False Then
                    Dim bLogOff As Boolean = False
                    Dim bLogoffAfterSale As Boolean = False
                    If objDeviceDetailsResultPayment Is Nothing = False AndAlso objDeviceDetailsResultPayment.m_objSelectedDevice Is Nothing = False Then
                        ' LogoffBefore logs off only before the sale, LogoffBeforeAndAfter does
                        ' both, LogoffAfter only after, and None does neither.
                        Select Case objDeviceDetailsResultPayment.m_objSelectedDevice.LogoffType
                            Case EposDatabase.cEFTDevices.eLogoffType.LogoffBefore
                                bLogOff = True
                            Case EposDatabase.cEFTDevices.eLogoffType.LogoffBeforeAndAfter
                                bLogOff = True
                                bLogoffAfterSale = True
                            Case EposDatabase.cEFTDevices.eLogoffType.LogoffAfter
                                bLogOff = False
                                bLogoffAfterSale = True
                            Case EposDatabase.cEFTDevices.eLogoffType.None
                                bLogOff = False
                        End Select
                    End If

                    If bLogOff Then
                        ' If the logoff before the sale fails, the error is shown and the result
                        ' is marked as an error. An eError result is also built so that the loop
                        ' ends and the error branch below journals the text.
                        Dim objResult1 As KEYRETURN_STRUCT = SendEFTLogoff(True, Nothing, False, objDeviceDetailsResultPayment.m_objSelectedDevice, objCurrentClerk, objKeyEventArgs)

                        If objResult1.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError Then
                            SafeShowMsgBox("Error", objResult1.szText, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError

                            objChipPinResult = New cChipPinResult
                            objChipPinResult.ErrorText = objResult1.szText
                            objChipPinResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        End If
                    End If

                    ' The form is only shown when the logoff before the sale succeeded or was not
                    ' needed.
                    If objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                        objChipAndPinForm.AutoCloseTimeOut = 0
                        objChipAndPinForm.LogoffAfterSale = bLogoffAfterSale
                        Try
                            objChipAndPinForm.ShowDialog(m_ObjBaseForm)
                            ' An exception from the dialog becomes an eError result logged under
                            ' ChipAndPin, so the loop ends instead of repeating.
                            objChipPinResult = objChipAndPinForm.Result
                        Catch ex As Exception
                            objChipPinResult = New cChipPinResult
                            objChipPinResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            objChipPinResult.ErrorText = ex.Message
                            objChipPinResult.m_eLogID = cLog.eLogType.ChipAndPin
                        End Try
                        cLog.Log(szAppPath, objChipPinResult.m_eLogID, "The frmChipAndPin Form Is Done Back in cEposEngine")
                    End If

                    Try
                        ' The form is disposed whether or not it was shown, and disposal errors
                        ' are ignored.
                        objChipAndPinForm.Dispose()
                    Catch ex As Exception

                    End Try
                    objChipAndPinForm = Nothing

                    If objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                        If bLogoffAfterSale Then
                            ' The result of the logoff after the sale is not checked, so a failure
                            ' here does not affect the payment outcome.
                            SendEFTLogoff(True, Nothing, False, objDeviceDetailsResultPayment.m_objSelectedDevice, objCurrentClerk, objKeyEventArgs)
                        End If
                    End If
                Else
                    ' This branch is only reached when the form constructor threw.
                    objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
                    objResult.m_szText = szError
                    Return objResult
                End If
                ' If there is an error then give a retry for failed transactions
            Loop While objChipPinResult Is Nothing = True OrElse objChipPinResult.m_eErrorCode = cChipPinResult.eErrorCode.eRestartApp

            ' Set on every path that leaves the loop, whether the payment succeeded or failed.
            objResult.m_bMakeFormFocus = True

            If objChipPinResult Is Nothing = False Then
                If objTrans Is Nothing = False AndAlso objChipPinResult.LogJournalMessage.Length > 0 Then
                    ' The device journal text is split on carriage returns, and each non-empty
                    ' line becomes its own PaymentMediaUsed journal entry on the transaction.
                    Dim arrLines = objChipPinResult.LogJournalMessage.Split(Chr(13))
                    For Each szLine In arrLines
                        If szLine Is Nothing = False AndAlso szLine.Length > 0 Then
                            objTrans.AddJournalEntry(szLine, cTransaction.eManualJournalTypes.PaymentMediaUsed, objThisEcr, objCurrentClerk, 0, 0L)
                        End If
                    Next
                End If

                ' Only eNone counts as success; all the card, reference, auth and receipt-print
                ' details are then copied from the device result.
                If objChipPinResult.m_eErrorCode = cChipPinResult.eErrorCode.eNone Then
                    objResult.m_dValue = objChipPinResult.m_dValue
                    objResult.m_szCardToken = objChipPinResult.Token
                    objResult.m_szCardNumberHash = objChipPinResult.CardNumberHash
                    objResult.m_szReference = objChipPinResult.TransRef
                    objResult.m_szTransRef = objChipPinResult.TransRef2
                    objResult.m_bMerchantPrinted = objChipPinResult.MerchantEftPrinted
                    objResult.m_bCustomerPrinted = objChipPinResult.CustomerEFTPrinted
                    objResult.m_eEFTType = objChipPinResult.EFTType
                    objResult.m_szCardRedeemedOn = objChipPinResult.MaskedCardNo
                    objResult.m_szAuthCode = objChipPinResult.AuthCode
                    objResult.m_szStringData1 = objChipPinResult.StringData1
                    objResult.m_dtExpireDate = objChipPinResult.CardExpiryDate2
                    objResult.m_dtAuthDateTime = objChipPinResult.AuthDateTime
                    objResult.m_szEFTCurrencyCode = objChipPinResult.EFTCurrency
                    objResult.m_szCardIssueCode = objChipPinResult.CardIssueCode
                    objResult.m_szCardIssueCodeDesc = objChipPinResult.CardIssueCodeDesc
                    objResult.m_szCardType = objChipPinResult.CardType

                    ' A device can return a zero value with a non-zero authorised amount. For
                    ' example, m_dValue 0 with m_dAuthedValue 25.00 gives a result value of 25.00,
                    ' and the switch is logged.
                    If objResult.m_dValue = 0 AndAlso objChipPinResult.m_dAuthedValue <> 0 Then
                        cLog.Log(szAppPath, cLog.eLogType.ChipAndPin, "** Make Value Auth Value " & CStr(objChipPinResult.m_dAuthedValue) & " **")
                        objResult.m_dValue = objChipPinResult.m_dAuthedValue
                    End If

                    Dim objSwap As New EposDatabase.cEFTCardMappings
                    ' The card type is checked against the EFT card mappings; a non-zero
                    ' m_lSwapMedia tells the caller to record the payment under a different media,
                    ' together with any guest name.
                    Dim objSwapResult As cEFTCardMappings.CheckSwapMediaResult = objSwap.CheckSwapMedia(szAppPath, objChipPinResult.CardType, objChipPinResult.m_eLogID)
                    objResult.m_lSwapMedia = objSwapResult.m_lSwapMedia
                    objResult.m_szGuestName = objSwapResult.m_szGuestName

                    ' Cashback is added to the transaction as its own line under the
                    ' CashBackMediaNo global option, carrying the card token, plus the
                    ' pre-authorised-card cashback flag.
                    If objChipPinResult.m_dCashBackTotal <> 0 Then
                        objTrans.AddEFTCashBack(objJournal, CurrencySymbolFormatted, objChipPinResult.m_dCashBackTotal, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, EposDatabase.cGlobalOptions.GetOption.CashBackMediaNo, 0L, objResult.m_szCardToken, objMediaRec, 0, 0D, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.cGFE_CashBackPre_AuthorisedCard), objKeyEventArgs.SecurityClerkOverride, String.Empty, objThisEcr.EcrLocation, eSource, False, Me.BaseCurrency)
                    End If

                    ' Charity donations and gratuities taken on the terminal are each added as
                    ' separate transaction lines only when they are non-zero.
                    If objChipPinResult.m_dCharityDonationValue <> 0 Then
                        objTrans.AddEFTCharityDonation(objJournal, CurrencySymbolFormatted, objChipPinResult.m_dCharityDonationValue, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, eSource, False, 0)
                    End If

                    If objChipPinResult.m_dGratuityTotal <> 0 Then
                        objTrans.AddEFTGratuity(objJournal, CurrencySymbolFormatted, objChipPinResult.m_dGratuityTotal, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, eSource, objChipPinResult.TransRef)
                    End If
                Else
                    ' On failure the text is cleared so the caller shows no second message,
                    ' because the error is written to the journal file instead.
                    objResult.m_iRetCode = PosLink.EngineEnums.eNumRetCode.ResultError
                    objResult.m_szText = String.Empty
                    ' The match is made on upper-cased text, so any case of "decryption failed"
                    ' locks the device through SetLock, and later payments stop at the locked
                    ' check above.
                    If objDeviceDetailsResultPayment.m_objSelectedDevice IsNot Nothing AndAlso objChipPinResult.ErrorText.ToUpper.IndexOf("DECRYPTION FAILED") > -1 Then
                        'This is a critical error, so lock device
                        objDeviceDetailsResultPayment.m_objSelectedDevice.SetLock(True)
                    End If
                    cJournalFile.AddJournalEntry(szAppPath, "Eft Err: " & objChipPinResult.ErrorText, cTransaction.eManualJournalTypes.PaymentMediaUsed, objThisEcr, objCurrentClerk, objTrans, True, 0, 0L, m_objPosError, GetCurrentSession, 0L)
                End If
            End If
        End If

        ' Reached after the payment loop, or straight away when the training or engineer check set
        ' an error.
        Return objResult
    End Function

    ''' <summary>
    ''' Processes every item in transaction order but acts only on credit lines that are not
    ''' error-corrected and have a non-zero CreditType. The first handler that does not return
    ''' ResultOK ends the method with that handler's struct, so earlier handlers keep their effects
    ''' and later items are never processed. The three counters are only incremented here, never
    ''' reset, so the caller must set their starting values.
    ''' </summary>
    Public Function HandleTopUpServices(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal bValueWasAutoCalc As Boolean, ByRef iDepositCount As Integer, ByRef iLedgerSettleCount As Integer, ByRef iPlayLinkDepositCount As Integer, ByVal bFromBillLodge As Boolean, objMediaRec As EposDatabase.cMediaRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, bUnattended As Boolean, objSalesBroadcast As EposDatabase.cSalesBroadcast, objRearDisplay As EposDatabase.cRearDisplay, objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT
        ' If no handler runs, this initial OK struct with empty texts is what is returned.
        Dim objStructReturn As KEYRETURN_STRUCT = Nothing
        objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK
        objStructReturn.szText = String.Empty
        objStructReturn.szJournalText = String.Empty
        objStructReturn.szMsgBoxTitleText = String.Empty

        For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items
            If objItem IsNot Nothing Then
                ' Error-corrected lines have been cancelled and are skipped, as are lines that are
                ' not of the IsCredit line type.
                If objItem.ErrorCorrected = False AndAlso objItem.LineType = cTransItem.eLineTypes.IsCredit Then
                    ' this ITEM HAS NOT BEEN CANCELLED 
                    If objItem.CreditType <> 0 Then
                        ' This is a Credit Item from the to Credit Section
                        Select Case objItem.CreditType
                            ' Every card-service case follows the same rule: the handler's struct
                            ' replaces the current one, ResultOK continues with the next item, and
                            ' anything else is returned at once.
                            Case cTransItem.eCreditType.LoyaltyCard
                                objStructReturn = HandleNewStockLinkLoyaltyCard(objThisEcr, objTrans, objItem, objCurrentClerk)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If
                            Case cTransItem.eCreditType.GiveX
                                objStructReturn = HandleNewGivexCard(objThisEcr, objTrans, objItem)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If
                            Case cTransItem.eCreditType.GiveXTopup
                                objStructReturn = HandleTopupGivexCard(objThisEcr, objTrans, objItem)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If
                            Case cTransItem.eCreditType.ToggleGiftCardTopup
                                objStructReturn = HandleTopupToggleGiftCard(objThisEcr, objTrans, objItem)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If

                            Case cTransItem.eCreditType.DidixGiftCardTopUp
                                objStructReturn = HandleTopupDidixGiftCard(objThisEcr, objTrans, objItem, objCurrentClerk, bUnattended)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If

                            Case cTransItem.eCreditType.gift
                                objStructReturn = HandleNewGiftCard(objThisEcr, objTrans, objItem)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If

                            Case cTransItem.eCreditType.LoyaltyCardTopUp
                                objStructReturn = HandleCashLessTopup(objThisEcr, objTrans, objItem, objMediaRec)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If

                            Case cTransItem.eCreditType.TopupCashByCard
                                objStructReturn = HandleStockLinkLoyaltyTopupCashByCard(objThisEcr, objJournal, objTrans, objItem, bValueWasAutoCalc)
                                If objStructReturn.iRetCode = PosLink.EngineEnums.eNumRetCode.ResultOK Then
                                Else
                                    Return objStructReturn
                                End If

                            ' Deposits, ledger settlements and PlayLink transactions call no
                            ' handler here; they are only counted, through ByRef, for the caller
                            ' to act on.
                            Case cTransItem.eCreditType.Deposit
                                iDepositCount += 1

                            Case cTransItem.eCreditType.LedgerSettlements
                                iLedgerSettleCount += 1

                            Case cTransItem.eCreditType.PlayLinkTransaction
                                iPlayLinkDepositCount += 1

                        End Select
                    End If
                End If
            End If
        Next

        ' Returns the struct from the last handler that ran, so its text fields may hold that
        ' handler's messages even when the result is OK.
        Return objStructReturn
    End Function

End Class
