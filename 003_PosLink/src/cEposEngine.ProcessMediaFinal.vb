' Finishes a sale after a payment has been entered. It first compares the rounded amount paid with
' the rounded sale total. When the sale is covered, it sends the order to KP printers and KV
' screens, runs the loyalty and external completion calls, fires the cash drawer and prints the
' receipts the sale needs. It then ends the transaction and either clears it and loads the clerk's
' next track, or moves on to the next open transaction. A short payment instead refreshes the
' journal subtotal and payment keyboard and leaves the sale open. The private helpers below handle
' the print-or-e-mail question, receipt saving, the drawer wait, paid in/out journalling and the
' pay-versus-sale arithmetic behind the first decision.
Option Explicit On
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports System.Threading.Thread
Imports EposComms
Imports BioLogin

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region " Process Finalise Media "

    ''' <summary>
    ''' Entry point for settling a payment. objTransaction is ByRef because, after a sale clears on
    ''' an attended till, it is replaced with the clerk's next fetched track, which may be Nothing.
    ''' An iReceiptPrinterNo below 1 means the terminal's receipt printer. The result carries the
    ''' return code, rounded totals, KP result, unattended receipt text, order JSON, tax lines and
    ''' the end-transaction result. Apart from any code ProcessMediaFinal_Change sets, ResultError
    ''' comes back only when no transaction is given.
    ''' </summary>
    Public Function ProcessMediaFinal(ByVal objThisECR As EposDatabase.cECRRec, ByVal szAppPath As String, ByRef objJournal As CustomControl.CustomJournal, ByRef objTransaction As EposDatabase.cTransaction, Optional ByVal objMediaRec As EposDatabase.cMediaRec = Nothing, Optional ByVal bFromPaymentScreen As Boolean = False, Optional ByVal lCIDTotal As Long = -1, Optional ByVal objMediaItem As cTransItem = Nothing, Optional ByVal bUnattended As Boolean = False, Optional ByRef objCurrentClerk As cClerkRec = Nothing, Optional ByVal dCompMediaTendered As Decimal = 0, Optional ByVal iReceiptPrinterNo As Integer = 0, Optional ByVal objClerkSecurity As cClerkSecurityRec = Nothing, Optional ByVal bValueWasAutoCalc As Boolean = False, Optional ByVal bManualValueEntry As Boolean = False, Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing, Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing, Optional ByVal bUserPressedMedia As Boolean = False, Optional ByVal bPaymentFromWebOrder As Boolean = False, Optional ByVal ObjBaseForm As frmBase = Nothing, Optional ByVal lEcrLocation As Long = 0, Optional ByVal eFromSource As cTransItem.eAddSource = cTransItem.eAddSource.Unknown, Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing, Optional ByVal bFromVoid As Boolean = False, Optional ByVal bIgnoreKPKVSending As Boolean = False, Optional ByVal bPrintReceipt As Boolean = False, Optional ByRef objNotifications As cTabNotifications = Nothing, Optional ByVal bIgnoreCompulsoryReceipt As Boolean = False, Optional ByVal eOrderType As cStockNetConnection.enumOrderType = cStockNetConnection.enumOrderType.eUnknown, Optional ByVal ePrintTextPrinterType As cPrinters.eNumPrinterModels = cPrinters.eNumPrinterModels.eUnknown, Optional ByVal eOrderPrintMode As cPepperRequests.ePrintOption = cPepperRequests.ePrintOption.eNone) As cProcessMediaFinalResult

        Dim objExternalDevices As EposDatabase.cExternalDevices
        Dim dCashTendered As Decimal = Nothing
        Dim objRes As New cProcessMediaFinalResult
        Dim bObtainFCExternal As Boolean = False
        ' Start time for the elapsed seconds written to the closing log line.
        Dim dtTimeNow As DateTime = Now
        Dim objInterfaces As New EposDatabase.cInterfaces
        Dim objExtDev As EposDatabase.cExternalDevicesRec
        Dim objExtDev2 As EposDatabase.cExternalDevicesRec
        Dim dChange As Decimal = Nothing
        Dim szChangeCurrencySymbol As String = Nothing
        Dim szTransactionGUID As String = Nothing
        Dim iTransPos As Integer = Nothing
        Dim dRoundingTotal As Double = Nothing
        Dim lMediaNo As Long
        Dim objLoyaltyLoggedLineItem As cTransItem
        Dim objGetTotalsResult As EposDatabase.cGetTotalsResult
        Dim lTransactionNo As Long
        Dim iCurrentSession As Integer

        Dim objPrintResult As cPrinting.cPrintResult = Nothing

        Dim objEndTransResult As cTransaction.cEndTransactionResult
        Dim objTracking As cTracking
        Dim objEvent As kioskModeSaleCompleteEventArgs
        Dim objTransHistoryResult As EposDatabase.cTransHistory.cStoreNewTransResult
        Dim objKPResult As cPrinting.cSendToKPsResult

        Dim lKPS As Long
        Dim lKPS2 As Long
        Dim bClerkLogoffAfterSale As Boolean
        Dim objCashDrawerInfo As cGlobalSettings.cCashDrawerSettings
        Dim lineType As cTransItem.eLineSaleType

        Dim eNumSendType As cPrinting.eNumSendType
        Dim szSendData As String
        Dim objSeatingAreasRec As EposDatabase.cSeatingAreasRec
        Dim objCPrintDoc As cPrintDocument
        Dim objExtraRooms As System.Collections.Hashtable
        Dim objRoomsUsed As cGetTotalsResult.cRoomsUsed
        Dim objERPEN As IDictionaryEnumerator
        Dim objHEntry1 As New DictionaryEntry

        Dim objLoopLineItem As cTransItem
        Dim objLoopLineItems As ArrayList
        Dim objLive As EposDatabase.cInterfaces.cLiveStoreInterface
        Dim WaitingListRec As EposDatabase.cWaitingList.cWaitingListRec
        Dim objAgeCodeTickers As cAgeCountTickers
        Dim objAgeCodeEnum As IDictionaryEnumerator
        Dim objEntry As DictionaryEntry
        Dim objCancel As cTransItem
        Dim WaitingListRec2 As EposDatabase.cWaitingList.cWaitingListRec
        Dim objLoyaltyCard As cTransactionItems.cLoyaltyInfo
        Dim objTaxLine As EposDatabase.cTaxRatesRec
        Dim lLoyaltyCustomerNo As Long

        ' Without a transaction nothing below runs and nothing is logged: the result is
        ' ResultError with the no-transaction text.
        If objTransaction Is Nothing = False Then

            ' bObtainFCExternal starts True and is cleared if a foreign device record has a comms
            ' mode other than none or not used, so it stays True only when neither device is in
            ' use. It is later forced True for wastage, engineer and unattended sales. The cash
            ' lift warning near the end runs only while it is False.
            bObtainFCExternal = True

            objExternalDevices = New EposDatabase.cExternalDevices
            If bObtainFCExternal = True Then
                objExtDev = objExternalDevices.GetDeviceRec(EposDatabase.cExternalDevicesRec.eDeviceType.eDeviceForeign1)

                ' The empty Then keeps the flag; only a device that is in use clears it.
                If objExtDev.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.eNone Or objExtDev.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.eDeviceNotUsed Then

                Else
                    bObtainFCExternal = False
                End If
            End If

            If bObtainFCExternal = True Then
                ' The second device is checked only while the first was found unused, since the
                ' flag is already False otherwise.
                objExtDev2 = objExternalDevices.GetDeviceRec(EposDatabase.cExternalDevicesRec.eDeviceType.eDeviceForeign2)

                If objExtDev2.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.eNone Or objExtDev2.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.eDeviceNotUsed Then

                Else
                    bObtainFCExternal = False
                End If
            End If

            ' dChange and the change symbol start at zero and empty. The completed branch hands
            ' them to ProcessMediaFinal_Change. The short-payment branch passes them unchanged to
            ' the drawer wait.
            dChange = 0
            szChangeCurrencySymbol = String.Empty
            szTransactionGUID = objTransaction.TransactionGUID
            iTransPos = objTransaction.TransactionPos

            ' The opening log lines record the terminal, GUID, position and the flags that steer
            ' the method, so one sale can be followed through the numbered Step lines below.
            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "- Start - " & gblOptions.szVersionString & " Terminal: " & objThisECR.EcrNo & " Master: " & CStr(objThisECR.IsMaster))
            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " TransPos = " & CStr(iTransPos) & " Unattended: " & CStr(bUnattended) & " Type: " & objTransaction.TrackDescription)
            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal FromWebOrder: " & CStr(bPaymentFromWebOrder) & " IgnoreKPKV: " & CStr(bIgnoreKPKVSending) & " Source: " & CStr(eFromSource))
            ' A printer number of 0 or below takes the terminal's receipt printer, which is then
            ' used for KP sends, receipts, tickets and vouchers. With no terminal record, the
            ' number stays as passed.
            If iReceiptPrinterNo < 1 Then
                If objThisECR Is Nothing = False Then
                    iReceiptPrinterNo = objThisECR.ReceiptPrinter
                End If
            End If

            ' The result starts as ResultOK with empty text, and the short-payment branch keeps
            ' this. A caller therefore tells a finished sale from a short one by comparing
            ' m_dRoundedPayTotal with m_dRoundedSaleTotal.
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
            objRes.m_szText = String.Empty

            dRoundingTotal = Nothing
            lMediaNo = Nothing
            ' The media number and media rounding are taken only when both the media record and
            ' its line item are given; otherwise lMediaNo stays 0 and no rounding difference is
            ' added. HandleRounding gets the subtotal at the time of the media line and the refund
            ' flag. dRoundingTotal then goes to CalcPay_Sale_Change as the sale difference.
            If objMediaRec Is Nothing = False Then
                If objMediaItem Is Nothing = False Then
                    lMediaNo = objMediaRec.m_lMediaNo
                    'Check Whether Rounding Needed...
                    If objMediaRec.MediaRounding <> cMediaRec.eNumMediaRounding.eNoRounding Then
                        'Check Whether Rounding Needed...
                        objMediaRec.HandleRounding(objMediaItem.SubTotalAtTime, dRoundingTotal, objTransaction.RefundFlags.IsRefund)
                    End If
                End If
            End If

            'LoyaltyStuff
            objLoyaltyLoggedLineItem = objTransaction.GetLineItem(cTransItem.eLineTypes.eLoggedLoyalty)

            ' CalcPay_Sale_Change writes the rounded pay and sale totals straight into the result
            ' and the change into dCashTendered, which is then passed on as the tendered amount.
            ' Its returned totals are reused later for the completion calls, rooms used and
            ' SaveReceipt. The logged loyalty line fetched just before is kept for the order JSON
            ' in both branches.
            objGetTotalsResult = CalcPay_Sale_Change(objJournal, objTransaction, _
                                                        objMediaRec, objCurrentClerk, _
                                                        objRes.m_dRoundedPayTotal, objRes.m_dRoundedSaleTotal, _
                                                        dCashTendered, bUnattended, dRoundingTotal, objKeyEventArgs, _
                                                        objRearForm, lEcrLocation, eFromSource, _
                                                        objRearDisplay, objSalesBroadcast, objCCTVDevice)

            ' Diagnostic only. A non-zero sale that is not fuel or refund and has no DRS paid out
            ' is checked for uncorrected DRS total lines. A missing or empty list is logged as
            ' having no VAT lines, and the sale carries on either way.
            If objGetTotalsResult.m_dSaleTotal <> 0.0 Then
                If objGetTotalsResult.m_eTransactionSalestype <> cTransItem.eLineSaleType.meFuel And _
                   objGetTotalsResult.m_eTransactionSalestype <> cTransItem.eLineSaleType.eRefund Then
                    'Check Cash Out
                    If objGetTotalsResult.m_bHasDRSPaidOut = False Then
                        objLoopLineItems = objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eDRSTotal)
                        If objLoopLineItems Is Nothing Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 1 ** NO VAT LINES ** TOTAL: " & objGetTotalsResult.m_dSaleTotal)
                        ElseIf objLoopLineItems.Count = 0 Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 1 ** NO VAT LINES ** TOTAL: " & objGetTotalsResult.m_dSaleTotal)
                        End If
                    End If
                End If
            End If


            ' The sale completes once the rounded amount paid reaches the rounded sale total.
            ' Example: a 10.00 sale with a -0.02 rounding difference gives 9.98, and 10.00 paid
            ' gives 10.00 >= 9.98, so it completes. With 5.00 paid, it falls to the short-payment
            ' branch.
            If objRes.m_dRoundedPayTotal >= objRes.m_dRoundedSaleTotal Then

                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 1 PayTotal = " & objRes.m_dRoundedPayTotal & " SaleTotal = " & objRes.m_dRoundedSaleTotal)

                ' The transaction number and session are taken once here and passed to every later
                ' print, loyalty, ledger and history call, so all of them carry the same number.
                lTransactionNo = objTransaction.GenerateTransactionNo
                iCurrentSession = GetCurrentSession()

                ' If ProcessMediaFinal_Change leaves a return code other than ResultOK, every
                ' completion step below is skipped. Only the closing log lines then run, and the
                ' wait flags are not raised.
                ProcessMediaFinal_Change(szAppPath, lCIDTotal, dCashTendered, objMediaRec, objJournal, _
                                            objCurrentClerk, objThisECR, dRoundingTotal, objRearForm, _
                                            objRearDisplay, objSalesBroadcast, objTransaction, objCCTVDevice, objRes, dChange, szChangeCurrencySymbol)

                If objRes.m_iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                    'NOTHING
                Else

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 2 Order Type: " & CStr(eOrderType))

                    ' bIgnoreKPKVSending skips all KP sending here and both KV status updates
                    ' further down.
                    If bIgnoreKPKVSending = False Then

                        'interval printing
                        If objTransaction.IntervalFlags.Interval > 0 Then
                            'Send the kostuh
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Interval KPS Start")
                            ' An interval transaction first sends locally to the KPs. The result
                            ' is only logged, and a Nothing result is treated like nothing sent.
                            objKPResult = cPrinting.SendToKPs(objJournal, objTransaction, False, cPrinting.eKPLocalSendOptions.eSendToKPSLocal, iReceiptPrinterNo, True, True, szAppPath, objThisECR, objCurrentClerk, String.Empty, False)
                            If objKPResult Is Nothing Then
                                'nothing to do

                            ElseIf objKPResult.AnyThingSent = False Then
                                'nothing to do
                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Interval KPS Nothing To Send")
                            Else
                                'Where kostuh was sent to
                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Interval KPS Where sent to: " & objKPResult.m_iKPDocPrinted)

                            End If
                        End If
                        'interval printing

                        'first time order
                        If eOrderType = cStockNetConnection.enumOrderType.ePosTransaction Then
                            'standard order
                            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontSendGlobalKPToKitchen) = False Then
                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Normal KP Send")
                                ' A normal POS order goes to the KPs unless
                                ' eDontSendGlobalKPToKitchen is set. In that case m_objKPResult
                                ' stays Nothing and is logged as NULL just below.
                                objRes.m_objKPResult = cPrinting.SendToKPs(objJournal, objTransaction, False, cPrinting.eKPLocalSendOptions.eNone, iReceiptPrinterNo, False, True, szAppPath, objThisECR, objCurrentClerk, String.Empty, True)
                            Else
                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Not Sending To KPS As Global Flag Set")
                            End If
                        Else
                            'app order send if available
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " App Order Type: " & CStr(eOrderType))
                            ' Any other order type is always sent. The only argument that differs
                            ' from the POS send is the third one, True here.
                            objRes.m_objKPResult = cPrinting.SendToKPs(objJournal, objTransaction, True, cPrinting.eKPLocalSendOptions.eNone, iReceiptPrinterNo, False, True, szAppPath, objThisECR, objCurrentClerk, String.Empty, True)
                        End If
                        'send desktop order
                        If objRes.m_objKPResult Is Nothing Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " objNormalKPRes NULL")
                        ElseIf objRes.m_objKPResult.AnyThingSent = False Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " KPS Nothing to Send")
                        Else
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " KPS were sent to: " & objRes.m_objKPResult.m_iKPDocPrinted)
                            'log KPS to selector/extras
                            If objRes.m_objKPResult.m_arrKPsUsed Is Nothing = False Then
                                ' Each KP printer and KV screen the send used gets its own log
                                ' line under the transaction GUID.
                                For Each lKPS In objRes.m_objKPResult.m_arrKPsUsed
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Sent To KP Printer: " & lKPS)
                                Next
                            End If
                            If objRes.m_objKPResult.m_arrKVsUsed Is Nothing = False Then
                                For Each lKPS2 In objRes.m_objKPResult.m_arrKVsUsed
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Sent To KV Screen: " & lKPS2)
                                Next
                            End If
                        End If
                    Else
                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Ignore KP Sending Set")
                    End If

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 3")

                    Dim bEngineer As Boolean

                    ' An engineer clerk's receipts are printed with the second print argument
                    ' false (Not bEngineer). With no clerk, bEngineer is false.
                    If objCurrentClerk Is Nothing = False Then
                        bEngineer = objCurrentClerk.EngineerClerk
                    Else
                        bEngineer = False
                    End If

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal Loyalty Stage TransGUID = " & szTransactionGUID & " Step 4")

                    ' The loyalty stage runs after the KP send and before the drawer and receipts.
                    ' Each call gets the same transaction number and position.
                    ' HandleExternalLoyalty also takes the terminal's business date.
                    ProcessGivexMedia(objThisECR, objJournal, objTransaction, objCurrentClerk, objKeyEventArgs, objRearForm,
                                       objRearDisplay, objSalesBroadcast, objCCTVDevice, iTransPos, bUnattended, lTransactionNo)

                    ProcessLoyaltyMedia(objThisECR, objJournal, objTransaction, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                            objRearDisplay, objSalesBroadcast, objCCTVDevice, iTransPos, bUnattended, lTransactionNo)
                    ProcessEagleEyeToken(objThisECR, objJournal, objTransaction, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                               objRearDisplay, objSalesBroadcast, objCCTVDevice, iTransPos, bUnattended, lTransactionNo)
                    HandleExternalLoyalty(objThisECR, objTransaction, lTransactionNo, objThisECR.BusinessDate)
                    'Loyalty Stuff Until Here

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 5")

                    ' Drawer firing and the change popup are for attended tills only; unattended
                    ' sales skip both.
                    If bUnattended = False Then
                        objCashDrawerInfo = m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCashDrawerSettings)

                        lineType = objTransaction.TransactionSaleType

                        ' A void sale never fires the drawer. FireDrawerOnPayment is told from the
                        ' drawer settings whether to fire on EFT cash and on accounts. Its eighth
                        ' argument, False, separates this call from the soft-drawer call in the
                        ' short-payment branch.
                        If lineType = cTransItem.eLineSaleType.eVoid Then
                            'do not fire drawer for a void
                        Else
                            FireDrawerOnPayment(objTransaction, objCurrentClerk, objKeyEventArgs, _
                                                      objCashDrawerInfo.CashDrawerFlags(cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.FireOnEFTCash), _
                                                      objCashDrawerInfo.CashDrawerFlags(cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.FireOnAccounts), _
                                                      objRearDisplay, objMediaRec, False, objThisECR)

                        End If

                        ' With eShowChangeAfterPayment on, a change popup is shown. It is skipped
                        ' when the drawer settings ask for the change dialog and a drawer has
                        ' already fired, since ShowWaitDrawerClosed later passes the change to its
                        ' drawer wait form.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eShowChangeAfterPayment) = True Then
                            Dim bShowChangeDialog As Boolean = True

                            If objCashDrawerInfo.CashDrawerFlags(cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.ShowChangeDialog) = True Then
                                If m_CashDraw.TotalDrawersFired > 0 Then
                                    'drawer already fired
                                    bShowChangeDialog = False
                                End If
                            End If

                            If bShowChangeDialog = True Then
                                ' Zero change shows no popup. The popup is non-modal (NonDialog
                                ' with Show, not ShowDialog), so the method carries on at once. It
                                ' is held in m_frmChangeDlg, stays on top and closes itself after
                                ' the dialog time-out.
                                If dChange <> 0 Then
                                    'await a response
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " In ShowChangeDialog")
                                    m_frmChangeDlg = New frmMsgBox(String.Empty, cUsrTxt.Txt("Change") & ": " & FormatVal(szChangeCurrencySymbol, dChange))
                                    m_frmChangeDlg.initOK()
                                    m_frmChangeDlg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                    m_frmChangeDlg.StartPosition = FormStartPosition.CenterScreen
                                    m_frmChangeDlg.NonDialog = True
                                    m_frmChangeDlg.Show(m_ObjBaseForm)
                                    m_frmChangeDlg.BringToFront()
                                    m_frmChangeDlg.TopMost = True

                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Out ShowChangeDialog")

                                End If
                            End If
                        End If

                    End If


                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 6")

                    objPrintResult = Nothing

                    ' The last loyalty card is read before the fiscal end and printing. Its
                    ' customer number goes to the voucher printer, and the card itself to the
                    ' loyalty statement. With no card, the number stays 0.
                    objLoyaltyCard = objTransaction.GetLastLoyaltyCard
                    lLoyaltyCustomerNo = Nothing
                    If Not objLoyaltyCard Is Nothing Then
                        lLoyaltyCustomerNo = objLoyaltyCard.m_lCustomerNo
                    End If


                    ' The fiscal transaction is ended and a completion call runs before the sale
                    ' type picks which receipts to print.
                    Call EndFiscalTransaction(szAppPath, objTransaction, objThisECR, bUnattended)

                    CompleteEagleEyeTransaction(objThisECR, objTransaction, objCurrentClerk, bUnattended, iTransPos)

                    ' The sale type is read again after those calls and drives the choice between
                    ' no sale, void and every other sale.
                    lineType = objTransaction.TransactionSaleType

                    Select Case lineType
                        ' A no-sale receipt is always produced; PrintNOSaleReceipt only sets the
                        ' third argument. The result becomes objPrintResult, so SaveReceipt can
                        ' keep it.
                        Case cTransItem.eLineSaleType.eNoSale
                            If objTransaction.PrintNOSaleReceipt = True Then
                                objPrintResult = cPrinting.PrintNoSaleReceipt(objTransaction, Not bEngineer, True, objCurrentClerk, lTransactionNo, iReceiptPrinterNo, bUnattended, objThisECR, eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                            Else
                                objPrintResult = cPrinting.PrintNoSaleReceipt(objTransaction, Not bEngineer, False, objCurrentClerk, lTransactionNo, iReceiptPrinterNo, bUnattended, objThisECR, eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                            End If
                        ' A void receipt goes to the terminal's own receipt printer, not
                        ' iReceiptPrinterNo. Its result is not kept, so objPrintResult stays
                        ' Nothing and SaveReceipt is skipped for voids.
                        Case cTransItem.eLineSaleType.eVoid
                            If objTransaction.PrintVoidTransactionReceipt = True Then
                                cPrinting.PrintVoidTransactionReceipt(objTransaction, objCurrentClerk, objThisECR.ReceiptPrinter, objThisECR)
                            End If

                        Case Else
                            ' Kiosk mode forces bPrintReceipt on, whatever the caller passed,
                            ' which also keeps the ask-to-print prompt below from showing.
                            If objThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eKioskMode Then
                                'always print kiosk mode orders
                                bPrintReceipt = True
                                If bPrintReceipt = True Then
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "Print Receipt eKioskMode")
                                End If
                            End If

                            Dim bExtraPrintReceipt As Boolean = False
                            ' ReceiptsNeeded gives the copy count passed to PrintReceipt and is
                            ' handed bExtraPrintReceipt. The extra flag is then filled from
                            ' PrintExtraReceipt if still false.
                            Dim iNumReceiptsNeeded As Integer = objTransaction.ReceiptsNeeded(bExtraPrintReceipt)

                            ' Unless the caller ignores compulsory receipts, a receipt not yet
                            ' wanted becomes required when GetCompulsoryPrintReceipt says so under
                            ' the compulsory and OTS-compulsory options.
                            If bIgnoreCompulsoryReceipt = False Then
                                If bPrintReceipt = False Then
                                    bPrintReceipt = objTransaction.GetCompulsoryPrintReceipt(cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eCompulsoryReceipt), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOTSCompulsoryReceipt))
                                    If bPrintReceipt = True Then
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "Print Receipt CompulsoryPrintReceipt")
                                    End If
                                End If
                            End If

                            If bExtraPrintReceipt = False Then
                                bExtraPrintReceipt = objTransaction.PrintExtraReceipt
                            End If

                            ' The same PrintExtraReceipt value can also switch on the main
                            ' receipt, again only when compulsory receipts are not ignored.
                            If bIgnoreCompulsoryReceipt = False Then
                                If bPrintReceipt = False Then
                                    bPrintReceipt = objTransaction.PrintExtraReceipt
                                    If bPrintReceipt = True Then
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "Print Receipt PrintExtraReceipt")
                                    End If
                                End If
                            End If

                            'print receipt
                            If bUnattended = False AndAlso bPrintReceipt = False AndAlso objThisECR.PosMode <> EposDatabase.cECRRec.eNumPosMode.eKioskMode Then
                                ' The prompt shows only on an attended, non-kiosk till where
                                ' nothing so far wants a receipt and eAskToPrintReceipt is on. It
                                ' lasts 30 seconds with No as the default button, and only Yes
                                ' (button 1) prints.
                                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAskToPrintReceipt) = True Then
                                    'show popup message to user
                                    If SafeShowMsgBox(cUsrTxt.Txt("Receipt"), cUsrTxt.Txt("Print Receipt"), 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                        bPrintReceipt = True
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "Print Receipt User Selected YES From Prompt")
                                    Else
                                        bPrintReceipt = False
                                    End If
                                End If

                            End If



                            ' Next, paid ins and outs are journalled against the session taken at
                            ' the start, and PrintCorrectionsReceipt runs for each sale reaching
                            ' this branch.
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 7 Unattended = " & CStr(bUnattended) & " PrintReceipt = " & CStr(bPrintReceipt) & " CurrentPos = " & CStr(iTransPos))

                            'ok lets do paid ins
                            HandlePaidInPaidOuts(objTransaction, iCurrentSession, objThisECR)

                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8")

                            'Handle Corrections Here
                            cPrinting.PrintCorrectionsReceipt(objTransaction, objCurrentClerk, iReceiptPrinterNo, objThisECR, cLog.eLogType.eKeyLog)
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8a")

                            ' A wastage sale prints its wastage receipt in place of the normal
                            ' one. It skips the receipt, voucher, ticket, rooms and seating steps
                            ' of the Else. objPrintResult stays Nothing, so SaveReceipt does not
                            ' run.
                            If objTransaction.WastageFlags.IsWastage = True Then
                                cPrinting.PrintWastageReceipt(objTransaction, False, bPrintReceipt, bExtraPrintReceipt, objCurrentClerk, iTransPos, lTransactionNo, _
                                    iReceiptPrinterNo, bUnattended, objThisECR, eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast)

                            Else

                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8b - PrintReceipt = " & CStr(bPrintReceipt) & " PrinterNo = " & CStr(iReceiptPrinterNo) & " Extra = " & CStr(bExtraPrintReceipt))
                                ' The send type starts as printer with no address. Only an
                                ' attended till that is printing gets the print-or-e-mail
                                ' question, and a None answer turns printing off.
                                eNumSendType = cPrinting.eNumSendType.ePrinter
                                szSendData = String.Empty
                                If bPrintReceipt = True AndAlso bUnattended = False Then
                                    GetPrintEmailType(objTransaction, eNumSendType, szSendData, bUnattended)
                                    If eNumSendType = cPrinting.eNumSendType.eNone Then
                                        bPrintReceipt = False
                                    End If
                                End If

                                ' PrintReceipt is called even when bPrintReceipt is false. Its
                                ' result is kept in objPrintResult either way, and that result
                                ' feeds SaveReceipt, the unattended receipt text and the live
                                ' store save.
                                objPrintResult = cPrinting.PrintReceipt(objTransaction, Not bEngineer, bPrintReceipt, bExtraPrintReceipt, objCurrentClerk, iTransPos, iNumReceiptsNeeded, lTransactionNo, cGlobalOptions.GetOption.m_eReceiptTaxFormat, _
                                    iReceiptPrinterNo, True, True, False, objThisECR, eNumSendType, szSendData, Now, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, False)

                                ' An e-mail failure is shown only on an attended till.
                                If objPrintResult.EmailFailed = True Then
                                    If bUnattended Then
                                    Else
                                        SafeShowMsgBox("Email Error", "Failed To Send Email", 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                    End If
                                End If

                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8c1")

                                ' Unattended sales get the receipt rendered as text in
                                ' m_szReceiptText, for the caller's printer model with CR line
                                ' ends.
                                If bUnattended = True Then
                                    If objPrintResult Is Nothing = False AndAlso objPrintResult.PrintDocument Is Nothing = False Then
                                        objRes.m_szReceiptText = objPrintResult.PrintDocument.PrintText(Nothing, ePrintTextPrinterType, False, cPrintDocument.eFormatLineEndMarker.eCr)
                                    End If
                                End If

                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8c2")

                                ' When no receipt was printed and ePrintLoyaltyHistoryPrompt is
                                ' on, PrintLoyaltyStatement is called with a fresh Nothing
                                ' document and the last loyalty card, which may itself be Nothing.
                                If bPrintReceipt = False Then
                                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrintLoyaltyHistoryPrompt) = True Then
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8d")

                                        objCPrintDoc = Nothing

                                        cPrinting.PrintLoyaltyStatement(objCPrintDoc, objLoyaltyCard, True, iReceiptPrinterNo, objTransaction, objCurrentClerk, objThisECR)
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8e")
                                    End If
                                End If

                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8f")

                                Dim bPrintVouchers As Boolean = False
                                ' Vouchers print for eUndetermined sources on attended tills and
                                ' for electronic baskets always. The parameter default, Unknown,
                                ' matches neither case, so callers that leave out eFromSource
                                ' print none.
                                Select Case eFromSource
                                    Case cTransItem.eAddSource.eUndetermined
                                        If bUnattended = False Then
                                            bPrintVouchers = True
                                        End If
                                    Case cTransItem.eAddSource.eElectronicBasket
                                        bPrintVouchers = True

                                End Select

                                If bPrintVouchers = True Then
                                    ' The voucher printer is built for this sale's printer, clerk,
                                    ' transaction number, loyalty customer number and terminal,
                                    ' and is used for one PrintVouchers call.
                                    Call New cVoucherPrinting(objTransaction, iReceiptPrinterNo, objCurrentClerk, lTransactionNo, szAppPath, lLoyaltyCustomerNo, objThisECR).PrintVouchers(True, True)
                                End If

                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8g")

                                cPrinting.PrintGiftCardSale(objTransaction, objCurrentClerk, lTransactionNo, iReceiptPrinterNo, objThisECR)

                                ' Each distinct extra printer among the rooms used gets one
                                ' extra-rooms receipt, because the Hashtable drops repeats.
                                ' Example: rooms with extra printers 3, 3 and 5 print once on 3
                                ' and once on 5, in the Hashtable's own order.
                                If objGetTotalsResult.m_arrRoomsUsed Is Nothing = False AndAlso objGetTotalsResult.m_arrRoomsUsed.Count > 0 Then
                                    objExtraRooms = New Hashtable
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8h")

                                    For Each objRoomsUsed In objGetTotalsResult.m_arrRoomsUsed
                                        If objExtraRooms.ContainsKey(objRoomsUsed.m_iRoomExtraPrinter) = False Then
                                            objExtraRooms.Add(objRoomsUsed.m_iRoomExtraPrinter, objRoomsUsed.m_iRoomExtraPrinter)
                                        End If
                                    Next

                                    objERPEN = objExtraRooms.GetEnumerator
                                    While objERPEN.MoveNext
                                        objHEntry1 = objERPEN.Current
                                        Call cPrinting.PrintExtraRoomsReceipt(objTransaction, objCurrentClerk, CInt(objHEntry1.Value), iTransPos, lTransactionNo, bUnattended, objThisECR, eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                                    End While
                                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8i")
                                End If

                                ' Tickets print on the receipt printer, with the macro flag taken
                                ' from the key event arguments.
                                Call cPrinting.PrintTickets(objTransaction, iReceiptPrinterNo, szAppPath, objThisECR, objCurrentClerk, True, objKeyEventArgs.FromMacro, bUnattended)
                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8j")


                                ' The seating area is looked up in the cache by the transaction's
                                ' area number. An area not found prints nothing more.
                                objSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(CLng(objTransaction.SeatingArea))
                                If objSeatingAreasRec Is Nothing = False Then
                                    Dim bPrintReceipt2 As Boolean = False
                                    ' The area's mode decides a second receipt. Always prints.
                                    ' Never prints only when TransactionChanged is true. Prompt
                                    ' does not print here, and any other mode leaves it false.
                                    Select Case objSeatingAreasRec.TransPrintMode
                                        Case cSeatingAreasRec.eTransactionReceiptPrint.ePrintAlways
                                            bPrintReceipt2 = True
                                        Case cSeatingAreasRec.eTransactionReceiptPrint.ePrintNever
                                            bPrintReceipt2 = objTransaction.TransactionChanged
                                        Case cSeatingAreasRec.eTransactionReceiptPrint.ePrintPrompt
                                            bPrintReceipt2 = False

                                    End Select

                                    If bPrintReceipt2 = True Then
                                        If objJournal Is Nothing = False Then
                                            objJournal.ModeText = "Printing Receipt"
                                        End If
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8m")
                                        ' That receipt goes to the area's own printer with no
                                        ' clerk and zero counts and numbers. The journal shows
                                        ' "Printing Receipt" only while it prints, and the result
                                        ' is not kept.
                                        cPrinting.PrintReceipt(objTransaction, True, True, False, Nothing, 0, 0, 0, cGlobalOptions.GetOption.m_eReceiptTaxFormat, CInt(objSeatingAreasRec.TransPrinterNo), False, True, False, objThisECR, eNumSendType.ePrinter, String.Empty, Date.Now, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, False)
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 8n")
                                        If objJournal Is Nothing = False Then
                                            objJournal.ModeText = String.Empty
                                        End If
                                    End If
                                End If
                            End If
                    End Select

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 9")


                    ' The receipt is saved only with a print result and a clerk, so voids and
                    ' wastage sales are never saved here.
                    If objTransaction Is Nothing = False AndAlso objCurrentClerk Is Nothing = False AndAlso objPrintResult Is Nothing = False Then
                        Call SaveReceipt(szAppPath, objThisECR, objPrintResult, objTransaction, objGetTotalsResult, objCurrentClerk, lTransactionNo, iTransPos, bUnattended)
                    End If

                    ' The sub-transaction is ended before loyalty info, cashless info and the
                    ' completion calls run.
                    objTransaction.EndSubTransaction()

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 10")

                    ' Loyalty info is sent with the session taken at the start. Cashless info and
                    ' the chain of completion calls follow, several of them given the sale total
                    ' from CalcPay_Sale_Change plus the transaction number or position.
                    Call SendLoyaltyInfo(objThisECR, objTransaction, iTransPos, lTransactionNo, True, cLog.eLogType.eKeyLog, iCurrentSession)

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 10a")

                    Me.SendCashLessInfo(objThisECR, objTransaction, iTransPos, lTransactionNo)

                    CompletePepperTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended)

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 12")

                    CompleteiCouponTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended, lTransactionNo, iTransPos, objThisECR.BusinessDate, objRearForm)

                    CompleteXMLTransaction(objThisECR, ObjBaseForm, objTransaction, bUnattended, lTransactionNo, iTransPos, objThisECR.BusinessDate)

                    CompleteEmployeePointsTransaction(objThisECR, objTransaction, objCurrentClerk, bUnattended, iTransPos)

                    CompleteYOYOTransaction(objThisECR, objTransaction, objMediaRec, objCurrentClerk, lTransactionNo, bUnattended, iTransPos)

                    Complete5LoyaltyTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended, lTransactionNo, iTransPos)

                    CompleteComoTransaction(objThisECR, objTransaction, bUnattended, iTransPos)
                    CompleteLogicGroupTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended, szTransactionGUID, iTransPos)

                    CompleteAtreemoLoyaltyTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended, szTransactionGUID, iTransPos, lTransactionNo, objRearForm)

                    CompleteNeonTransaction(objThisECR, objTransaction, lTransactionNo, objGetTotalsResult.m_dSaleTotal)

                    CompleteThankQTransaction(objThisECR, objTransaction, lTransactionNo, objGetTotalsResult.m_dSaleTotal)

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 12aa")

                    ' Unless KP/KV sending is ignored, the KV status becomes tendered for every
                    ' completed sale. The single-transaction path below later sets it to closed.
                    If bIgnoreKPKVSending = False Then
                        cPrinting.UpdateKVStatus(szAppPath, objTransaction, cKVDocument.enumQSRStatus.eTendered, objThisECR, objCurrentClerk, Nothing, False)
                    End If
                    Dim szPrintData As String = ""
                    ' When an order print mode is set, the order JSON carries m_szReceiptText,
                    ' which only unattended sales have filled above.
                    If eOrderPrintMode Then
                        szPrintData = objRes.m_szReceiptText
                    End If
                    ' Order JSON is built only in two cases. A logged loyalty order uses its
                    ' order, user, line key and location IDs. An order type other than a POS
                    ' transaction uses the order type, track type and offset. A plain POS sale
                    ' leaves m_szOrderJSON unset.
                    If objLoyaltyLoggedLineItem Is Nothing = False Then
                        objRes.m_szOrderJSON = objTransaction.CreateOrderJSON(objLoyaltyLoggedLineItem.OrderID, objLoyaltyLoggedLineItem.UserID, iTransPos, objLoyaltyLoggedLineItem.PepperLineKey, objLoyaltyLoggedLineItem.PepperLocationID, String.Empty, Nothing, False, False, Nothing, 1, 0, 0, String.Empty, 0, gblOptions.szVersionString, szPrintData, Nothing)
                    ElseIf eOrderType <> cStockNetConnection.enumOrderType.ePosTransaction Then
                        'ok order from other source and we need to end it ok to let go
                        'need to communicate with../
                        objRes.m_szOrderJSON = objTransaction.CreateOrderJSON("", "", iTransPos, "", "", String.Empty, Nothing, False, False, Nothing, eOrderType, objTransaction.TrackType, objTransaction.Offset, String.Empty, 0, gblOptions.szVersionString, szPrintData, Nothing)
                    End If
                    ' With more than one open transaction, the clerk is never logged off. The sale
                    ' is sent to the ledger with the same arguments as the single-transaction
                    ' branch, then ended, and on success its sub-track is removed through
                    ' cTracking.
                    If objTransaction.OpenTransactionCount > 1 Then
                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal OpenTransactionCount = " & objTransaction.OpenTransactionCount)
                        bClerkLogoffAfterSale = False

                        'SEND IT TO LEDGER WE NEED TO ADD IT TO THE OPEN STRING BUT NOT FINISH IT...GOOD LUCK..

                        Dim iTransNo As Integer = objTransaction.TransactionPos
                        Call New cSendLedgerTransaction(objTransaction, iTransPos, _
                                                        lTransactionNo, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                        objThisECR.EcrNo, objTransaction.TransactionGUID, iCurrentSession).Start()


                        ' EndTransaction is called with its fourteenth argument True here and
                        ' False in the single-transaction branch. The other arguments match, with
                        ' print and interval options taken from the global flags.
                        objEndTransResult = EndTransaction(objTransaction, objJournal, CurrencySymbolFormatted, _
                                                                objCurrentClerk, objThisECR, objRearForm, _
                                                                objThisECR.BusinessDate, _
                                                                objRearDisplay, objSalesBroadcast, objCCTVDevice, True, szAppPath, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrintTotalsOnFirst), True, _
                                                                lTransactionNo, True, objKeyEventArgs.SecurityClerkOverride, bUnattended, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrintReceiptOnCondimentChange), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRemoveVoidFromInterval), iCurrentSession, eFromSource)
                        'Should Not Get Error Here

                        If objEndTransResult.m_bError Then
                            'ok print out error

                            If bUnattended = False Then
                                ' An error from EndTransaction halts an attended till through
                                ' ShowPosHaltError. Unattended, the error is not shown, and
                                ' m_objEndTransResult stays unset either way.
                                ShowPosHaltError("Transaction Error", objEndTransResult.m_szError)
                            End If
                            'nothing to do but to stop the POS
                        Else

                            objRes.m_objEndTransResult = objEndTransResult

                            ' Only on success: a notification is sent, the sub-track removed and
                            ' the tracking connection closed.
                            Dim mytracking As cTracking = New cTracking()
                            mytracking.SendNotification(objTransaction, True, lMediaNo, bUserPressedMedia, objCurrentClerk, objThisECR, _
                                                 objNotifications, szAppPath, bUnattended, gblOptions.szVersionString)
                            mytracking.RemoveSubTrack(objTransaction, ObjBaseForm, objCurrentClerk, lMediaNo, bUserPressedMedia, _
                                                  objJournal, objThisECR, szAppPath, bUnattended, True, iTransPos)
                            mytracking.Disconnect()

                        End If
                    Else

                        ' Each uncorrected seats line that has a seating area and has not been
                        ' written yet becomes a waiting list record keyed by the line's key. The
                        ' record holds the covers, bill number, TrackName as customer and the line
                        ' description as phone number. The table number is set only for
                        ' seating-area tracks, from the transaction offset.
                        objLoopLineItems = objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eTransactionSeats)
                        If objLoopLineItems Is Nothing = False Then
                            For Each objLoopLineItem In objLoopLineItems
                                If objLoopLineItem.SeatingArea > 0 AndAlso objLoopLineItem.Updated = False Then
                                    WaitingListRec = New EposDatabase.cWaitingList.cWaitingListRec(objLoopLineItem.Key)
                                    WaitingListRec.m_iAreaNo = CInt(objLoopLineItem.SeatingArea)
                                    WaitingListRec.m_iCovers = objTransaction.Covers(True)
                                    If objTransaction.TrackType = cTransaction.eTrackType.eTransactionHistorySeatingArea Then
                                        WaitingListRec.m_lTableNo = objTransaction.Offset
                                    End If

                                    If objLoopLineItem.BillNo > 0 Then
                                        WaitingListRec.m_szBillNo = CStr(objLoopLineItem.BillNo)
                                    End If

                                    WaitingListRec.m_szCustomerName = objTransaction.TrackName
                                    WaitingListRec.m_szPhoneNo = objLoopLineItem.Description
                                    ' Updated is set only when the save reports success, so a line
                                    ' whose save failed stays eligible on a later pass.
                                    If WaitingListRec.SaveWithGUIDIfNotExist = True Then
                                        objLoopLineItem.Updated = True
                                    End If
                                End If

                            Next
                        End If

                        ' When the cancel-seat line is not error-corrected and names a seating
                        ' area, a waiting list record keyed by its line key is saved. Its pager ID
                        ' is taken from the line's offset.
                        objCancel = objTransaction.GetLineItem(cTransItem.eLineTypes.eCancelSeat)
                        If objCancel Is Nothing = False Then
                            If objCancel.ErrorCorrected = False Then
                                If objCancel.SeatingArea > 0 Then
                                    WaitingListRec2 = New EposDatabase.cWaitingList.cWaitingListRec(CStr(objCancel.LineKey))
                                    WaitingListRec2.m_iAreaNo = CInt(objCancel.SeatingArea)
                                    WaitingListRec2.m_iCovers = objTransaction.Covers(True)
                                    If objTransaction.TrackType = cTransaction.eTrackType.eTransactionHistorySeatingArea Then
                                        WaitingListRec2.m_lTableNo = objTransaction.Offset
                                    End If
                                    WaitingListRec2.m_szCustomerName = objTransaction.TrackName
                                    WaitingListRec2.m_lPagerID = objCancel.Offset
                                    WaitingListRec2.SaveWithGUID()
                                End If
                            End If
                        End If

                        ' The KV status moves to closed, after the tendered update above.
                        If bIgnoreKPKVSending = False Then
                            cPrinting.UpdateKVStatus(szAppPath, objTransaction, cKVDocument.enumQSRStatus.eClosed, objThisECR, objCurrentClerk, Nothing, False)
                        End If

                        ' The table interface completion runs only in this single-transaction
                        ' path; the ledger send matches the multi-transaction path.
                        CompleteTableInterfaceTransaction(objThisECR, objTransaction, objGetTotalsResult.m_dSaleTotal, objCurrentClerk, bUnattended, lTransactionNo)
                        Call New cSendLedgerTransaction(objTransaction, iTransPos, _
                                                        lTransactionNo, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                        objThisECR.EcrNo, objTransaction.TransactionGUID, iCurrentSession).Start()

                        ' Pass control info is sent unless eKVNoPasschangeUpdateSend is set.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eKVNoPasschangeUpdateSend) = False Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal SendPassControlInfo Start")
                            Dim PassControl As New cKVPassControl(szAppPath, objThisECR, objTransaction, gblOptions.szVersionString)
                            PassControl.Start()
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal SendPassControlInfo End")
                        End If

                        'end KVs stuff

                        Dim iTransNo As Integer = objTransaction.TransactionPos

                        ' Any age ticker whose LastDay differs from today's day of the month is
                        ' reset first; then every ticker's TransCount goes up by one for this
                        ' sale. Example: a ticker with LastDay 14 seen on the 15th is reset and
                        ' then counts this sale.
                        If m_collAgeTransCounters Is Nothing = False Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal AgeTransCounters")

                            objAgeCodeEnum = m_collAgeTransCounters.GetEnumerator

                            While objAgeCodeEnum.MoveNext
                                objEntry = objAgeCodeEnum.Current
                                objAgeCodeTickers = DirectCast(objEntry.Value, cAgeCountTickers)
                                If objAgeCodeTickers.LastDay <> Date.Now.Day Then
                                    'day has been changed..reset tickers
                                    objAgeCodeTickers.Reset()
                                End If
                                objAgeCodeTickers.TransCount += 1
                            End While
                        End If

                        ' The refusal counters get the same day check and count.
                        If m_collResfusalTransCounters Is Nothing = False Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal ResfusalTransCounters")

                            objAgeCodeEnum = m_collResfusalTransCounters.GetEnumerator

                            While objAgeCodeEnum.MoveNext
                                objEntry = objAgeCodeEnum.Current
                                objAgeCodeTickers = DirectCast(objEntry.Value, cAgeCountTickers)
                                If objAgeCodeTickers.LastDay <> Date.Now.Day Then
                                    'day has been changed..reset tickers
                                    objAgeCodeTickers.Reset()
                                End If
                                objAgeCodeTickers.TransCount += 1
                            End While
                        End If

                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 13")
                        ' Interval drinks totals are recorded before the transaction ends. A
                        ' failure is shown on attended tills only and does not stop the sale.
                        Dim bResultCode2 As Boolean = objTransaction.RecordIntervalDrinksTotals(objCurrentClerk, szAppPath)
                        If bResultCode2 = False Then
                            If bUnattended = False Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Open Interval Drinks Report"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                'nothing to do...report should auto reinit when print is clicked but if not user needs to exit modes
                            End If
                        End If


                        ' EndTransaction for the single-transaction path. On error an attended
                        ' till halts, and the result goes into objRes only on success.
                        objEndTransResult = EndTransaction(objTransaction, objJournal, CurrencySymbolFormatted, _
                                                            objCurrentClerk, objThisECR, objRearForm, _
                                                            objThisECR.BusinessDate, _
                                                            objRearDisplay, objSalesBroadcast, objCCTVDevice, True, szAppPath, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrintTotalsOnFirst), False, _
                                                            lTransactionNo, True, objKeyEventArgs.SecurityClerkOverride, bUnattended, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePrintReceiptOnCondimentChange), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRemoveVoidFromInterval), iCurrentSession, eFromSource)
                        If objEndTransResult.m_bError Then
                            'ok print out error

                            If bUnattended = False Then
                                ShowPosHaltError("Transaction Error", objEndTransResult.m_szError)
                            End If
                            'nothing to do but to stop the POS
                        Else
                            objRes.m_objEndTransResult = objEndTransResult
                        End If


                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 13a")

                        ' The live store save runs only when that interface exists with a
                        ' non-empty URL and the transaction is neither engineer nor training. It
                        ' receives objPrintResult, which is Nothing for voids and wastage.
                        objLive = DirectCast(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.eLiveStoreInterface), cInterfaces.cLiveStoreInterface)

                        If Not (objLive Is Nothing) Then

                            If Not (objLive.URL.Length = 0) Then


                                If objTransaction Is Nothing = False Then
                                    If objTransaction.EngineerTrack = False AndAlso _
                                       objTransaction.TrainingTrack = False Then

                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 10c")

                                        Dim objLiveStore As New cLiveStore(szAppPath, gblOptions.szVersionString)
                                        objLiveStore.SaveLiveStoreTransaction(objThisECR, objThisECR.BusinessDate, objCurrentClerk, objPrintResult, objTransaction, szAppPath, lTransactionNo, iCurrentSession)

                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 10d")
                                    End If
                                End If

                            End If
                        End If

                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 14")

                        If objJournal Is Nothing = False Then
                            objJournal.ModeText = String.Empty
                        End If


                        ' Unattended, only a POS-transaction order on a transaction history track
                        ' logs the clerk off.
                        If bUnattended = True Then
                            bClerkLogoffAfterSale = False
                            If eOrderType = cStockNetConnection.enumOrderType.ePosTransaction Then

                                If objTransaction.TrackType = cTransaction.eTrackType.eTransactionHistory Then
                                    bClerkLogoffAfterSale = True
                                End If

                            End If

                        Else


                            ' Attended: a logged-on clerk (ClerkID above 0) is logged off unless a
                            ' security record says not to, and a missing security record means log
                            ' off. No clerk at all also means log off. A clerk with ClerkID 0 or
                            ' below keeps the default False.
                            If objCurrentClerk Is Nothing = False Then
                                If objCurrentClerk.ClerkID > 0 Then

                                    If objClerkSecurity Is Nothing Then
                                        bClerkLogoffAfterSale = True
                                    Else
                                        If objClerkSecurity.m_bLogoffClerkAfterSale = True Then
                                            bClerkLogoffAfterSale = True
                                        Else
                                            bClerkLogoffAfterSale = False
                                        End If

                                    End If

                                End If
                            Else
                                bClerkLogoffAfterSale = True
                            End If

                            ' The terminal's setting then overrides in either direction, and a
                            ' wastage sale logs off even when the terminal says never.
                            Select Case objThisECR.ClerkLogoffAfterSale
                                Case cECRRec.eClerkLogoffAfterSale.eAlwaysLogoff
                                    bClerkLogoffAfterSale = True
                                Case cECRRec.eClerkLogoffAfterSale.eNeverLogoff
                                    bClerkLogoffAfterSale = False
                            End Select

                            If objTransaction.WastageFlags.IsWastage = True Then
                                bClerkLogoffAfterSale = True
                            End If

                        End If
                    End If

                    ' Overrides are reset and the sale is marked cashed off in both paths.
                    ResetOverrides(objThisECR, bUnattended)

                    objTransaction.SaleCashedOff = True

                    ' Wastage, engineer and unattended sales set bObtainFCExternal, which keeps
                    ' CheckCashLiftWarning from running at the end.
                    If objTransaction.WastageFlags.IsWastage = True Then
                        bObtainFCExternal = True
                    End If

                    If objTransaction.EngineerTrack = True Then
                        bObtainFCExternal = True
                    End If

                    If bUnattended = True Then
                        bObtainFCExternal = True
                    End If
                    ' The tax totals are copied line by line into the result for the caller.
                    For Each objTaxLine In objTransaction.GetTaxTotals.Items
                        objRes.m_arrTaxLines.Add(objTaxLine)
                    Next

                    objTracking = New cTracking()

                    Dim bRemovedWaitingListEntriesAndTracking As Boolean = False

                    ' The kiosk completion event carries bFromVoid as its time-out flag, along
                    ' with the bill number.
                    objEvent = New kioskModeSaleCompleteEventArgs
                    objEvent.m_bTimeout = bFromVoid
                    If objTransaction Is Nothing = False Then
                        objEvent.m_lBillNo = objTransaction.BillNo
                    End If

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " TransPos: " & iTransPos & " OrderType: " & CStr(eOrderType) & " PaymentFromWebOrder = " & CStr(bPaymentFromWebOrder) & " Step 15")
                    ' A web-order payment never calls RemoveTrack. With no open transactions left,
                    ' it writes pending sales and counts as removed, so the clean-up below runs
                    ' without SetTransToNULL. With open transactions, nothing happens here.
                    If bPaymentFromWebOrder = True Then
                        'ok do not remove ticket...
                        If objTransaction.OpenTransactionCount < 1 Then
                            WritePendingSales(objTransaction, szAppPath, objThisECR, objThisECR.BusinessDate, True, objThisECR.SendSalesToTerminal, lTransactionNo, objCurrentClerk, True, False, False)
                            bRemovedWaitingListEntriesAndTracking = True
                        End If
                    Else
                        If objTransaction.OpenTransactionCount < 1 Then

                            SetJournalMessage(objJournal, cUsrTxt.Txt("Removing Transaction"), False)

                            Dim objStoreTrackResult As cTracking.cStoreTrackResult
                            ' For other sales with no open transactions, the track is removed
                            ' using the logoff decision. Only an eOK status lets the clean-up
                            ' below run, and a journal message shows while it works.
                            objStoreTrackResult = RemoveTrack(objTracking, objTransaction, bClerkLogoffAfterSale, ObjBaseForm, lTransactionNo, objCurrentClerk, _
                                            True, lMediaNo, bUserPressedMedia, objJournal, m_objBillLodege, m_objPosError, objThisECR, _
                                            objNotifications, szAppPath, bUnattended, iCurrentSession)

                            If Not objStoreTrackResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                bRemovedWaitingListEntriesAndTracking = False
                            Else
                                bRemovedWaitingListEntriesAndTracking = True
                            End If

                            SetJournalMessage(objJournal, String.Empty, False)

                        Else
                            ' With transactions still open, a track update is sent only if a track
                            ' file was already sent.
                            If objTransaction.TrackFileSent.Length > 0 Then
                                Call EposDatabase.cTrackingMaster.SendTrackUpdateMessage(szAppPath, objTransaction, objThisECR, iCurrentSession)
                            End If
                        End If

                    End If

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 15a")

                    objTracking.Disconnect()


                    ' Attended tills wait for fired drawers to close, with the change shown,
                    ' before condiment mode is left.
                    If bUnattended = False Then
                        ShowWaitDrawerClosed(szAppPath, objRearDisplay, szChangeCurrencySymbol, dChange, objThisECR, objCurrentClerk, iCurrentSession)
                    End If

                    If bUnattended = False Then
                        If CurrentMode = EngineEnums.eMode.eCondmentMode Then

                            Call ExitCurrentMode(objTransaction)
                        End If
                    End If

                    ' After this log line the transaction is written to history, whatever the
                    ' removal outcome. A store error is shown only on attended tills.
                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 17")

                    'ok we can now write out transaction...then delete..
                    objTransHistoryResult = New cTransHistory().StoreNewTrans(objTransaction, szAppPath, lTransactionNo, bUnattended, iTransPos, objCurrentClerk)
                    If bUnattended = True Then

                    Else
                        If objTransHistoryResult.m_bError = True Then
                            SafeShowMsgBox("Store Transaction Error", objTransHistoryResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If


                    ' Clean-up needs no open transactions and a successful removal, or the
                    ' pending-sales write of a web order.
                    If objTransaction.OpenTransactionCount < 1 Then
                        If bRemovedWaitingListEntriesAndTracking = True Then
                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 18")
                            If bPaymentFromWebOrder = False Then
                                SetTransToNULL(szAppPath, objTransaction, "ProcessMediaFinal")
                            End If
                            If objJournal Is Nothing = False Then
                                objJournal.ClearAllHeaders()
                            End If

                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 19")

                            ' Everything from here to the wait cursor being cleared is for
                            ' attended, non-web sales.
                            If bUnattended = False AndAlso bPaymentFromWebOrder = False Then

                                ' Payment-screen sales leave payment mode first. Kiosk tills then
                                ' raise OnkioskModeSaleComplete with the event built above.
                                If bFromPaymentScreen = True Then
                                    'set mode back to gotototalorpay
                                    Call DoExitModeEvent(objTransaction)

                                End If

                                If objThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eKioskMode Then
                                    RaiseEvent OnkioskModeSaleComplete(Me, objEvent)
                                End If

                                If ObjBaseForm Is Nothing = False Then
                                    ObjBaseForm.SafeShowWaitCursor(True)
                                End If

                                If objCurrentClerk Is Nothing = False Then
                                    If objCurrentClerk.ClerkID > 0 Then
                                        'clerk is logged on
                                        cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 20")
                                        ' A logged-on clerk is logged off when the decision says
                                        ' so. Otherwise, an attended non-engineer clerk is still
                                        ' logged off if the application drive has 1 MB or less
                                        ' free. The result, though OK, then carries a "System
                                        ' Error" text flagged for display. A disk check error
                                        ' skips this test.
                                        If bClerkLogoffAfterSale = True Then


                                            Call LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogOff, False, False, True, True, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTransaction, "ProcessMediaFinal", objThisECR, False)
                                        Else
                                            Dim bAlreadyLoggedOff As Boolean = False
                                            If bUnattended = False Then
                                                If objCurrentClerk.EngineerClerk = False Then
                                                    Dim objFreeDisk As NativeMethods.FreeDiskSpaceMBResult = NativeMethods.FreeDiskSpaceMB(gblOptions.szAppPath)

                                                    If objFreeDisk.m_bError = False Then
                                                        If objFreeDisk.m_dFreeMB <= 1 Then

                                                            objRes.m_szMsgBoxTitleText = "System Error"
                                                            objRes.m_bShowTextIfOKResult = True
                                                            objRes.m_szText = "Logged Off As Disk Space Low"

                                                            Call LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogOff, False, False, True, True, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTransaction, "ProcessMediaFinal", objThisECR, False)
                                                            bAlreadyLoggedOff = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If bAlreadyLoggedOff = True Then
                                                'nothing to do
                                            Else
                                                ' A clerk who stays logged on returns to the home
                                                ' screen and gets their transaction history track.
                                                ' objTransaction is ByRef and is replaced with that
                                                ' track, so the caller continues on the new one.
                                                Call ReturnToHomeScreen(objTransaction)

                                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 21")


                                                SetJournalMessage(objJournal, cUsrTxt.Txt("Getting Transaction"), False)
                                                Dim objGetTrackResult As cTracking.cGetTrackResult
                                                objGetTrackResult = objTracking.GetTrack(objJournal, False, EposDatabase.cTransaction.eTrackType.eTransactionHistory, objCurrentClerk.ClerkID, True, False, objCurrentClerk.TrainingClerk, _
                                                                    m_objStatusBarTop, m_objStatusBarBottom, -1, _
                                                                    ObjBaseForm, String.Empty, String.Empty, False, True, objCurrentClerk.EngineerClerk, _
                                                                    Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, _
                                                                    objTransaction, objThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "ProcessMediaFinal", iCurrentSession, gblOptions.szAppPath)

                                                objTransaction = objGetTrackResult.m_objTrans
                                                SetJournalMessage(objJournal, String.Empty, False)

                                                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 22")

                                                If objTransaction Is Nothing = False Then
                                                    objTransaction.RefreshJournalOnNextKey = True
                                                Else
                                                    ' If no track comes back, the clerk is logged off
                                                    ' under the ProcessMediaFinal2 tag.
                                                    SetJournalMessage(objJournal, cUsrTxt.Txt("Failed To Get Transaction"), False)
                                                    Call LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogOff, _
                                                                     False, False, True, True, True, objRearForm, bUnattended, _
                                                                     objRearDisplay, _
                                                                     objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTransaction, "ProcessMediaFinal2", objThisECR, False)


                                                    SetJournalMessage(objJournal, String.Empty, False)
                                                End If

                                                ' The journal then shows the change as its subtotal,
                                                ' with the change currency symbol.
                                                If objJournal Is Nothing = False Then
                                                    objJournal.ChangeCurrencySymbol = szChangeCurrencySymbol
                                                    objJournal.SubTotalAsChange = True
                                                    objJournal.SubTotal = CDbl(dChange)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' Kiosk tills clear the journal items after each sale.
                                If objThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eKioskMode Then
                                    If objJournal Is Nothing = False Then
                                        objJournal.ClearItems()

                                    End If
                                End If

                                If ObjBaseForm Is Nothing = False Then
                                    ObjBaseForm.SafeShowWaitCursor(False)
                                End If
                            End If

                            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 23")
                            ' The cash lift warning runs only when bObtainFCExternal stayed False.
                            If bObtainFCExternal = False Then
                                CheckCashLiftWarning(bUnattended)
                            End If
                        ElseIf bFromPaymentScreen = True Then
                            ' When removal failed but the sale came from the payment screen, the
                            ' subtotal lines are removed and payment mode exited, leaving the
                            ' transaction in place.
                            objTransaction.RemoveSubTotalLines(szAppPath, cLog.eLogType.eNone, _
                                                                objJournal, CurrencySymbolFormatted, objMediaItem, _
                                                                objCurrentClerk, objThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                            Call DoExitModeEvent(objTransaction)

                        End If
                    Else
                        ' With open transactions remaining, the next one becomes current and fills
                        ' the journal. Attended tills redo the subtotal and, on the payment
                        ' screen, show page 1 of the payment keyboard.
                        objTransaction.SaleCashedOff = True
                        objTransaction.MoveNextTransaction()
                        objTransaction.FillJournal(objJournal, True, objThisECR, False, cTransaction.eJournalAddTypes.eNone, objRearForm)
                        If bUnattended = False Then
                            PrepareSubTotal(objJournal, szAppPath, False, objTransaction, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisECR, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.eNone)
                            If CurrentMode = EngineEnums.eMode.ePaymentScreen AndAlso m_objMainKeyboard Is Nothing = False Then
                                m_objMainKeyboard.CurrentPage = 1
                                SafeInitPaymentKeyboard(objJournal, True, False, objTransaction)
                            End If
                        End If
                    End If

                    objTracking.Disconnect()

                    cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "In ProcessMediaFinal TransGUID = " & szTransactionGUID & " Step 24")
                End If
            Else

                ' Short payment: the log records both totals and the return code, which is still
                ' ResultOK here.
                cLog.Log(szAppPath, cLog.eLogType.eKeyLog, ">> Trans NOT Complete TransGUID = " & szTransactionGUID & _
             " RoundedPayTotal: " & objRes.m_dRoundedPayTotal & _
             " RoundedSaleTotal: " & objRes.m_dRoundedSaleTotal & _
             " Unattended: " & CStr(bUnattended) & _
             " CurrentMode: " & CStr(CurrentMode) & _
             " RetCode: " & CStr(objRes.m_iRetCode))


                ' Is it a sale and unattended then print a duplicate receipt
                Dim szPrintData As String = ""
                ' An unattended sale with an order print mode has a bill rendered as text
                ' (standard view, CRLF line ends) for the order JSON.
                If bUnattended AndAlso eOrderPrintMode Then
                    Dim objPrintRes As cPrinting.cPrintResult = cPrinting.PrintBill(Nothing, objTransaction, 1, False, objCurrentClerk, True, cPrinting.eStubPrintOptions.eNone, True, 0, 0, Nothing, False, False, objThisECR, eNumSendType.ePrinter, InterNetOK, Nothing, Nothing, Nothing, True, False)
                    If objPrintRes.PrintDocument IsNot Nothing Then
                        szPrintData = objPrintRes.PrintDocument.PrintText(Nothing, EposDatabase.cPrinters.eNumPrinterModels.eSTD_View, False, cPrintDocument.eFormatLineEndMarker.eCRLF)
                    End If
                End If
                ' The order JSON follows the same rules as the completed path, except that the
                ' eighth argument is True.
                If objLoyaltyLoggedLineItem Is Nothing = False Then
                    objRes.m_szOrderJSON = objTransaction.CreateOrderJSON(objLoyaltyLoggedLineItem.OrderID, objLoyaltyLoggedLineItem.UserID, iTransPos, objLoyaltyLoggedLineItem.PepperLineKey, objLoyaltyLoggedLineItem.PepperLocationID, String.Empty, Nothing, True, False, Nothing, 1, 0, 0, String.Empty, 0, gblOptions.szVersionString, szPrintData, Nothing)
                ElseIf eOrderType <> cStockNetConnection.enumOrderType.ePosTransaction Then
                    'ok order from other source and we need to end it ok to let go
                    'need to communicate with../
                    objRes.m_szOrderJSON = objTransaction.CreateOrderJSON("", "", iTransPos, "", "", String.Empty, Nothing, True, False, Nothing, eOrderType, objTransaction.TrackType, objTransaction.Offset, String.Empty, 0, gblOptions.szVersionString, szPrintData, Nothing)
                End If

                If bUnattended = False Then
                    ' With a soft cash drawer, an attended non-void short payment still fires the
                    ' drawer (eighth argument True). It then waits for it with dChange still at 0
                    ' and session 0.
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSoftCashDrawer) = True Then
                        lineType = objTransaction.TransactionSaleType

                        If lineType = cTransItem.eLineSaleType.eVoid Then
                            'do not fire drawer for a void
                        Else
                            objCashDrawerInfo = m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCashDrawerSettings)
                            FireDrawerOnPayment(objTransaction, objCurrentClerk, objKeyEventArgs, _
                                                      objCashDrawerInfo.CashDrawerFlags(cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.FireOnEFTCash), _
                                                      objCashDrawerInfo.CashDrawerFlags(cGlobalSettings.cCashDrawerSettings.eCashDrawerFlags.FireOnAccounts), _
                                                        objRearDisplay, objMediaRec, True, objThisECR)
                        End If

                        ShowWaitDrawerClosed(szAppPath, objRearDisplay, szChangeCurrencySymbol, dChange, objThisECR, objCurrentClerk, 0)

                    End If

                End If

                ' The journal shows the amount left to pay, marked as short media, and the payment
                ' keyboard is rebuilt if the payment screen is current.
                If objJournal Is Nothing = False Then
                    objJournal.SubTotal = objTransaction.TotalToPay
                    objJournal.SubTotalIsShortMedia = True
                End If

                If bUnattended = False AndAlso CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                    SafeInitPaymentKeyboard(objJournal, True, False, objTransaction)
                End If

            End If

            ' Any ResultOK, including a short payment, raises both wait flags.
            If objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                m_bBreakWait1 = True
                m_bBreakWait2 = True
            End If

            ' The elapsed time, rounded to 2 decimals, closes the trace together with the totals.
            Dim dtSpan As TimeSpan = Now - dtTimeNow

            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "Out ProcessMediaFinal TransGUID = " & szTransactionGUID & " - Seconds " & Math.Round(dtSpan.TotalSeconds, 2) & _
             " RoundedPayTotal: " & objRes.m_dRoundedPayTotal & _
             " RoundedSaleTotal: " & objRes.m_dRoundedSaleTotal & _
             " Unattended: " & CStr(bUnattended))

            cLog.Log(szAppPath, cLog.eLogType.eKeyLog, "===============================================================================================================================================================================")

        Else
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRes.m_szText = cUsrTxt.NoTransaction
        End If


        Return objRes

    End Function
#End Region


    ''' <summary>
    ''' Shows an error that stops the till working, with no time-out, and logs it as severe.
    ''' </summary>
    Private Sub ShowPosHaltError(ByVal szTitle As String, ByVal szError As String)
        ' The untranslated title and error go to the error log; the dialog shows the translated
        ' title and adds a halt line.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eError, szTitle & ": " & szError, cLog.SeverityLevel.Severe)
        SafeShowMsgBox(cUsrTxt.Txt(szTitle), szError & vbNewLine & cUsrTxt.Txt("POS Halted - Contact Support"), 0, cUsrTxt.Txt("OK"))
    End Sub

    ''' <summary>
    ''' Asks an attended till's clerk how the receipt goes out when receipts can be e-mailed:
    ''' printed, e-mailed, both or not at all. E-mail asks for the address. Otherwise eSendType
    ''' and szEmailAddress are left as they came.
    ''' </summary>
    Private Sub GetPrintEmailType(ByVal objTrans As cTransaction, ByRef eSendType As cPrinting.eNumSendType, ByRef szEmailAddress As String, ByVal bUnattended As Boolean)
        If bUnattended Then Exit Sub
        ' Without the e-mail receipts option, the caller's ePrinter default stands and no question
        ' is asked.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLoyaltyEmailReceipts) = False Then Exit Sub

        ' Print is the default button, and the box closes after the dialog time-out. Any result
        ' other than Email, Both or None falls to Case Else and prints.
        Select Case SafeShowMsgBox(cUsrTxt.Txt("Receipt"), cUsrTxt.Txt("Print Or Email Receipt"), cGlobalOptions.GetOption.DialogTimeoutSeconds,
                                   cUsrTxt.Txt("Print"), cUsrTxt.Txt("Email"), cUsrTxt.Txt("Both"), cUsrTxt.Txt("None"), frmPopupBase.eButtonSelected.eButton1)
            Case frmPopupBase.eButtonSelected.eButton2
                eSendType = cPrinting.eNumSendType.eEmail
            Case frmPopupBase.eButtonSelected.eButton3
                eSendType = cPrinting.eNumSendType.ePrinterAndEmail
            Case frmPopupBase.eButtonSelected.eButton4
                eSendType = cPrinting.eNumSendType.eNone
            Case Else
                eSendType = cPrinting.eNumSendType.ePrinter
        End Select

        If eSendType = cPrinting.eNumSendType.eEmail OrElse eSendType = cPrinting.eNumSendType.ePrinterAndEmail Then
            ' The address entry uses the same time-out. The form is disposed after its result is
            ' read, whether or not an address came back.
            Dim frmEmail As New frmAlphaEntry(cUsrTxt.Txt("Enter Email Address"), cMagCardConfig.eNumCardTypes.None, 100, False, False, True, False)
            frmEmail.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmEmail.ShowDialog(m_ObjBaseForm)
            If frmEmail.DialogResult = System.Windows.Forms.DialogResult.OK AndAlso frmEmail.ReturnString.Length > 0 Then
                szEmailAddress = frmEmail.ReturnString
            Else
                ' Without an address the receipt can only be printed.
                eSendType = cPrinting.eNumSendType.ePrinter
            End If
            frmEmail.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the printed receipt in Receipts\Current (the receipt history, named by transaction,
    ''' position and clerk) and as the last receipt and, on a till that is not the tracking
    ''' master, queues it in SendReceiptToMaster for SendReceiptsToMaster to pass on.
    ''' </summary>
    Private Sub SaveReceipt(ByVal szAppPath As String, ByVal objThisECR As cECRRec, ByVal objPrintResult As cPrinting.cPrintResult, ByVal objTransaction As cTransaction,
                            ByVal objGetTotalsResult As cGetTotalsResult, ByVal objCurrentClerk As cClerkRec, ByVal lTransactionNo As Long, ByVal iTransPos As Integer, ByVal bUnattended As Boolean)
        ' The caller has already checked the print result and clerk; a result with no document
        ' saves nothing.
        Dim objDoc As cPrintDocument = objPrintResult.PrintDocument
        If objDoc Is Nothing Then Exit Sub

        ' Every saved receipt goes through SaveToFile with the clerk ID, transaction number and
        ' position. On the master till nothing more happens.
        objDoc.SaveToFile(szAppPath, objCurrentClerk.ClerkID, lTransactionNo, iTransPos, True)

        If objThisECR IsNot Nothing AndAlso objThisECR.IsMaster = False Then
            ' The queued copy carries the sale and bill that SendReceiptsToMaster reads back from it for the master, in the
            ' document's own file format (Save, which its Load reads).
            objDoc.ClerkIDPrinted = objCurrentClerk.ClerkID
            objDoc.BusinessDate = objThisECR.BusinessDate
            objDoc.TransactionNo = lTransactionNo
            objDoc.TransactionPos = iTransPos
            objDoc.TransactionType = objTransaction.TrackType
            objDoc.TransactionOffset = objTransaction.Offset
            objDoc.SaleTotal = objGetTotalsResult.m_dSaleTotal
            objDoc.TrackName = objTransaction.TrackName
            objDoc.TransactionGUID = objTransaction.TransactionGUID
            objDoc.MainMedia = objGetTotalsResult.m_lMainMedia
            objDoc.DiscountTotal = objGetTotalsResult.m_dTotalDiscountsExServiceCharge
            ' The queue file sits directly under szAppPath, which must therefore end in a path
            ' separator. Example: GUID G, transaction 1234, position 2 gives
            ' SendReceiptToMaster\G_1234_2.RCT. A failed save is only logged.
            Dim szFile As String = szAppPath & "SendReceiptToMaster\" & objTransaction.TransactionGUID & "_" & lTransactionNo & "_" & iTransPos & ".RCT"
            If objDoc.Save(szFile) = False Then
                cLog.Log(szAppPath, cLog.eLogType.eError, "SaveReceipt " & szFile & " Not Saved")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Waits, on the base form's thread, for the cash drawers fired by this sale to close, showing
    ''' the change. A clerk who cancels the wait leaves a journal entry.
    ''' </summary>
    Private Sub ShowWaitDrawerClosed(ByVal szAppPath As String, ByVal objRearDisplay As cRearDisplay, ByVal szChangeSymbol As String, ByVal dActualChange As Double,
                                     ByVal objThisECR As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal iSessionNo As Integer)
        ' No base form or cash drawer object means no wait.
        If m_ObjBaseForm Is Nothing OrElse m_CashDraw Is Nothing Then Exit Sub

        ' Called off the UI thread, the method re-invokes itself on the base form with the same
        ' arguments and returns. An exception from Invoke goes to DoAssert, not to the caller.
        If InvokeRequired Then
            Try
                m_ObjBaseForm.Invoke(New DelegateShowWaitDrawerClosed(AddressOf ShowWaitDrawerClosed), New Object() {szAppPath, objRearDisplay, szChangeSymbol, dActualChange, objThisECR, objCurrentClerk, iSessionNo})
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If

        ' No drawer fired, or an alarm time under 1, means nothing to wait for. Example: one
        ' drawer fired with an alarm time of 0 skips the wait.
        If m_CashDraw.TotalDrawersFired < 1 OrElse m_CashDraw.DrawerAlarmTime < 1 Then Exit Sub

        ' The wait form takes the alarm time and time-out from the drawer object, runs through
        ' StartWaitCashDrawer and is disposed afterwards.
        Dim frmWait As New frmWaitForDrawerClose(szAppPath, m_CashDraw, objRearDisplay, szChangeSymbol, dActualChange, m_CashDraw.DrawerAlarmTime, m_CashDraw.DrawerAlarmTimeOut)
        frmWait.StartWaitCashDrawer(m_ObjBaseForm)
        If frmWait.CancelPressed Then
            cJournalFile.AddJournalEntry(szAppPath, cUsrTxt.Txt("Cash Drawer Left Open"), cTransaction.eManualJournalTypes.eGeneralMsg, objThisECR, objCurrentClerk, Nothing, True, 0, 0, m_objPosError, iSessionNo, 0)
        End If
        frmWait.Dispose()
    End Sub

    ''' <summary>
    ''' Writes each paid in and paid out of a finished sale to the electronic journal, against the
    ''' session it was taken in.
    ''' </summary>
    Private Sub HandlePaidInPaidOuts(ByVal objTransaction As cTransaction, ByVal iSessionNo As Integer, ByVal objThisECR As cECRRec)
        If objTransaction Is Nothing Then Exit Sub

        ' Paid ins are written before paid outs, and corrected lines are left out. Each entry
        ' holds the line's description and formatted total, is tied to the line's offset and has
        ' no clerk.
        For Each eLineType As cTransItem.eLineTypes In New cTransItem.eLineTypes() {cTransItem.eLineTypes.ePaidIn, cTransItem.eLineTypes.ePaidOut}
            For Each objItem As cTransItem In objTransaction.GetLineItemsNotCorrected(eLineType)
                cJournalFile.AddJournalEntry(gblOptions.szAppPath, objItem.Description & " " & FormatVal(objItem.TotalValue), cTransaction.eManualJournalTypes.eTranServiceJournal,
                                             objThisECR, Nothing, objTransaction, True, objItem.Offset, 0, m_objPosError, iSessionNo, 0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Works out where the sale stands on payment: the rounded sale total (with the media's sale
    ''' rounding dSaleDiff, which ProcessMediaFinal_Change books as a line), the rounded total paid
    ''' and the change due, which ProcessMediaFinal_Change gives. A negative-type sale is compared
    ''' on its size, and its change is negative. Returns the transaction's totals.
    ''' </summary>
    Private Function CalcPay_Sale_Change(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objMediaRec As EposDatabase.cMediaRec,
                                         ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef dRoundedPayTotal As Decimal, ByRef dRoundedSaleTotal As Decimal,
                                         ByRef dRoundedChange As Decimal, ByVal bUnattended As Boolean, ByVal dSaleDiff As Double, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                         ByRef objRearForm As CustomControl.frmRearScreen, ByVal lEcrLocation As Long, ByVal eFromSource As cTransItem.eAddSource,
                                         ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As EposDatabase.cGetTotalsResult
        ' GetTotals supplies the figures. The sale total plus the rounding difference, and the
        ' takings, are each rounded to 2 places with Decimal Math.Round, which rounds halves to
        ' even. Example: a 10.00 sale with a -0.02 difference and 20.00 taken gives sale 9.98,
        ' paid 20.00 and change 10.02.
        Dim objTotals As EposDatabase.cGetTotalsResult = objTrans.GetTotals()
        Dim dSale As Decimal = Math.Round(CDec(objTotals.m_dSaleTotal) + CDec(dSaleDiff), 2)
        Dim dPaid As Decimal = Math.Round(CDec(objTotals.m_dTotalTakings), 2)
        Dim bNegative As Boolean = objTrans.NegativeTypeSale
        ' A negative-type sale is compared by size. Example: a sale of -5.00 and takings of -10.00
        ' become 5.00 and 10.00, so the 5.00 change is returned as -5.00.
        If bNegative Then
            dSale = Math.Abs(dSale)
            dPaid = Math.Abs(dPaid)
        End If
        dRoundedSaleTotal = dSale
        dRoundedPayTotal = dPaid
        dRoundedChange = 0D
        ' Change is set only on overpayment; paying exactly or short leaves it 0.
        If dPaid > dSale Then
            dRoundedChange = dPaid - dSale
            If bNegative Then dRoundedChange = -dRoundedChange
        End If
        Return objTotals
    End Function
End Class
