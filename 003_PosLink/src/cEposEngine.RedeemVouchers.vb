' Implements several terminal functions on the engine's partial class: restarting the PC after
' saving and logging off, reprinting the last saved receipt on a chosen printer and template, and
' redeeming vouchers. Voucher redemption has two routes. A locally configured receipt voucher is
' picked from a list and then becomes an adjustment, a media payment or a pre-sales booking. A web
' voucher has its system taken from the function's flags. RedeemWebVoucher_Function hands the
' flags to RedeemWebVoucherProc, which checks the transaction, sets entry rules per system,
' collects the code and dispatches to a per-system routine, then copies its cRedeemVoucherResult
' back into a KEYRETURN_STRUCT. Every function reports through iRetCode and szText, and many
' cancel and failure paths set bResetFunctionBarPage to False.
Option Strict Off
Option Explicit On

Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cTransaction
Imports PosLink.EngineEnums
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Asks for confirmation unless bShowMsg is False. If a transaction is open, it then stores its
    ''' tracking record and logs the clerk off before starting a forced Windows restart. If the
    ''' tracking record cannot be stored, the function returns ResultError with the store's error
    ''' text and never starts the restart. Declining the prompt returns ResultOK with
    ''' bResetFunctionBarPage set to False and changes nothing.
    ''' </summary>
    Private Function RestartPC_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByRef objTrans As EposDatabase.cTransaction, _
                                        ByVal objRec As cFunctionsRec, _
                                        ByVal bShowMsg As Boolean, _
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByRef objRearForm As CustomControl.frmRearScreen, _
                                        ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                        ByVal bUnattended As Boolean, _
                                        Optional ByRef objRearDisplay As EposDatabase.cRearDisplay = Nothing, _
                                        Optional ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast = Nothing, _
                                        Optional ByRef objCCTVDevice As EposDatabase.cCCTVDevice = Nothing, _
                                        Optional ByVal objThisEcr As EposDatabase.cECRRec = Nothing) As KEYRETURN_STRUCT

        ' KEYRETURN_STRUCT is used without New, so it is a value type; any field not assigned here
        ' keeps its default until a branch below sets it.
        Dim Result As KEYRETURN_STRUCT

        Result.szJournalText = String.Empty
        Result.szText = String.Empty
        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim eButtonSelected As frmPopupBase.eButtonSelected

        If bShowMsg = True Then
            ' The default button is eButton2 (Cancel), so only an explicit OK goes on to the save
            ' and restart.
            eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Restart Terminal"), cUsrTxt.Txt("Restart Terminal"), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
        Else
            ' With no prompt the code behaves as if OK was pressed, so a caller that passes
            ' bShowMsg False restarts the terminal with no confirmation at all.
            eButtonSelected = frmPopupBase.eButtonSelected.eButton1
        End If

        ' Only the first button leads to saving and restarting; any other answer goes to the else
        ' branch.
        If eButtonSelected = frmPopupBase.eButtonSelected.eButton1 = True Then

            ' With no open transaction the store and logoff are skipped and the restart goes ahead
            ' directly.
            If objTrans IsNot Nothing Then

                ' Stays 0 when no clerk is logged on; otherwise the current clerk's ID is passed
                ' to StoreTrack.
                Dim lSecClerk As Long = 0

                If objCurrentClerk IsNot Nothing Then
                    lSecClerk = objCurrentClerk.ClerkID
                End If

                Dim oTrack As New cTracking()

                ' The With block evaluates StoreTrack once, so .m_eStatus and .m_szError below
                ' both read that single returned result, even after the tracking object has been
                ' disconnected.
                With StoreTrack(oTrack, objJournal, objTrans, lSecClerk, False, _
                                                  False, True, False, _
                                                  False, True, False, False, _
                                                  False, m_objResInterface, _
                                                  m_ObjBaseForm, False, objCurrentClerk, _
                                                  objRearForm, _
                                                  False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "RestartPC_Function", _
                            bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession())

                    ' The tracking object is disconnected before the status is examined, on both
                    ' the success and the failure path.
                    oTrack.Disconnect()

                    If .m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                        'Setting The Transaction Record To Null, So That The Unsaved Trans Processing In 'LogonLogoff' will not store the transaction 
                        SetTransToNULL(gblOptions.szAppPath, objTrans, "RestartPC_Function")
                        ' The logoff runs only after a successful store, and its outcome is not
                        ' checked, so the restart below proceeds whatever LogonLogoff does.
                        LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogoffWithNoDrawer, False, _
                                    False, True, False, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, _
                                    "RestartPC_Function", objThisEcr, False)
                    Else
                        ' A failed store keeps the terminal running: the error text goes back to
                        ' the caller, and the restart test below sees ResultError and skips the
                        ' restart.
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Result.szText = .m_szError
                    End If

                End With

            End If

            ' Reached with ResultOK either after a successful store and logoff or when there was
            ' no transaction to store.
            If Result.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                Try

                    ' Runs the Windows shutdown command: -r restarts, -f forces running
                    ' applications to close and -t 05 waits five seconds. Process.Start returns
                    ' without waiting, so this function still returns its result before the
                    ' machine goes down.
                    System.Diagnostics.Process.Start("shutdown", "-r -f -t 05")

                Catch excError As System.Exception

                    ' Reached if the shutdown process cannot be started. The exception is
                    ' asserted, its message becomes the result text, and exit-mode handling runs
                    ' for objTrans. When a transaction was open, the clerk has already been logged
                    ' off by this point.
                    DoAssert(excError)

                    Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Result.szText = excError.Message

                    DoExitModeEvent(objTrans)

                End Try

            End If

        Else

            ' Declining the restart is not an error: iRetCode stays ResultOK and the function bar
            ' page is left where it is.
            Result.bResetFunctionBarPage = False
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Reprints the receipt last saved as Receipts\LastReceipt.txt under the application path, with
    ''' a template when the function flags give one. The printer comes from the flags when their
    ''' printer number is positive; otherwise this terminal's receipt printer is used. Either way
    ''' the printer must exist in the printer cache. Printing repeats while the user does not choose
    ''' Cancel. Choosing Cancel ends with ResultOK, so a cancelled reprint is not reported as an
    ''' error. A missing file or a file that does not deserialise returns ResultError and keeps the
    ''' function bar page.
    ''' </summary>
    Private Function PrintReceiptWithTemplate_Function(ByVal objRec As cFunctionsRec, _
                                                       ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                       ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        ' iRetCode is not assigned before the ResultOK test further down, so that test relies on
        ' the structure's default iRetCode counting as ResultOK.
        Dim Result As KEYRETURN_STRUCT

        Result.szJournalText = String.Empty
        Result.szText = String.Empty

        ' szAppPath is joined directly to the relative folder, so it has to end with a path
        ' separator for this path to be valid.
        Dim sLastReceiptFilePath As String = gblOptions.szAppPath & "Receipts\LastReceipt.txt"

        Dim sJournalText As String = String.Empty

        ' Parses the function record's flags; m_lPrinter and m_lTemplate are the only values read
        ' from it below.
        Dim oFlag As New FunctionFlags.cPrintReceiptWithTemplate(objRec)

        If cUtilities.FileExists(sLastReceiptFilePath) = True Then

            ' DeSerialize returning Nothing is reported as an invalid print document, not as a
            ' missing receipt.
            Dim objDocument As cPrintDocument = cPrintDocument.DeSerialize(sLastReceiptFilePath)

            If objDocument IsNot Nothing Then

                Dim iPrinter As Integer = 0

                ' A positive flag printer overrides the terminal's own receipt printer; a flag
                ' value of zero or less falls back to the terminal setting.
                If oFlag.m_lPrinter > 0 Then

                    iPrinter = oFlag.m_lPrinter

                    If iPrinter = 0 Then
                        Result.szText = cUsrTxt.Txt("No Printer Configured")
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                Else

                    ' A value of 0 means this terminal has no receipt printer, which is an error
                    ' only because the flags name no printer either.
                    iPrinter = gblOptions.cThisECR.ReceiptPrinter

                    If iPrinter = 0 Then
                        Result.szText = cUsrTxt.Txt("No Local Printer Setup")
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                End If

                If Result.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                    ' The printer number is checked against the printer cache before anything is
                    ' sent. For example, a flag naming printer 7 that is not in the cache fails
                    ' with the invalid-printer text, with 7 inserted in the message.
                    If (New EposDatabase.cPrinters()).FindCache(iPrinter) Is Nothing Then
                        Result.szText = cUsrTxt.Txt("Invalid Printer Number #1", iPrinter)
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Else

                        ' The deserialised document is pointed at the chosen printer and given its
                        ' own description before printing.
                        objDocument.PrinterNo = iPrinter
                        objDocument.DocDesc = "Print Receipt With Template Function"

                        Dim iPrinterType As cPrinting.eNumSendType = cPrinting.eNumSendType.ePrinter
                        Dim sEmailAddress As String = String.Empty

                        Dim objPrintResult As cPrinting.cPrintResult
                        Dim bPrintFlag As Boolean = False

                        ' If the send type is eNone after this call, nothing is printed and the
                        ' function returns with no text and its default return code.
                        GetPrintEmailType(Nothing, iPrinterType, sEmailAddress, bUnattended)

                        If iPrinterType <> cPrinting.eNumSendType.eNone Then

                            ' A positive template number is applied to the document; otherwise
                            ' OnlyPrintCopyNo is set to 1 instead, and the same retry loop runs in
                            ' both branches.
                            If oFlag.m_lTemplate > 0 Then

                                objDocument.TemplateNo = oFlag.m_lTemplate

                                ' Loops until the document prints or the user picks Cancel; any
                                ' other answer, including Retry, sends the document again.
                                While bPrintFlag = False

                                    objPrintResult = cPrinting.PrintTheDocument(objDocument, False, iPrinterType, sEmailAddress, gblOptions.cThisECR, 1)

                                    If objPrintResult.Printed = False Then

                                        Dim eAnswer As frmPopupBase.eButtonSelected

                                        eAnswer = SafeShowMsgBox("Printer Error", objPrintResult.ErrorMessage, 30, "Retry", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

                                        ' Cancel ends the loop with ResultOK and no text, so the
                                        ' caller shows no error after a declined retry.
                                        If eAnswer = frmPopupBase.eButtonSelected.eButton2 Then
                                            bPrintFlag = True
                                            Result.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        End If
                                    Else
                                        bPrintFlag = True
                                        ' UpdateLastReceipt is called only after the document has
                                        ' actually printed.
                                        objDocument.UpdateLastReceipt(gblOptions.szAppPath)

                                        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        Result.szText = String.Empty
                                    End If
                                End While

                            Else
                                ' The two branches differ only in this setting versus TemplateNo;
                                ' error handling and the success path are the same.
                                objDocument.OnlyPrintCopyNo = 1

                                While bPrintFlag = False

                                    objPrintResult = cPrinting.PrintTheDocument(objDocument, False, iPrinterType, sEmailAddress, gblOptions.cThisECR, 1)

                                    If objPrintResult.Printed = False Then

                                        Dim eAnswer As frmPopupBase.eButtonSelected
                                        eAnswer = SafeShowMsgBox("Printer Error", objPrintResult.ErrorMessage, 30, "Retry", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                        If eAnswer = frmPopupBase.eButtonSelected.eButton2 Then
                                            bPrintFlag = True
                                            Result.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        End If

                                    Else
                                        bPrintFlag = True
                                        objDocument.UpdateLastReceipt(gblOptions.szAppPath)

                                        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        Result.szText = String.Empty
                                    End If
                                End While
                            End If

                        Else
                            ' Nothing To Do
                        End If

                    End If

                End If

            Else
                Result.szText = cUsrTxt.Txt("Invalid Print Document")
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.bResetFunctionBarPage = False
            End If

        Else
            Result.szText = cUsrTxt.Txt("No Last Receipt")
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
            Result.bResetFunctionBarPage = False
        End If


        Return Result

    End Function

    ''' <summary>
    ''' Lets the clerk pick one of the configured receipt vouchers from a dialog and applies it
    ''' according to its type. A discount goes through Adjustment_KeyAction, a payment through
    ''' HandleMediaButton and a pre-sales transaction through SellPluPreSalesBooking. Each is given
    ''' the voucher's m_lOffset, and the last two also get m_dOffsetValue. The chosen handler's
    ''' return value replaces Result entirely. Unattended use fails, because a voucher can only be
    ''' chosen through the dialog. An empty voucher list fails before any dialog is shown.
    ''' </summary>
    Private Function RedeemReceiptVoucher(ByVal objThisEcr As EposDatabase.cECRRec, _
                                          ByRef objJournal As CustomControl.CustomJournal, _
                                          ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                          ByRef objTrans As EposDatabase.cTransaction, _
                                          ByVal objRec As cFunctionsRec, _
                                          ByVal bFromMacro As Boolean, _
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                          ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                          ByRef objRearForm As CustomControl.frmRearScreen, _
                                          ByVal bUnattended As Boolean, _
                                          ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                          ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                          ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT

        Dim Result As KEYRETURN_STRUCT

        Result.szJournalText = String.Empty
        Result.szText = String.Empty

        ' Clerk security is looked up before the dialog but is only passed on for pre-sales
        ' bookings.
        Dim objClerkSecurity As EposDatabase.cClerkSecurityRec = (New EposDatabase.cClerkSecurity()).GetClerkSecurity(objCurrentClerk, objThisEcr)

        ' The form is created even when it will not be shown, because VoucherCount is read from
        ' it.
        Dim frmThis As frmRedeemReceiptVoucher = New frmRedeemReceiptVoucher()

        Dim objSelectedVoucher As cReceiptVoucherHeadRec = Nothing

        If frmThis.VoucherCount > 0 Then

            If bUnattended = False Then

                frmThis.ShowDialog(m_ObjBaseForm)
                ' A dialog closed with anything other than OK leaves no voucher selected. The
                ' function then returns ResultOK with the function bar page kept and nothing
                ' applied.
                If frmThis.DialogResult = System.Windows.Forms.DialogResult.OK Then

                    objSelectedVoucher = frmThis.SelectedVoucher

                Else
                    Result.bResetFunctionBarPage = False
                End If

            Else

                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.Txt("Cannot Select A Voucher Unattended")

            End If

        Else
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
            Result.szText = cUsrTxt.Txt("No Receipt Vouchers Configured")
        End If

        ' The form is disposed on every path before the voucher is applied; only the record taken
        ' from SelectedVoucher is used after this point.
        frmThis.Dispose()
        frmThis = Nothing

        If objSelectedVoucher IsNot Nothing Then

            ' An unset type and any unrecognised type both fail, each with its own fixed message.
            Select Case objSelectedVoucher.m_eVoucherType

                Case cReceiptVoucherHeadRec.eVoucherType.eVoucherDiscount
                    ' The voucher number is passed as text, with eVoucherSystemOld as the voucher
                    ' system, and the returned KEYRETURN_STRUCT becomes this function's result.
                    Result = Adjustment_KeyAction(objJournal, objTrans, objSelectedVoucher.m_lOffset, objFromKeyboard, bFromMacro, CStr(objSelectedVoucher.m_lVoucherNo), _
                                                  FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemOld, _
                                                  objKeyEventArgs, objRearForm, bUnattended, Nothing, False, cTransItem.enumAdjustmentRewardType.eART_NotRewardPoint, 1, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)

                Case cReceiptVoucherHeadRec.eVoucherType.eVoucherPayment
                    ' The voucher's offset and offset value are handed to the media button
                    ' handler, also with eVoucherSystemOld as the voucher system.
                    Result = HandleMediaButton(objJournal, objTrans, objSelectedVoucher.m_lOffset, _
                                               objFromKeyboard, objSelectedVoucher.m_dOffsetValue, bFromMacro, String.Empty, 0, _
                                               True, False, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                               bUnattended, False, _
                                               objRearDisplay, objSalesBroadcast, objCCTVDevice, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemOld, String.Empty, objThisEcr)

                Case cReceiptVoucherHeadRec.eVoucherType.ePreSalesTransaction

                    ' This is the only branch that uses objClerkSecurity.
                    Result = SellPluPreSalesBooking(objThisEcr, objJournal, objTrans, objSelectedVoucher.m_lOffset, 1, objSelectedVoucher.m_dOffsetValue, objCurrentClerk, _
                                                    objKeyEventArgs, objRearForm, bUnattended, 0, objClerkSecurity, objFromKeyboard, objSalesBroadcast, objRearDisplay, objCCTVDevice)

                Case cReceiptVoucherHeadRec.eVoucherType.eVoucherNotSet
                    Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Result.szText = "No Voucher Type"
                Case Else
                    Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Result.szText = "Invalid Voucher Type"
            End Select

        End If

        Return Result

    End Function

    ''' <summary>
    ''' Validates and redeems a code from one of several web voucher systems. It first refuses ad
    ''' hoc refunds for eVoucherSystemOldGrandLoyalty and any transaction for which
    ''' CheckNormalTransaction returns ResultError. It then sets the entry rules for the system and
    ''' asks for the code when none was supplied and the terminal is attended. Where the system uses
    ''' one, it checks the code's adjustment prefix, and finally it calls that system's routine.
    ''' bValidateOnly is passed unchanged to every system routine.
    ''' </summary>
    Private Function RedeemWebVoucherProc(ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem, _
                                          ByRef objJournal As CustomControl.CustomJournal, _
                                          ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                          ByRef objTrans As EposDatabase.cTransaction, _
                                          ByVal bFromMacro As Boolean, _
                                          ByVal szVoucherCode As String, _
                                          ByVal bFunctionKeyFixed As Boolean, _
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                          ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                          ByRef objRearForm As CustomControl.frmRearScreen, _
                                          ByVal bUnattended As Boolean, _
                                          ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                          ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                          ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                          ByVal objThisEcr As EposDatabase.cECRRec, _
                                          ByVal bValidateOnly As Boolean) As cRedeemVoucherResult

        ' iRetCode is not assigned here, so the ResultOK test after the system switch relies on
        ' the new object's default value.
        Dim Result As New cRedeemVoucherResult()

        Result.szJournalText = String.Empty
        Result.szText = String.Empty

        ' Ad hoc refunds are rejected for this one system before any prompt or lookup; iCoupon
        ' rejects refunds of every kind further down.
        If eVoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemOldGrandLoyalty AndAlso objTrans.RefundFlags.IsAdHocRefund = True Then
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
            Result.szText = cUsrTxt.Txt("Not Allowed In Standard Refund Mode")

            Return Result
        End If


        ' Only ResultError from CheckNormalTransaction stops redemption; any other return code
        ' lets it continue. On failure, that check's code and text are passed back unchanged.
        Dim oRetCode As KEYRETURN_STRUCT = CheckNormalTransaction(objTrans, True)

        If oRetCode.iRetCode <> EngineEnums.eNumRetCode.ResultError Then

            ' The line items are built from the transaction once, before any code is entered, and
            ' handed to every system routine except EagleEye.
            Dim oLines() As cWebVoucherRedeem.cLineItems = cWebVoucherRedeem.CreateLineItems(objTrans)
            Dim objRefundMedia As cTransaction.cRefundMediaRec = Nothing
            Dim bOkToCont As Boolean = True
            Dim szPassword As String = String.Empty

            Dim lVoucherAdjustmentNo As Long
            Dim objAdjustments As New EposDatabase.cAdjustments()
            ' These are defaults; the system switch below overwrites iMaxLen, bIsAlphaNumCode and
            ' bVoucherCode in every case, and only iCoupon sets bIsAlphaCode.
            Dim iMaxLen As Integer = 9
            Dim lCustomerNo As Long = 0
            Dim bIsAlphaNumCode As Boolean = False
            Dim bVoucherCode As Boolean = False
            Dim bIsAlphaCode As Boolean = False

            If objTrans IsNot Nothing Then

                ' The customer number comes from item-transfer lines. When several uncorrected
                ' lines exist the last one in the list wins, and it stays 0 when there are none.
                Dim objLineItems As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.eItemTransfer)

                If objLineItems IsNot Nothing Then
                    For Each objItem As EposDatabase.cTransItem In objLineItems

                        If objItem.ErrorCorrected = False Then
                            lCustomerNo = objItem.CustomerNo
                        End If

                    Next
                End If

            End If

            ' iMaxLen is passed to the entry form. bVoucherCode chooses frmAlphaEntry over
            ' frmEntry. bIsAlphaNumCode means the first three characters of the code must name an
            ' adjustment. For example, Atreemo uses 14 with a required adjustment prefix, while
            ' Huggg uses 30 with the fixed adjustment 9999.
            Select Case eVoucherSystem
                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFlyPay
                    iMaxLen = 16
                    bIsAlphaNumCode = False
                    bVoucherCode = False

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemSalesiQ
                    iMaxLen = 16
                    bIsAlphaNumCode = False
                    bVoucherCode = True

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemAtreemo
                    iMaxLen = 14
                    bIsAlphaNumCode = True
                    bVoucherCode = False

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemOldGrandLoyalty
                    iMaxLen = 14
                    bIsAlphaNumCode = False
                    bVoucherCode = True

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemHuggg
                    iMaxLen = 30
                    bIsAlphaNumCode = False
                    bVoucherCode = True

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFishBowl
                    iMaxLen = 16
                    bIsAlphaNumCode = False
                    bVoucherCode = False

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemRippleEffect
                    iMaxLen = 16
                    bIsAlphaNumCode = True
                    bVoucherCode = False

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemEagleEye
                    iMaxLen = 25
                    bIsAlphaNumCode = False
                    bVoucherCode = True

                Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucheriCoupon
                    iMaxLen = 225
                    bIsAlphaNumCode = False
                    bVoucherCode = True
                    bIsAlphaCode = True
                    ' iCoupon refuses every refund, not only ad hoc ones. The error held in Result
                    ' makes the prompt and the dispatch below be skipped.
                    If objTrans.RefundFlags.IsRefund = True Then
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Result.szText = "Not Allowed For Refunds"
                    End If

                ' Systems not listed get 9 and the adjustment-prefix rule. If their prefix passes,
                ' they end in the Unknown Voucher System case of the dispatch.
                Case Else
                    bVoucherCode = False
                    iMaxLen = 9
                    bIsAlphaNumCode = True

            End Select

            If Result.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                ' Manual entry is assumed unless a dialog reports how the code was entered; only
                ' SalesiQ and EagleEye receive this value.
                Dim eEntryType As EposDatabase.cKeyboardWedge.ReaderTypes = EposDatabase.cKeyboardWedge.ReaderTypes.eManual
                ' A code supplied by the caller skips the prompt entirely, including in unattended
                ' mode.
                If szVoucherCode.Length = 0 Then

                    If bUnattended = False Then

                        Dim szVoucherDescription As String = FunctionFlags.cRedeemWebVoucher.VoucherDescription(eVoucherSystem)
                        Dim szVoucherTitle As String

                        If szVoucherDescription.Length > 0 Then
                            ' The system's description is built into the title, so a description
                            ' of Gift would give "Enter Gift Voucher Code". An empty description
                            ' falls back to the translated generic title.
                            szVoucherTitle = "Enter " & szVoucherDescription & " Voucher Code"
                        Else
                            szVoucherTitle = cUsrTxt.Txt("Enter Voucher Code")
                        End If

                        If bVoucherCode = True Then

                            ' bIsAlphaCode is True here only for iCoupon; the other bVoucherCode
                            ' systems get frmAlphaEntry without it.
                            Dim frmThis As frmAlphaEntry = New frmAlphaEntry(szVoucherTitle, cMagCardConfig.eNumCardTypes.eAnyMagCard, iMaxLen, False, bIsAlphaCode, True, False)
                            frmThis.ShowDialog(m_ObjBaseForm)

                            If frmThis.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                szVoucherCode = frmThis.ReturnString
                                eEntryType = frmThis.EntryMethodUsed
                            Else
                                ' Cancelling leaves the code empty, which later ends the call with
                                ' ResultError but no message text.
                                szVoucherCode = String.Empty
                            End If

                            frmThis.Dispose()
                            frmThis = Nothing

                        Else

                            ' Systems without bVoucherCode use frmEntry, with backspace set up
                            ' before it is shown.
                            Dim frmThis As frmEntry = New frmEntry(szVoucherTitle, cMagCardConfig.eNumCardTypes.eAnyMagCard, iMaxLen, False, False, String.Empty)
                            frmThis.InitWithBkSpace()
                            frmThis.ShowDialog(m_ObjBaseForm)

                            If frmThis.DialogResult = System.Windows.Forms.DialogResult.OK Then

                                szVoucherCode = frmThis.ReturnString
                                eEntryType = frmThis.EntryMethodUsed
                            Else
                                szVoucherCode = String.Empty
                            End If

                            frmThis.Dispose()
                            frmThis = Nothing

                        End If

                    Else

                        ' Unattended calls cannot prompt, so they must pass the code in.
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Result.szText = "No Voucher Code"
                    End If

                End If

                ' An empty code reaches this test only after an unattended failure or a cancelled
                ' prompt; both drop to the final else.
                If szVoucherCode.Length > 0 AndAlso Result.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                    ' Prefix systems need at least four characters, three for the adjustment and
                    ' at least one after it. Other systems accept any non-empty code at this
                    ' point.
                    If bIsAlphaNumCode = True Then
                        If szVoucherCode.Length < 4 Then
                            bOkToCont = False
                        End If
                    Else
                        bOkToCont = True
                    End If

                    If bOkToCont = True Then

                        Dim bFound As Boolean = False

                        If bIsAlphaNumCode = True Then
                            ' A code whose first three characters parse to 123 looks up adjustment
                            ' 123 in the adjustments cache. A positive number that is missing from
                            ' the cache gives Adjustment Not Found, and a result of 0 or less
                            ' gives No Adjustment.
                            szPassword = Mid(szVoucherCode, 1, 3)
                            lVoucherAdjustmentNo = StringToLong(szPassword)

                            If lVoucherAdjustmentNo > 0 AndAlso objAdjustments.FindCache(lVoucherAdjustmentNo) IsNot Nothing Then
                                bFound = True
                            End If
                        Else
                            ' Systems without a prefix use the fixed adjustment number 9999
                            ' without checking the cache; it is passed to the routines that take
                            ' an adjustment number.
                            lVoucherAdjustmentNo = 9999
                            bFound = True
                        End If

                        If lVoucherAdjustmentNo > 0 Then

                            If bFound = True Then

                                ' Apart from EagleEye, each routine's return value replaces Result
                                ' wholesale. FlyPay codes are handled by RedeemWebVoucherPassbook,
                                ' Atreemo codes by RedeemWebVoucherFlyPay, and
                                ' eVoucherSystemOldGrandLoyalty codes by RedeemWebVoucherAtreemo.
                                Select Case eVoucherSystem

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFishBowl

                                        Result = RedeemWebVoucherFishBowl(objJournal, objFromKeyboard, objTrans, szVoucherCode, bFromMacro, _
                                                                          objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, _
                                                                          GetOption.LocationCode, GetOption.CompanyCode, _
                                                                          objThisEcr.EcrNo, lVoucherAdjustmentNo, lCustomerNo, oLines, objRearDisplay, _
                                                                          objSalesBroadcast, objCCTVDevice, objThisEcr, gblOptions.szAppPath, bValidateOnly)

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemSalesiQ

                                        ' SalesiQ codes go to RedeemWebVoucherStockLink, which
                                        ' receives the entry method but no location, company or
                                        ' adjustment number.
                                        Result = RedeemWebVoucherStockLink(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                              bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                                                              bUnattended, lCustomerNo, oLines, objRearDisplay, objSalesBroadcast, _
                                                                              objCCTVDevice, objThisEcr, bValidateOnly, eEntryType)


                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFlyPay

                                        Result = RedeemWebVoucherPassbook(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                              bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                                                              bUnattended, lCustomerNo, oLines, objRearDisplay, objSalesBroadcast, _
                                                                              objCCTVDevice, objThisEcr, bValidateOnly)

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemAtreemo

                                        Result = RedeemWebVoucherFlyPay(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                          bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                                                          bUnattended, GetOption.LocationCode, GetOption.CompanyCode, _
                                                                          objThisEcr.EcrNo, lVoucherAdjustmentNo, lCustomerNo, oLines, _
                                                                          objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr, bValidateOnly)

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemOldGrandLoyalty

                                        Result = RedeemWebVoucherAtreemo(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                        bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, GetOption.LocationCode, _
                                                                        GetOption.CompanyCode, objThisEcr.EcrNo, lVoucherAdjustmentNo, lCustomerNo, oLines, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr, bValidateOnly)

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemHuggg

                                        Result = RedeemWebVoucherHuggg(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                          bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, GetOption.LocationCode, _
                                                                          GetOption.CompanyCode, objThisEcr.EcrNo, lVoucherAdjustmentNo, lCustomerNo, oLines, objRearDisplay, _
                                                                          objSalesBroadcast, objCCTVDevice, objThisEcr, bValidateOnly)

                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemRippleEffect

                                        Result = RedeemWebVoucherRippleEffect(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                          bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                                                          bUnattended, GetOption.LocationCode, GetOption.CompanyCode, _
                                                                          objThisEcr.EcrNo, lVoucherAdjustmentNo, lCustomerNo, oLines, _
                                                                          objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr, bValidateOnly)


                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucheriCoupon
                                        ' iCoupon alone receives objRefundMedia, which is still
                                        ' Nothing at this point.
                                        Result = RedeemWebVoucheriCoupon(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                            bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, _
                                                                            GetOption.LocationCode, GetOption.CompanyCode, objThisEcr.EcrNo, lVoucherAdjustmentNo, _
                                                                            lCustomerNo, oLines, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr, _
                                                                            objRefundMedia, gblOptions.szAppPath, bValidateOnly)
                                    Case FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemEagleEye
                                        ' EagleEye's result is not used directly. Only success or
                                        ' failure and the text are copied, with a fixed message
                                        ' box title on failure, so any journal text or other
                                        ' fields it sets are not carried over.
                                        Dim oEagleEyeResult As cRedeemVoucherResult = RedeemWebVoucherEagleEye(objJournal, objFromKeyboard, objTrans, szVoucherCode, _
                                                                      bFromMacro, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, _
                                                                      GetOption.LocationCode, GetOption.CompanyCode, objThisEcr.EcrNo, objRearDisplay, _
                                                                      objSalesBroadcast, objCCTVDevice, eEntryType, bValidateOnly, objThisEcr)

                                        If oEagleEyeResult.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then

                                            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            Result.szText = oEagleEyeResult.szText
                                            Result.szMsgBoxTitleText = "EagleEye Voucher Error"
                                        Else
                                            Result.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                            Result.szText = String.Empty
                                        End If

                                    Case Else

                                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        Result.szText = cUsrTxt.Txt("Unknown Voucher System")
                                        Result.bResetFunctionBarPage = False

                                End Select

                            Else
                                ' Reached only for prefix systems whose positive prefix number is
                                ' not in the adjustments cache.
                                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Result.szText = cUsrTxt.Txt("Adjustment #1 Not Found", lVoucherAdjustmentNo)
                                Result.bResetFunctionBarPage = False
                            End If
                        Else
                            ' Reached when a prefix system's first three characters give zero or
                            ' less.
                            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                            Result.szText = cUsrTxt.Txt("No Adjustment")
                            Result.bResetFunctionBarPage = False
                        End If

                    Else
                        ' Reached when a prefix system's code is shorter than four characters.
                        Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Result.szText = cUsrTxt.Txt("Invalid Voucher Code")
                        Result.bResetFunctionBarPage = False
                    End If
                Else
                    ' Also reached after the unattended No Voucher Code error, whose text is kept.
                    ' A cancelled prompt arrives here with no text at all, so the caller gets an
                    ' error without a message.
                    Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Result.bResetFunctionBarPage = False

                End If
            End If

        Else
            Result.iRetCode = oRetCode.iRetCode
            Result.szText = oRetCode.szText
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Function-key entry point. The voucher system comes from the function record's flags, and
    ''' RedeemWebVoucherProc is called with bValidateOnly False. Five fields of its
    ''' cRedeemVoucherResult are then copied into the KEYRETURN_STRUCT the engine expects.
    ''' </summary>
    Private Function RedeemWebVoucher_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                              ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                              ByRef objTrans As EposDatabase.cTransaction, _
                                              ByVal objRec As cFunctionsRec, _
                                              ByVal bFromMacro As Boolean, _
                                              ByVal szVoucherCode As String, _
                                              ByVal bFunctionKeyFixed As Boolean, _
                                              ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                              ByRef objRearForm As CustomControl.frmRearScreen, _
                                              ByVal bUnattended As Boolean, _
                                              ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                              ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                              ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                              ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim Result As KEYRETURN_STRUCT

        Result.szJournalText = String.Empty
        Result.szText = String.Empty

        Dim oFlag As New FunctionFlags.cRedeemWebVoucher(objRec)

        Dim oRedeemResult As cRedeemVoucherResult = RedeemWebVoucherProc(oFlag.m_enumVoucherSystem, objJournal, objFromKeyboard, objTrans, bFromMacro, szVoucherCode, bFunctionKeyFixed, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, _
                                            objCCTVDevice, objThisEcr, False)
        Result.iRetCode = oRedeemResult.iRetCode
        Result.szText = oRedeemResult.szText
        Result.szMsgBoxTitleText = oRedeemResult.szMsgBoxTitleText
        Result.szJournalText = oRedeemResult.szJournalText
        Result.bResetFunctionBarPage = oRedeemResult.bResetFunctionBarPage

        Return Result

    End Function

End Class
