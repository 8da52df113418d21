' Sends one tender to the engine routine for its media type and collects the outcome into a single
' cProcessMediaResult for the caller. Each handler returns its card result through the ByRef
' objCardRes. A ResultError code there is copied, with its message, into the result; any other
' code counts as success and replaces the ByRef amount dValue with the handler's m_dValue. Some
' branches also pass back a reference, a voucher code and system, or a swap media record through
' other ByRef parameters, so the caller must read those after the call. When bCalcOnly is set,
' most branches skip their handler, cash, cheque and API media pass straight through, and any
' media type without a case is refused.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports System.Threading.Thread
Imports System.ServiceProcess
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports EposWebComms
Imports CustomControl
Imports System.Net.WebRequestMethods
Imports System.Runtime.Serialization.Formatters.Binary
Imports EposComms
Imports EposDatabase.cPeripheralDevices.cPrinter
Imports HoneywellDriver
Imports Newtonsoft.Json.Linq
Imports SingleInstancing

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Returns a result whose iRetCode keeps its initial value unless a branch records ResultError.
    ''' Callers must treat dValue, objCardRes, szVoucherCode, eVoucherSystem and objSwapMedia as
    ''' outputs as well as inputs, because the branches write to them by reference. Most other
    ''' parameters are only forwarded, and which of them a branch uses depends on the media type.
    ''' For example, a tender of 10.00 whose handler returns m_dValue of 6.50 comes back as success
    ''' with the caller's dValue set to 6.50.
    ''' </summary>
    Private Function ProcessMediaType(ByRef objJournal As CustomJournal, ByVal szAppPath As String, ByVal objThisEcr As cECRRec,
                                     ByRef objMediaRec As cMediaRec,
                                     ByRef dValue As Double,
                                     ByVal bFromPaymentScreen As Boolean,
                                     ByVal szSwipeNo As String,
                                     eReaderType As cKeyboardWedge.ReaderTypes,
                                     ByVal lCIDTotal As Long, ByVal bForceAsPrePay As Boolean,
                                     ByRef objTrans As cTransaction, ByVal objClerkSecurity As cClerkSecurityRec,
                                     ByVal bManualValueEntry As Boolean, ByRef objCurrentClerk As cClerkRec,
                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, iMediaQty As Integer,
                                     ByRef eLastMediaMethod As cMediaRec.eNumMediaTypes, objBaseForm As frmBase,
                                     bPaymentFromWebOrder As Boolean, lEcrlocation As Long, ByRef objFromKeyboard As KeyboardControl,
                                     bFromMacro As Boolean, objRearDisplay As cRearDisplay,
                                     ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice,
                                     bFromVoid As Boolean, bIgnoreKPKVSending As Boolean, eFromSource As cTransItem.eAddSource,
                                     ByRef eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem, ByRef szVoucherCode As String,
                                     ByRef objCardRes As cMediaCardResult, bValueWasAutoCalc As Boolean,
                                     ByRef objSwapMedia As cMediaRec, szDepositDescRef As String,
                                     eDepositRefLookupType As EngineEnums.eRefLookupType, bCalcOnly As Boolean) As cProcessMediaResult

        Const PROCNAME As String = "ProcessMediaType"
        ' Starts as a fresh result, and branches write to it only to record an error or add a
        ' reference. An untouched object is therefore what the caller receives both for success
        ' and for pass-through media.
        Dim pObjMediaResult As New cProcessMediaResult

        If objTrans.RefundFlags.IsRefund Then
        End If

        ' The record's media type selects exactly one branch. VB Select Case does not fall
        ' through, so each branch repeats its own error copy and its own write-back of the amount.
        Select Case objMediaRec.MediaType
            ' Used as wastage rather than as payment. No amount is passed to the handler and
            ' dValue is never written back, so the caller's amount is returned unchanged; only a
            ' failure is reported.
            Case cMediaRec.eNumMediaTypes.WastageMedia
                If bCalcOnly = False Then
                    objCardRes = HandleWastageMedia(objThisEcr, objTrans, objCurrentClerk, bUnattended) 'as opposed to being used as payment media
                    ' The check used in every handler branch: only ResultError counts as failure.
                    ' Any other return code is success, even one the handler did not set on
                    ' purpose.
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    End If
                End If

            ' On success the handler's amount replaces the requested one, so the tender can end up
            ' smaller or larger than asked. For example, 20.00 requested and 12.00 returned leaves
            ' 12.00 in the caller's dValue.
            Case cMediaRec.eNumMediaTypes.LoyTekGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleLoyTekMedia(objThisEcr, dValue, objMediaRec, objTrans, objCurrentClerk, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' This handler also serves the two card media types further down, with an identical
            ' argument list. The voucher system and voucher code parameters are forwarded to it as
            ' they were received.
            Case cMediaRec.eNumMediaTypes.PepperMedia
                If bCalcOnly = False Then
                    objCardRes = HandlePepperMedia(objJournal, objThisEcr, dValue, objMediaRec, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, eVoucherSystem, szVoucherCode)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' The handler is always called with the redeem operation, so this branch only ever
            ' spends from the card. The swiped number is forwarded exactly as read.
            Case cMediaRec.eNumMediaTypes.GaltatiaClubcardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleGaltatiaClubcardMedia(objThisEcr, objJournal, dValue, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo,
                                                  cGaltatiaRequests.enumOperation.eRedeem)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Handled exactly like the branch above, by the same routine with the same arguments.
            ' The only difference is objMediaRec, which carries this media type.
            Case cMediaRec.eNumMediaTypes.iGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandlePepperMedia(objJournal, objThisEcr, dValue, objMediaRec, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, eVoucherSystem, szVoucherCode)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' A third media type routed to the same handler. Its error and amount handling match
            ' the two branches above.
            Case cMediaRec.eNumMediaTypes.YourCoffeeCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandlePepperMedia(objJournal, objThisEcr, dValue, objMediaRec, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, eVoucherSystem, szVoucherCode)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Besides the common arguments, this branch forwards eFromSource and the application
            ' path. A failure copies only the message text.
            Case cMediaRec.eNumMediaTypes.MyCheckMedia
                If bCalcOnly = False Then
                    objCardRes = HandleMyCheckMedia(objThisEcr, objJournal, dValue, objMediaRec, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, eFromSource, objRearDisplay, objCCTVDevice, objSalesBroadcast, szAppPath)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If
            ' The QR branches also receive the keyboard control and the macro flag, which the card
            ' branches above do not. The scanned code arrives in szSwipeNo.
            Case cMediaRec.eNumMediaTypes.PaydiantQRMedia
                If bCalcOnly = False Then
                    objCardRes = HandlePaydiantQRMedia(objThisEcr, objJournal, dValue, objMediaRec, objTrans, szSwipeNo, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Same inputs as the QR branch above, plus the application path. On success only
            ' dValue is written back.
            Case cMediaRec.eNumMediaTypes.ZapperQRMedia
                If bCalcOnly = False Then
                    objCardRes = HandleZapperQRMedia(objThisEcr, objJournal, dValue, objMediaRec, objTrans, szSwipeNo, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objFromKeyboard, bFromMacro, objRearDisplay, objCCTVDevice, objSalesBroadcast, szAppPath)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If

                End If
            ' Follows the common pattern, except that a zero amount returned on success gets extra
            ' handling below.
            Case cMediaRec.eNumMediaTypes.YOYOMedia
                If bCalcOnly = False Then
                    objCardRes = HandleYOYOMedia(objThisEcr, objJournal, dValue, objMediaRec, objTrans, szSwipeNo, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, eFromSource, objRearDisplay, objCCTVDevice, objSalesBroadcast, szAppPath)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue

                        ' When the handler returns 0, no zero tender is recorded. Instead, the
                        ' sale and change are worked out again through CalcPay_Sale_Change, using
                        ' four local totals that all start at zero.
                        If dValue = 0 Then
                            Dim dCashTotal As Decimal = 0D         'Cash total Paid in
                            Dim dGrandTotal As Decimal = 0D        'Text value passed in (amount Due)
                            Dim dPayTotal As Decimal = 0D          'Total paid on all screens (this screen incl.)
                            Dim dChange As Decimal = 0D            'Change amount
                            ' The totals go in at zero and are read back once the call returns;
                            ' the comments beside their declarations say what each one is meant to
                            ' hold.
                            CalcPay_Sale_Change(objJournal,
                                                objTrans, objMediaRec,
                                                objCurrentClerk, dCashTotal, dGrandTotal, dPayTotal,
                                                bUnattended, CDbl(dChange), objKeyEventArgs, objRearForm, lEcrlocation, eFromSource, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                            ' The result becomes an error with empty text when cash paid in stays
                            ' below the amount due, for example 5.00 against 12.00. If the two are
                            ' equal, such as 12.00 and 12.00, or both remain 0, the result stays
                            ' successful and dValue stays 0.
                            If dCashTotal < dGrandTotal Then 'user pressed cancel at Popup box
                                pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                pObjMediaResult.szText = String.Empty
                            End If
                        End If
                    End If
                End If

            ' Takes no clerk or journal, only the terminal, amount, media record, transaction,
            ' swipe, key event and unattended flag.
            Case cMediaRec.eNumMediaTypes.StockNetCashlessMedia
                If bCalcOnly = False Then
                    objCardRes = HandleStockNetCashLessMedia(objThisEcr, dValue, objMediaRec, objTrans, szSwipeNo, objKeyEventArgs, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' On failure this branch copies the handler's journal text along with the message, so
            ' the caller has a journal line as well. Two more gift card branches below do the
            ' same.
            Case cMediaRec.eNumMediaTypes.StockLinkGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleStockLinkGiftCardMedia(objThisEcr, objTrans, szSwipeNo, dValue, objCurrentClerk, objKeyEventArgs, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szJournalText = objCardRes.m_szJournalText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Same shape as the branch above, with journal text copied on failure.
            Case cMediaRec.eNumMediaTypes.ToggleGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleToggleGiftCardMedia(objThisEcr, objTrans, szSwipeNo, dValue, objCurrentClerk, objKeyEventArgs, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szJournalText = objCardRes.m_szJournalText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Both gift card variants of this kind use one handler, which is told the variant
            ' through the explicit media type argument rather than through objMediaRec. On failure
            ' the message box title is copied as well as the text.
            Case cMediaRec.eNumMediaTypes.GivexGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleGivexMedia(objThisEcr, objJournal, objTrans, szSwipeNo, dValue,
                                                  cMediaRec.eNumMediaTypes.GivexGiftCardMedia,
                                                  objCurrentClerk, objKeyEventArgs,
                                                  objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szMsgBoxTitleText = objCardRes.m_szMsgBoxTitleText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' This branch also passes objMediaRec. Like the two branches above, it copies journal
            ' text on failure.
            Case cMediaRec.eNumMediaTypes.didixGiftCardMedia
                If bCalcOnly = False Then
                    objCardRes = HandleDidixGiftCardMedia(objThisEcr, objTrans, szSwipeNo, dValue, objCurrentClerk, objKeyEventArgs, objMediaRec, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szJournalText = objCardRes.m_szJournalText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If
            ' The second variant of the shared handler. The call differs from the earlier one only
            ' in the media type argument, and the title is again carried on failure.
            Case cMediaRec.eNumMediaTypes.GivexGiftCard2Media
                If bCalcOnly = False Then
                    objCardRes = HandleGivexMedia(objThisEcr, objJournal, objTrans, szSwipeNo, dValue,
                                                  cMediaRec.eNumMediaTypes.GivexGiftCard2Media,
                                                  objCurrentClerk, objKeyEventArgs,
                                                  objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szMsgBoxTitleText = objCardRes.m_szMsgBoxTitleText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Only this branch forwards the deposit description reference and the reference lookup
            ' type passed into this function.
            Case cMediaRec.eNumMediaTypes.DepositMedia
                If bCalcOnly = False Then
                    objCardRes = HandleDepositMedia(objThisEcr, objTrans, dValue, objMediaRec, objCurrentClerk,
                                                objKeyEventArgs, bUnattended, szDepositDescRef, eDepositRefLookupType)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Takes the same core arguments as the deposit branch, but no description reference or
            ' lookup type.
            Case cMediaRec.eNumMediaTypes.PlayLinkDepositMedia
                If bCalcOnly = False Then
                    objCardRes = HandlePlayLinkDepositMedia(objThisEcr, objTrans, dValue, objMediaRec, objCurrentClerk,
                                                objKeyEventArgs, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' No terminal record is passed here. The swipe is forwarded just before the unattended
            ' flag.
            Case cMediaRec.eNumMediaTypes.LedgerSaleMedia
                If bCalcOnly = False Then
                    objCardRes = HandleLedgerSaleMedia(objTrans, dValue, objMediaRec, objCurrentClerk,
                                                   objKeyEventArgs, szSwipeNo, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If
            ' On success the handler's transaction reference is stored in szReference and the
            ' amount is written back. On failure the message box title travels with the text.
            Case cMediaRec.eNumMediaTypes.RoomMedia
                If bCalcOnly = False Then
                    objCardRes = HandleRoomMedia(objJournal, objTrans, dValue, objMediaRec, szSwipeNo,
                                                objCurrentClerk, objKeyEventArgs, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                        pObjMediaResult.szMsgBoxTitleText = objCardRes.m_szMsgBoxTitleText
                    Else
                        pObjMediaResult.szReference = objCardRes.m_szTransRef
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Card terminal payments. The most involved branch: it has exception capture, an
            ' unattended refusal, optional receipt copies and a swap media lookup.
            Case cMediaRec.eNumMediaTypes.EFTMedia
                If bCalcOnly = False Then
                    ' Start and end trace entries bracket the whole branch. The end entry is
                    ' written whether the payment succeeded, failed, threw an exception or was
                    ' refused as unattended.
                    EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.eGeneral_Trace, "ProcessMediaFunction EFT Start")
                    ' This branch needs an attended terminal. The Else further down refuses the
                    ' tender before any handler is called.
                    If bUnattended = False Then
                        ' Only the handler call sits inside Try. An exception becomes ResultError
                        ' with the exception message after a fixed prefix, and objCardRes keeps
                        ' whatever it held on entry.
                        Try
                            objCardRes = HandleEFTMedia(szAppPath, objThisEcr, objJournal, objTrans, dValue, objMediaRec, objCurrentClerk,
                                                    objKeyEventArgs, objRearForm, eFromSource, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                        Catch ex As Exception
                            pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            pObjMediaResult.szText = "Exception In HandleEFTMedia: " & ex.Message
                        End Try
                        ' The card result is read only when one exists and the Catch recorded
                        ' nothing. Comparing iRetCode with 0 relies on a new result starting at 0.
                        If objCardRes IsNot Nothing Then
                            If pObjMediaResult.iRetCode = 0 Then
                                ' The focus flag is copied before the error test, so the caller
                                ' gets it on failure as well as on success.
                                pObjMediaResult.bMakeFormFocus = objCardRes.m_bMakeFormFocus
                                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    pObjMediaResult.szText = objCardRes.m_szText
                                Else
                                    dValue = objCardRes.m_dValue
                                    ' Receipt copies are offered only when the handler names the
                                    ' device it used, the EFT system matches the one tested here
                                    ' and no customer copy was printed. For every other system the
                                    ' code goes straight to the swap media check.
                                    If bUnattended = False Then
                                        If objCardRes.m_objEFTDeviceUsed IsNot Nothing Then
                                            If objCardRes.m_eEFTType = cEFTDevices.eEFTSystem.Adyen_BFC Then
                                                If objCardRes.m_bCustomerPrinted = False Then
                                                    If bUnattended = False Then
                                                        ' The device's own setting decides whether to ask.
                                                        ' The dialog's default is the second button, and
                                                        ' only the first button, labelled OK, prints.
                                                        If objCardRes.m_objEFTDeviceUsed.PromptForEFTCustomerReceipt Then
                                                            If SafeShowMsgBox("Customer EFT Receipt", "Print Customer EFT Receipt", 20, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                                                Dim objReportCopy As ReportView = Nothing
                                                                ' The form opens in print-last-receipt mode for the
                                                                ' customer copy report, on the same device that took
                                                                ' the payment, with the report view passed as
                                                                ' Nothing.
                                                                Dim objForm As New frmChipAndPinProcess(szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.ePrintLastReceipt, FunctionFlags.cOciusReport.eOciusReports.eCustomerEFTReceiptCopy, objReportCopy, objCardRes.m_objEFTDeviceUsed, False, objThisEcr.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, objThisEcr, False, False, objThisEcr.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                                                                ' The auto-close timeout is set to 0 before the form
                                                                ' is shown modally over the engine's base form.
                                                                objForm.AutoCloseTimeOut = 0
                                                                objForm.ShowDialog(m_ObjBaseForm)
                                                                ' A form shown with ShowDialog is not disposed when
                                                                ' it closes, so it is disposed here once the dialog
                                                                ' returns.
                                                                objForm.Dispose()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                ' The merchant copy is offered next under the same
                                                ' checks, reading the device's merchant prompt
                                                ' setting instead. The operator can therefore see
                                                ' both prompts, one after the other.
                                                If objCardRes.m_bCustomerPrinted = False Then
                                                    If bUnattended = False Then
                                                        If objCardRes.m_objEFTDeviceUsed.PromptForEFTMerchantReceipt Then
                                                            If SafeShowMsgBox("Merchant EFT Receipt", "Print Merchant EFT Receipt", 20, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                                                                Dim objReportCopy As ReportView = Nothing
                                                                ' The same form as for the customer copy; only the
                                                                ' report type differs.
                                                                Dim objForm As New frmChipAndPinProcess(szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.ePrintLastReceipt, FunctionFlags.cOciusReport.eOciusReports.eMerchantEFTReceiptCopy, objReportCopy, objCardRes.m_objEFTDeviceUsed, False, objThisEcr.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, objThisEcr, False, False, objThisEcr.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                                                                objForm.AutoCloseTimeOut = 0
                                                                objForm.ShowDialog(m_ObjBaseForm)
                                                                objForm.Dispose()
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' A positive swap media number from the handler is looked up
                                    ' in the media cache, and the record found is returned through
                                    ' objSwapMedia. For example, m_lSwapMedia = 3 looks up record
                                    ' 3. A value of 0 or below leaves objSwapMedia as the caller
                                    ' passed it.
                                    If objCardRes.m_lSwapMedia > 0 Then
                                        Dim objMedia As cMedia = New cMedia
                                        objSwapMedia = objMedia.FindCache(objCardRes.m_lSwapMedia)
                                    End If
                                    ' The guest name is cleared whenever objSwapMedia is set,
                                    ' whether it was found just now or was already set on entry.
                                    If objSwapMedia IsNot Nothing Then
                                        objCardRes.m_szGuestName = String.Empty
                                    End If
                                End If
                            End If
                        ElseIf pObjMediaResult.iRetCode = 0 Then
                            ' Reached when the handler call returns without a card result and
                            ' without throwing. The payment is then refused.
                            pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            pObjMediaResult.szText = cUsrTxt.Txt("No Card Result")
                        End If
                    Else
                        ' Refused with text from cUsrTxt.Txt; objCardRes and dValue are left as
                        ' they came in.
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = cUsrTxt.Txt("Not Allowed Unattended")
                    End If
                    EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eGeneral_Trace, "ProcessMediaFunction EFT End")
                End If

            ' Both voucher media types share one handler, and objMediaRec tells it which one is in
            ' use. The swiped code is forwarded last.
            Case cMediaRec.eNumMediaTypes.VoucherMedia,
                 cMediaRec.eNumMediaTypes.CateringVoucherMedia
                If bCalcOnly = False Then
                    objCardRes = HandleVoucherMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec,
                                                objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Passes a literal False after objMediaRec. The Type2 branch further down calls the
            ' same handler the same way.
            Case cMediaRec.eNumMediaTypes.ComoLoyaltyMedia
                If bCalcOnly = False Then
                    objCardRes = HandleComoMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                 objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' This loyalty type is checked before its handler runs.
            Case cMediaRec.eNumMediaTypes.FiveLoyaltyMedia
                If bCalcOnly = False Then
                    ' Ad hoc refunds are refused for this type. Exit Select leaves the Select at
                    ' once, so the error is returned with dValue unchanged and no handler call.
                    If objTrans.RefundFlags.IsAdHocRefund Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = cUsrTxt.Txt("Not Allowed In Standard Refund Mode")
                        Exit Select
                    End If
                    ' Along with the common arguments, the handler receives an empty string, the
                    ' display and broadcast objects, the swipe and bValueWasAutoCalc, so it can
                    ' tell whether the amount was worked out automatically.
                    objCardRes = HandleFiveLoyaltyMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                        objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, szSwipeNo, bValueWasAutoCalc)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' The second type calls the same handler with the same arguments, but without the ad
            ' hoc refund check above.
            Case cMediaRec.eNumMediaTypes.FiveLoyaltyMedia2
                If bCalcOnly = False Then
                    objCardRes = HandleFiveLoyaltyMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                        objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, szSwipeNo, bValueWasAutoCalc)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Same handler and arguments as the first type of this loyalty scheme.
            Case cMediaRec.eNumMediaTypes.ComoLoyaltyMedia_Type2
                If bCalcOnly = False Then
                    objCardRes = HandleComoMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                 objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Also forwards the rear display, CCTV and sales broadcast objects. On success only
            ' the amount is written back.
            Case cMediaRec.eNumMediaTypes.StockLinkLoyaltyMedia
                If bCalcOnly = False Then
                    objCardRes = HandleStockLinkLoyaltyMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                             objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                                             objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' This branch runs even when bCalcOnly is set and passes the flag to its handler. In
            ' calculation mode, the handler's error or amount therefore still reaches the caller.
            Case cMediaRec.eNumMediaTypes.AtreemoLoyaltyMedia
                objCardRes = HandleAtreemoLoyaltyMedia(objThisEcr, szAppPath, objJournal, objTrans, dValue, objMediaRec, False,
                                                             objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended,
                                                             objRearDisplay, objCCTVDevice, objSalesBroadcast, szSwipeNo, bCalcOnly)
                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = objCardRes.m_szText
                Else
                    dValue = objCardRes.m_dValue
                End If


            ' On success both the amount and the handler's transaction reference are passed back
            ' to the caller.
            Case cMediaRec.eNumMediaTypes.EmployeeCashMedia
                If bCalcOnly = False Then
                    objCardRes = HandleEmployeeCashMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec,
                                                         False, objCurrentClerk, objKeyEventArgs, objRearForm,
                                                         bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                        pObjMediaResult.szReference = objCardRes.m_szTransRef
                    End If
                End If

            ' On success the handler's card-redeemed-on value is returned through szVoucherCode,
            ' so the caller sees the code used. The reader type is forwarded with the swipe.
            Case cMediaRec.eNumMediaTypes.SodaMedia
                If bCalcOnly = False Then
                    objCardRes = HandleSodaMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec,
                                                 False, objCurrentClerk, objKeyEventArgs,
                                                 objRearForm, bUnattended, szSwipeNo, eReaderType)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                        szVoucherCode = objCardRes.m_szCardRedeemedOn
                    End If
                End If
            ' The shortest argument list of the card branches. Like the branch above, it passes
            ' m_szCardRedeemedOn back in szVoucherCode.
            Case cMediaRec.eNumMediaTypes.VivaMedia
                If bCalcOnly = False Then
                    objCardRes = HandleVivaMedia(objThisEcr, objTrans, dValue, szSwipeNo, eReaderType, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                        szVoucherCode = objCardRes.m_szCardRedeemedOn
                    End If
                End If

            ' Runs whatever the value of bCalcOnly, which is forwarded to the handler; success
            ' writes back only the amount.
            Case cMediaRec.eNumMediaTypes.EagleEyeMedia
                objCardRes = HandleEagleEyeMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                         objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo, eReaderType, bCalcOnly)
                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = objCardRes.m_szText
                Else
                    dValue = objCardRes.m_dValue
                End If


            ' Runs in calculation mode too, with the same argument pattern as the branch above.
            Case cMediaRec.eNumMediaTypes.GammaGiftMedia
                objCardRes = HandleGammaGiftMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                         objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo, eReaderType, bCalcOnly)
                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = objCardRes.m_szText
                Else
                    dValue = objCardRes.m_dValue
                End If

            Case cMediaRec.eNumMediaTypes.LokeMedia
                If bCalcOnly = False Then
                    objCardRes = HandleLokeMedia(objJournal, objThisEcr, dValue, objMediaRec, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, szAppPath)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Runs in calculation mode too. On success it returns the voucher system, the voucher
            ' code and the amount, all by reference.
            Case cMediaRec.eNumMediaTypes.iCouponMedia
                objCardRes = HandleiCouponMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                         objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo, eReaderType, objSalesBroadcast, objRearDisplay, objCCTVDevice, bCalcOnly)
                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = objCardRes.m_szText
                Else
                    eVoucherSystem = objCardRes.m_eVoucherSystem
                    szVoucherCode = objCardRes.m_szVoucherCode
                    dValue = objCardRes.m_dValue
                End If

            ' Common pattern, skipped in calculation mode; only the amount is returned.
            Case cMediaRec.eNumMediaTypes.EmployeePointsMedia
                If bCalcOnly = False Then
                    objCardRes = HandleEmployeePointsMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False, objCurrentClerk,
                                                          objKeyEventArgs, objRearForm, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' Common pattern, skipped in calculation mode; only the amount is returned.
            Case cMediaRec.eNumMediaTypes.APIOrderMedia
                If bCalcOnly = False Then
                    objCardRes = HandleAPIOrderMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False, objCurrentClerk,
                                                          objKeyEventArgs, objRearForm, bUnattended)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                    End If
                End If

            ' The transaction must already hold a member line item. Without one, the result is an
            ' error asking for the member card to be scanned, and no handler runs. This check and
            ' the handler run even in calculation mode.
            Case cMediaRec.eNumMediaTypes.NeonLoyaltyMedia
                Dim objNeonMemberLineItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.NeonMemberLineItem)
                If objNeonMemberLineItem Is Nothing Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = cUsrTxt.Txt("Neon Member not assigned, please scan member card")
                Else
                    ' The refund state comes from the transaction's own flags, not from a
                    ' parameter. On success both the amount and a reference are returned.
                    objCardRes = HandleNeonLoyaltyMedia(objTrans, objNeonMemberLineItem, dValue, objTrans.RefundFlags.IsRefund, bUnattended, bCalcOnly)
                    If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = objCardRes.m_szText
                    Else
                        dValue = objCardRes.m_dValue
                        pObjMediaResult.szReference = objCardRes.m_szReference
                    End If
                End If

            ' The comps branches skip calculation mode, need the same member line item and set
            ' only the reference on success, so dValue stays as the caller passed it.
            Case cMediaRec.eNumMediaTypes.NeonCompsMedia
                If bCalcOnly = False Then
                    Dim objNeonMemberLineItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.NeonMemberLineItem)
                    If objNeonMemberLineItem Is Nothing Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = cUsrTxt.Txt("Neon Member not assigned, please scan member card")
                    Else
                        objCardRes = HandleNeonCompMedia(objTrans, objNeonMemberLineItem, dValue, objTrans.RefundFlags.IsRefund)
                        If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                            pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            pObjMediaResult.szText = objCardRes.m_szText
                        Else
                            pObjMediaResult.szReference = objCardRes.m_szReference
                        End If
                    End If
                End If

            ' The same as the comps branch above, but using the managers' handler.
            Case cMediaRec.eNumMediaTypes.NeonManagersCompsMedia
                If bCalcOnly = False Then
                    Dim objNeonMemberLineItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.NeonMemberLineItem)
                    If objNeonMemberLineItem Is Nothing Then
                        pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        pObjMediaResult.szText = cUsrTxt.Txt("Neon Member not assigned, please scan member card")
                    Else
                        objCardRes = HandleNeonManagersCompMedia(objTrans, objNeonMemberLineItem, dValue, objTrans.RefundFlags.IsRefund)
                        If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                            pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            pObjMediaResult.szText = objCardRes.m_szText
                        Else
                            pObjMediaResult.szReference = objCardRes.m_szReference
                        End If
                    End If
                End If

            ' Runs whatever the value of bCalcOnly, forwarding the swipe, the reader type and the
            ' flag.
            Case cMediaRec.eNumMediaTypes.GuestVoucherMedia
                objCardRes = HandleGuestVoucherMedia(objThisEcr, objJournal, objTrans, dValue, objMediaRec, False,
                                                         objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, szSwipeNo, eReaderType, bCalcOnly)
                If objCardRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                    pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    pObjMediaResult.szText = objCardRes.m_szText
                Else
                    dValue = objCardRes.m_dValue
                End If
            ' These three types are accepted with no handler call, so the result stays successful
            ' and dValue comes back unchanged. Without these empty cases they would fall into Case
            ' Else and be refused.
            Case cMediaRec.eNumMediaTypes.APIMedia
            Case cMediaRec.eNumMediaTypes.Cash
            Case cMediaRec.eNumMediaTypes.Cheque

            ' Any media type not listed above is refused with text from cUsrTxt.Txt, and dValue is
            ' left untouched.
            Case Else
                pObjMediaResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                pObjMediaResult.szText = cUsrTxt.Txt("This Media Type Is Not Supported")

        End Select

        ' The only exit apart from an exception escaping a handler. Every branch, including the
        ' early Exit Select, ends here.
        Return pObjMediaResult
    End Function

End Class
