' Handles the refund, error-correct, void-transaction and kitchen-printer preview key functions of
' the POS engine. Each handler returns a KEYRETURN_STRUCT, and most failure branches set iRetCode
' to ResultError, often with bResetFunctionBarPage set to False. Refund_Function switches the
' transaction's RefundFlags on or off. ErrorCorrect_Function hands the journal's selected line to
' ErrorCorrectItem. VoidTransaction_Function runs its checks, prompts and reason choice, then
' calls VoidTransProc, which removes subtotal lines, voids the items, fires the per-item
' correction hooks and closes the sale through ProcessMediaFunction with a zero value.
' ShowKPPreview shows the consolidated kitchen document and fails unless the clerk confirms it.
Option Strict Off
Option Explicit On

Imports EposDatabase.cTransaction.eUpdateTransStatus
Imports System.Net.Mail
Imports Newtonsoft.Json
Partial Public Class cEposEngine
    Inherits cEngineBase
    ''' <summary>
    ''' Works as a toggle on objTrans.RefundFlags.IsRefund. When refund mode is on, it switches it
    ''' off. When it is off, it switches it on, but only after checking for sold items, a Pepper
    ''' customer line, refund permission (or a clerk override), an optional reason code and the
    ''' refund method. Each refusal returns ResultError and leaves the transaction's refund state as
    ''' it was.
    ''' </summary>
    Private Function Refund_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                     ByRef objTrans As EposDatabase.cTransaction, _
                                     ByVal objRec As EposDatabase.cFunctionsRec, _
                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                     ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                     ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim sResult As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        sResult.szJournalText = String.Empty
        sResult.szText = String.Empty
        ' The refund options come from the function record's flags: whether a reason code is
        ' wanted, whether an extra receipt is printed, and m_eRefundMethod.
        Dim objRefund As New EposDatabase.FunctionFlags.cRefund(objRec)
        Dim bAllowed As Boolean = False
        Dim bRefundMode As Boolean = False
        ' Permission starts as False and stays False when no clerk security object is loaded. In
        ' that case the override prompt below is used.
        If gblOptions.objClerkSecurity IsNot Nothing Then
            bAllowed = gblOptions.objClerkSecurity.m_bAllowedRefund
        End If
        If objTrans IsNot Nothing Then
            bRefundMode = objTrans.RefundFlags.IsRefund
            If objRefund IsNot Nothing Then
                If bRefundMode = True Then
                    ' Refund mode cannot be switched off once any refund has been performed.
                    ' Otherwise the journal mode text is cleared and the refund type, reason and
                    ' extra-receipt flag go back to none, 0 and False.
                    If objTrans.AnyRefundsDone Then
                        sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        sResult.szText = EposDatabase.cUsrTxt.Txt("Cannot Turn Off Refund Mode When Refunds Have Been Performed")
                        sResult.bResetFunctionBarPage = False
                    Else
                        objJournal.ModeText = String.Empty
                        objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eNone)
                        objTrans.RefundFlags.m_lSelectedReason = 0
                        objTrans.RefundFlags.m_bExtraReceipt = False
                    End If
                Else
                    ' Under Option Strict Off, a nonzero item count from SubTotalItemCount
                    ' converts to True. So any item already sold blocks entering refund mode.
                    If objTrans.SubTotalItemCount(True, False) Then
                        sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        sResult.szText = EposDatabase.cUsrTxt.Txt("Cannot Refund When Items Have Been Sold")
                        sResult.bResetFunctionBarPage = False
                    Else
                        ' A Pepper customer line also blocks refund mode. The test that follows
                        ' lets the permission and reason steps run only if this check set no
                        ' error.
                        If objTrans.GetLineItem(CustomControl.CustomJournal.eLineTypes.ltPepperCustomer) IsNot Nothing Then
                            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            sResult.szText = EposDatabase.cUsrTxt.Txt("Cannot Refund When Pepper Customer On Transaction")
                            sResult.bResetFunctionBarPage = False
                        End If
                        If sResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            If bAllowed = False Then
                                ' Another clerk can authorise the refund. The override counts only
                                ' if that clerk's security grants m_bAllowedRefund. Their clerk
                                ' number goes into objKeyEventArgs.SecurityClerkOverride, which is
                                ' later copied into RefundFlags.m_lClerkManagerOverride.
                                Dim res As cClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, EposDatabase.cUsrTxt.Txt("You Are Not Allowed To Refund Items"), bUnattended, objTrans, False)
                                If res.m_objClerkSecurity IsNot Nothing Then
                                    bAllowed = res.m_objClerkSecurity.m_bAllowedRefund
                                    If bAllowed = True Then
                                        objKeyEventArgs.SecurityClerkOverride = res.m_lClerkUsed
                                    End If
                                End If
                            End If
                            If bAllowed Then
                                ' The reason-code prompt is dropped when no return reason codes
                                ' are set up. For example, if the highest ReasonNo for eReturn is
                                ' 0, bWantReasons becomes False and no dialog is shown.
                                Dim bWantReasons As Boolean = objRefund.GetFlag(EposDatabase.FunctionFlags.cRefund.Flags.eWantReasonCode)
                                If bWantReasons Then
                                    If CInt((New EposDatabase.cReasonCodes()).MaxNo("ReasonNo", "ReasonType=" & EposDatabase.cReasonCodes.eReasonCodes.eReturn)) < 1 Then
                                        bWantReasons = False
                                    End If
                                End If
                                If bWantReasons Then
                                    ' If the dialog returns OK, the chosen reason is stored. If it
                                    ' is cancelled, the reason is set to 0 and the result becomes
                                    ' an error.
                                    Dim frmSelectReasonCode = New PosLink.frmSelectReasonCode()
                                    frmSelectReasonCode.InitList(EposDatabase.cReasonCodes.eReasonCodes.eReturn, Nothing)
                                    frmSelectReasonCode.ShowDialog(m_ObjBaseForm)
                                    If frmSelectReasonCode.DialogResult = Windows.Forms.DialogResult.OK Then
                                        objTrans.RefundFlags.m_lSelectedReason = frmSelectReasonCode.SelectedReason
                                    Else
                                        sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objTrans.RefundFlags.m_lSelectedReason = 0
                                    End If
                                    frmSelectReasonCode.Dispose()
                                    frmSelectReasonCode = Nothing
                                    ' A reason of 0 counts as failure even after OK. So refund
                                    ' mode is never entered without a reason when one is required.
                                    If objTrans.RefundFlags.m_lSelectedReason = 0 Then
                                        sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        sResult.bResetFunctionBarPage = False
                                    End If
                                Else
                                    ' Without a reason prompt, the reason is reset to 0 so that no
                                    ' earlier selection carries over.
                                    objTrans.RefundFlags.m_lSelectedReason = 0
                                End If
                                If sResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                    ' Maps the configured refund method to a refund type.
                                    ' eBackToStockOrVoid asks the clerk, with Cancel as the
                                    ' default button, and any reply other than the first two
                                    ' buttons fails. eVoid and eBackToStock set their type
                                    ' directly, and any other method falls back to back-to-stock.
                                    Select Case objRefund.m_eRefundMethod
                                        Case EposDatabase.FunctionFlags.cRefund.eRefundMethod.eBackToStockOrVoid
                                            Select Case SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Refund"), EposDatabase.cUsrTxt.Txt("Select Refund Type"), 30, EposDatabase.cUsrTxt.Txt("Refund Back To Stock"), EposDatabase.cUsrTxt.Txt("Void"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, frmPopupBase.eButtonSelected.eButton3)
                                                Case frmPopupBase.eButtonSelected.eButton1
                                                    objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eRefundBackToStock)
                                                Case frmPopupBase.eButtonSelected.eButton2
                                                    objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eVoid)
                                                Case Else
                                                    sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    sResult.bResetFunctionBarPage = False
                                            End Select
                                        Case EposDatabase.FunctionFlags.cRefund.eRefundMethod.eVoid
                                            objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eVoid)
                                        Case EposDatabase.FunctionFlags.cRefund.eRefundMethod.eBackToStock
                                            objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eRefundBackToStock)
                                        Case Else
                                            objTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eRefundBackToStock)
                                    End Select
                                    If sResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                        ' On success, the journal shows the refund type's text,
                                        ' and the extra-receipt flag and override clerk are saved
                                        ' on the transaction's refund flags.
                                        objJournal.ModeText = objTrans.RefundFlags.JournalText
                                        objTrans.RefundFlags.m_bExtraReceipt = objRefund.GetFlag(EposDatabase.FunctionFlags.cRefund.Flags.eExtraReceipt)
                                        objTrans.RefundFlags.m_lClerkManagerOverride = objKeyEventArgs.SecurityClerkOverride
                                    End If
                                End If
                            Else
                                sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                sResult.szText = EposDatabase.cUsrTxt.Txt("You Are Not Allowed To Refund")
                                sResult.bResetFunctionBarPage = False
                            End If
                        End If
                    End If
                End If
            Else
                sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                sResult.bResetFunctionBarPage = False
            End If
        Else
            ' Without a transaction there is nothing to put into refund mode, so the standard
            ' no-transaction text is returned.
            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            sResult.szText = EposDatabase.cUsrTxt.NoTransaction
            sResult.bResetFunctionBarPage = False
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' Corrects the line selected in the journal. It fails when nothing is selected or the line is
    ''' already corrected. Loyalty card and Pepper customer lines need an OK confirmation unless
    ''' bUnattended is set. The matching transaction item then goes to ErrorCorrectItem as a
    ''' ctCorrect correction, using the print-abort-receipt, admin-message and mix-tax flags from
    ''' the function record and the global price-override option.
    ''' </summary>
    Private Function ErrorCorrect_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                           ByRef objTrans As EposDatabase.cTransaction, _
                                           ByVal objRec As EposDatabase.cFunctionsRec, _
                                           ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                           ByRef objRearForm As CustomControl.frmRearScreen, _
                                           ByVal bUnattended As Boolean, _
                                           ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                           ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                           ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                           ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT
        Dim sResult As KEYRETURN_STRUCT = New KEYRETURN_STRUCT

        sResult.szJournalText = String.Empty
        sResult.szText = String.Empty

        Dim oItem As CustomControl.CustomJournal.CJournalItem = Nothing
        Dim objError As New EposDatabase.FunctionFlags.cErrorCorrect(objRec)

        If objJournal IsNot Nothing Then
            ' With no journal, oItem stays Nothing and the call fails with "No Item Selected".
            oItem = objJournal.SelectedItem
        End If

        If oItem Is Nothing Then
            sResult.szText = EposDatabase.cUsrTxt.Txt("No Item Selected")
            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
        ElseIf oItem.ErrorCorrected Then
            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            sResult.bResetFunctionBarPage = False
            sResult.szText = EposDatabase.cUsrTxt.Txt("Item Is Already Corrected")
        Else
            ' Reply starts as the first button, OK. Line types with no prompt, and every
            ' unattended call, therefore go straight on to the correction.
            Dim Reply = frmPopupBase.eButtonSelected.eButton1
            If Not bUnattended Then
                Select Case oItem.LineType
                    Case CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard
                        ' The default button here is the second one, Cancel. Any reply other than
                        ' OK ends in ResultError with no message.
                        Reply = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("Are You Sure You Want To Remove This Loyalty Card"), 20, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                    Case CustomControl.CustomJournal.eLineTypes.ltPepperCustomer
                        Reply = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("Are You Sure You Want To Remove This Customer"), 20, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                End Select
            End If

            If Reply = frmPopupBase.eButtonSelected.eButton1 Then

                ' The journal line is mapped to its transaction item through its VisibleKey.
                Dim ItemToCorrect As EposDatabase.cTransItem = objTrans.Item(oItem.VisibleKey)
                If ItemToCorrect IsNot Nothing Then
                    ' sResult is replaced entirely by ErrorCorrectItem's result, so its return
                    ' code and text reach the caller unchanged.
                    sResult = ErrorCorrectItem(objJournal, _
                                               ItemToCorrect, _
                                               EposDatabase.cTransItem.eCorrectionType.ctCorrect, _
                                               False, _
                                               objError.GetFlag(EposDatabase.FunctionFlags.cErrorCorrect.Flags.ePrintAbortReceipt), _
                                               objError.GetFlag(EposDatabase.FunctionFlags.cErrorCorrect.Flags.eAdminMessage), _
                                               objTrans, objError.GetFlag(EposDatabase.FunctionFlags.cErrorCorrect.Flags.eMixTax), objCurrentClerk, objKeyEventArgs, objRearForm, _
                                               bUnattended, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eAllowPriceOverRide), False, _
                                               objFromKeyboard, gblOptions.cThisECR, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, Me.CurrentMode, True)
                Else
                    sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    sResult.bResetFunctionBarPage = False
                    ' A new-price line with no matching item fails without message text; other
                    ' line types show "Failed To Get Item For Transaction".
                    If Not oItem.LineType = CustomControl.CustomJournal.eLineTypes.ltNewPrice Then
                        sResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Get Item For Transaction")
                    End If
                End If
            Else
                sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                sResult.bResetFunctionBarPage = False
            End If
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Voids the whole transaction in two phases. The checks run only when bWantPrompts is True: no
    ''' tender taken, at least one item, permission to correct stored items, and a "Clear
    ''' Transaction ?" confirmation when attended. The second phase optionally asks for a void
    ''' reason and then hands the transaction to VoidTransProc. When bWantPrompts is False, all
    ''' checks and the reason prompt are skipped.
    ''' </summary>
    Private Function VoidTransaction_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                              ByRef objTrans As EposDatabase.cTransaction, _
                                              ByVal objRec As EposDatabase.cFunctionsRec, _
                                              ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                              ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                              ByVal bWantPrompts As Boolean, _
                                              ByRef objRearForm As CustomControl.frmRearScreen, _
                                              ByVal bFromMacro As Boolean, _
                                              ByVal bUnattended As Boolean, _
                                              ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                              ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                              ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                              ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        Dim sResult As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        sResult.szJournalText = String.Empty
        sResult.szText = String.Empty
        ' iRetCode starts at ResultOK. A call with bWantPrompts False and a transaction present
        ' therefore goes straight through to the void.
        sResult.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim eResponse As System.Windows.Forms.DialogResult
        Dim objVoidTransaction As New EposDatabase.FunctionFlags.cVoidTransaction(objRec)
        Dim lReasonNo As Long = 0

        If objTrans IsNot Nothing Then
            If bWantPrompts Then
                ' A nonzero tendered total converts to True, so the void is refused once any
                ' tender has been applied.
                If objTrans.TotalTendered(False, False) Then
                    sResult.szText = EposDatabase.cUsrTxt.Txt("Not Allowed After Tender")
                    sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                Else
                    If objTrans.TotalItemsCount(False, True) > 0 Then
                        Dim bCanDoVoid As Boolean = False
                        Dim res As cClerkSecurityOverrideResult = Nothing
                        ' Stored items need m_bAllowErrorCorrectStoredItems from the current
                        ' clerk's security, or an override from another clerk. An unattended call
                        ' skips this and is allowed. A transaction with no stored items needs no
                        ' permission.
                        If objTrans.StoredItemsCount(False) > 0 Then
                            bCanDoVoid = False
                            If gblOptions.objClerkSecurity IsNot Nothing Then
                                bCanDoVoid = gblOptions.objClerkSecurity.m_bAllowErrorCorrectStoredItems
                            End If
                            If bCanDoVoid = False Then
                                If bUnattended = False Then
                                    res = ClerkSecurityOverride(objCurrentClerk, EposDatabase.cUsrTxt.Txt("You Cannot Correct Stored Items"), bUnattended, objTrans, False)
                                    If res.m_objClerkSecurity IsNot Nothing Then
                                        bCanDoVoid = res.m_objClerkSecurity.m_bAllowErrorCorrectStoredItems
                                        If bCanDoVoid = True Then
                                            ' The overriding clerk is recorded on objKeyEventArgs,
                                            ' which VoidTransProc passes to VOIDTransaction.
                                            objKeyEventArgs.SecurityClerkOverride = res.m_lClerkUsed
                                        End If
                                    End If
                                Else
                                    bCanDoVoid = True
                                End If
                            End If
                        Else
                            bCanDoVoid = True
                        End If
                        If bCanDoVoid Then
                            If bUnattended = False Then
                                ' Cancel is the default button. Choosing it returns ResultError
                                ' with no text, so the transaction is left untouched.
                                If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), _
                                                    EposDatabase.cUsrTxt.Txt("Clear Transaction") & " ?", _
                                                    30, _
                                                    EposDatabase.cUsrTxt.Txt("OK"), _
                                                    EposDatabase.cUsrTxt.Txt("Cancel"), _
                                                    String.Empty, String.Empty, _
                                                    frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                                    sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                            End If
                        Else
                            sResult.szText = EposDatabase.cUsrTxt.Txt("You Cannot Correct Stored Items")
                            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            sResult.bResetFunctionBarPage = False
                        End If
                    Else
                        sResult.szText = EposDatabase.cUsrTxt.Txt("No Items In Transaction")
                        sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                End If
            End If
        Else
            sResult.bResetFunctionBarPage = False
            sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            sResult.szText = EposDatabase.cUsrTxt.NoTransaction
        End If

        ' The void runs only if every check above left the result at ResultOK.
        If sResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            Dim arrItemsToRemove As New ArrayList

            If bWantPrompts Then
                ' The reason dialog is shown only when the function's eCorrectionReason flag is
                ' set and the call is attended. lReasonNo starts at 0 and is passed only to
                ' ShowReasons, so on every other path the void gets reason 0.
                If objVoidTransaction.GetFlag(EposDatabase.FunctionFlags.cVoidTransaction.Flags.eCorrectionReason) Then
                    If bUnattended = False Then
                        eResponse = ShowReasons(lReasonNo, EposDatabase.cReasonCodes.eReasonCodes.eVoid, Nothing)
                    Else
                        eResponse = System.Windows.Forms.DialogResult.OK
                    End If
                Else
                    eResponse = System.Windows.Forms.DialogResult.OK
                End If
            Else
                eResponse = System.Windows.Forms.DialogResult.OK
            End If

            If eResponse = System.Windows.Forms.DialogResult.OK Then
                If objTrans IsNot Nothing Then
                    ' sResult is replaced by VoidTransProc's result, which comes from
                    ' ProcessMediaFunction.
                    sResult = VoidTransProc(objTrans, objVoidTransaction.GetFlag(EposDatabase.FunctionFlags.cVoidTransaction.Flags.ePrintTransaction), True, bUnattended, objJournal, objCurrentClerk, arrItemsToRemove, objSalesBroadcast, objCCTVDevice, objRearForm, objRearDisplay, lReasonNo, objKeyEventArgs, objFromKeyboard, bFromMacro, objThisEcr)
                Else
                    sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    sResult.szText = EposDatabase.cUsrTxt.NoTransaction
                End If
            Else
                ' A cancelled reason dialog stops the void before anything is removed.
                sResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                sResult.bResetFunctionBarPage = False
            End If
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' Removes all items from objTrans and closes it as a void; objTrans comes back as the clerk's
    ''' next sale. arrItemsToRemove is replaced with the list of items the void removed.
    ''' </summary>
    Private Function VoidTransProc(ByRef objTrans As EposDatabase.cTransaction, _
                                   ByVal bPrintVoidTransactionReceipt As Boolean, _
                                   ByVal bUpdateKvStatus As Boolean, _
                                   ByVal bUnattended As Boolean, _
                                   ByVal objJournal As CustomControl.CustomJournal, _
                                   ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                   ByRef arrItemsToRemove As ArrayList, _
                                   ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                   ByVal objCCTVDevice As EposDatabase.cCCTVDevice, _
                                   ByVal objRearForm As CustomControl.frmRearScreen, _
                                   ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                   ByVal lReasonCode As Long, _
                                   ByVal objKeyEventArgs As PosLinkKeyEventArgs, _
                                   ByVal objFromKeyboard As CustomControl.KeyboardControl, _
                                   ByVal bFromMacro As Boolean, _
                                   ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        Dim sResult As KEYRETURN_STRUCT = New KEYRETURN_STRUCT

        ' Subtotal lines are removed first. VOIDTransaction then voids the rest, using the reason
        ' code and the override clerk from objKeyEventArgs, and returns the items it removed.
        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, EposDatabase.cLog.eLogType.ePOS, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
        arrItemsToRemove = objTrans.VOIDTransaction(gblOptions.szAppPath, EposDatabase.cLog.eLogType.ePOS, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, lReasonCode, objKeyEventArgs.SecurityClerkOverride)
        If arrItemsToRemove IsNot Nothing Then
            ' Each removed item, skipping Nothing entries, goes through OnBeforeErrorCorrectItem
            ' and then OnAfterErrorCorrectItem as a ctDelete correction carrying the same reason
            ' code.
            For Each oItem As EposDatabase.cTransItem In arrItemsToRemove
                If oItem IsNot Nothing Then
                    OnBeforeErrorCorrectItem(objThisEcr, objJournal, oItem, EposDatabase.cTransItem.eCorrectionType.ctDelete, objCurrentClerk, objKeyEventArgs, objTrans, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, False)
                    OnAfterErrorCorrectItem(objJournal, oItem, EposDatabase.cTransItem.eCorrectionType.ctDelete, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, False, False, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, Nothing, True, lReasonCode, False, True)
                End If
            Next oItem
        End If

        ' The kitchen status is set to eCancelCheck only when bUpdateKvStatus is True.
        ' VoidTransaction_Function always passes True.
        If bUpdateKvStatus Then
            cPrinting.UpdateKVStatus(gblOptions.szAppPath, objTrans, cKVDocument.enumQSRStatus.eCancelCheck, objThisEcr, objCurrentClerk, Nothing, False)
        End If

        ' The sign-on message is sent to the rear display only on attended calls.
        If Not bUnattended Then
            RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
        End If

        ' These flags are set before ProcessMediaFunction receives objTrans. The void receipt follows the
        ' function's ePrintTransaction flag, and the normal receipt is always suppressed.
        objTrans.PrintVoidTransactionReceipt = bPrintVoidTransactionReceipt
        objTrans.PrintReceipt = False
        ' The transaction is closed out through ProcessMediaFunction with a zero value. Its result is
        ' copied into sResult, so the caller sees ProcessMediaFunction's return code and text. objThisEcr
        ' must not be Nothing here because EcrLocation is read from it.
        ProcessMediaFunction(objJournal, gblOptions.szAppPath, objThisEcr, Nothing, 0.0, False, String.Empty, EposDatabase.cKeyboardWedge.ReaderTypes.enotspecifed, -1, False, objTrans, gblOptions.objClerkSecurity, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, objThisEcr.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, True, False, cTransItem.eAddSource.eKeyboard, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty).CopyIn(sResult)

        Return sResult
    End Function

    ''' <summary>
    ''' Builds the kitchen printer preview for the transaction with cPrinting.KPPreview, using this
    ''' terminal's receipt printer and no local send options. If a consolidated document comes back,
    ''' it is shown in a modal, topmost receipt viewer whose OK button reads Confirm.
    ''' </summary>
    Private Function ShowKPPreview(ByRef objTrans As EposDatabase.cTransaction, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT
        Dim sReply As cPrinting.cSendToKPsResult
        Dim frmViewReceipt As frmViewReceipt
        Dim sRetVal As New KEYRETURN_STRUCT

        sRetVal.szJournalText = String.Empty
        sRetVal.szText = String.Empty

        sReply = cPrinting.KPPreview(objTrans, False, cPrinting.eKPLocalSendOptions.eNone, gblOptions.cThisECR.ReceiptPrinter, objCurrentClerk, gblOptions.cThisECR, String.Empty)
        ' When KPPreview returns no consolidated document, no dialog is shown and the result comes
        ' back with its fields unchanged apart from the two empty strings.
        If sReply.m_objConsolidatedDoc IsNot Nothing Then
            frmViewReceipt = New frmViewReceipt(sReply.m_objConsolidatedDoc, True, False)
            frmViewReceipt.TopMost = True
            frmViewReceipt.Title = EposDatabase.cUsrTxt.Txt("KP Document Preview")
            frmViewReceipt.WantExitButton = True
            frmViewReceipt.btnOK.Text = EposDatabase.cUsrTxt.Txt("Confirm")
            frmViewReceipt.BringToFront()
            frmViewReceipt.ShowDialog(m_ObjBaseForm)
            ' Any close other than OK, such as the exit button, returns ResultError and keeps the
            ' current function bar page.
            If frmViewReceipt.DialogResult <> DialogResult.OK Then
                sRetVal.bResetFunctionBarPage = False
                sRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            frmViewReceipt.Dispose()
        End If

        Return sRetVal
    End Function

End Class
