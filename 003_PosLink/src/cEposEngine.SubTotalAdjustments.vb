' Handles the subtotal stage of a sale and the adjustment (discount/reward) key on the POS engine,
' plus one UI-thread wrapper for the software update. Kiosk allocation and the adjustment key both
' end in PrepareSubTotal. PrepareSubTotal can call CalcSubTotalAdjustmentsProc, which runs each
' loyalty interface before the transaction recalculates its own subtotal adjustments, and then
' adds the subtotal line. When an adjustment is keyed after the subtotal has been taken, the
' subtotal lines are removed first and PrepareSubTotal rebuilds them afterwards, so the subtotal
' always follows the newly triggered adjustment. Most methods share the engine's CurrentMode,
' CurrencySymbolFormatted and gblOptions defaults rather than holding state of their own.
Imports EposComms
Imports System.ServiceProcess
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports System.Security.Cryptography.X509Certificates
Imports BiometricsV2

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Builds the kiosk order's transaction ready for payment: for a Version2 AllocateOrderKiosk
    ''' call it first strips existing subtotal adjustment lines and HideReverseOnScreen adjustment
    ''' lines, then takes the subtotal, then adds one media line per tender item and saves the
    ''' transaction to the track file. Results and errors go back through e.m_objKioskOrderResult,
    ''' which is why e is ByRef.
    ''' </summary>
    Private Sub m_objAcrelecKiosk_OnAllocatePayments(ByVal sender As Object, ByRef e As cAcrelecKiosk.AcrelecAllocateOrderEventArgs) Handles m_objAcrelecKiosk.OnAllocatePayments


        ' A fresh args object with default values; only its SecurityClerkOverride is read here, by
        ' the removal calls and by PrepareSubTotal.
        Dim objPosEventArgs As New PosLinkKeyEventArgs

        ' Passed to PrepareSubTotal as bCalcSubTotalAdjustments, so adjustments are recalculated
        ' only after they were stripped below; for other versions or function numbers the existing
        ' adjustment lines are kept as they are.
        Dim bProcessing As Boolean = False
        If e.m_objKioskOrder.Version = cInterfaces.cAcrelecKioskInterface.eVersion.Version2 Then
            If e.m_objKioskOrder.m_eFunctionNumber = cKioskOrders.cKioskOrdersRec.eFunctionIds.AllocateOrderKiosk Then
                bProcessing = True
                e.m_objKioskOrderResult.m_objTransaction.RemoveSubTotalAdjustmentLines(e.m_szAppPath, cLog.eLogType.PrepareSubtotal, Nothing, CurrencySymbolFormatted, e.m_objKioskClerk, e.m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, objPosEventArgs.SecurityClerkOverride)

                Dim objAdjustments As cAdjustments = New cAdjustments
                Dim colAdjustmentNoUsedForReverse As Hashtable = New Hashtable
                ' Walks every cached adjustment in priority order and collects the numbers of
                ' those whose apply method is HideReverseOnScreen.
                Dim ArrList As ArrayList = objAdjustments.SortedPriorityCache(cAdjustments.cAdjustmentSort.eSortOrder.Priority)
                If ArrList IsNot Nothing Then
                    For Each objAdj As cAdjustmentsItem In ArrList
                        If objAdj IsNot Nothing Then
                            If objAdj.m_ApplyMethod = cAdjustmentsItem.eAutoApplyMethod.HideReverseOnScreen Then
                                ' The hashtable is keyed by adjustment number, so duplicates
                                ' collapse: two items both numbered 7 give one key, 7.
                                If colAdjustmentNoUsedForReverse.ContainsKey(objAdj.m_lAdjustMentNo) = False Then
                                    colAdjustmentNoUsedForReverse.Add(objAdj.m_lAdjustMentNo, objAdj.m_lAdjustMentNo)
                                End If
                            End If
                        End If
                    Next
                End If
                ' The removal call is skipped when no adjustment uses HideReverseOnScreen.
                If colAdjustmentNoUsedForReverse.Count > 0 Then
                    e.m_objKioskOrderResult.m_objTransaction.RemoveAdjustmentLines(e.m_szAppPath, colAdjustmentNoUsedForReverse, cLog.eLogType.PrepareSubtotal, Nothing, CurrencySymbolFormatted, e.m_objKioskClerk, e.m_objThisEcr, Nothing, Nothing, Nothing, Nothing, 0)
                End If


            End If
        End If
        ' Unattended with no journal, rear screen or broadcast targets; because objJournal is
        ' Nothing the journal preview step in PrepareSubTotal does nothing even though bNoPreview
        ' is False.
        PrepareSubTotal(Nothing, e.m_szAppPath, False, e.m_objKioskOrderResult.m_objTransaction, e.m_objKioskClerk, Nothing, Nothing, Nothing, Nothing, e.m_objThisEcr, objPosEventArgs, True, False, bProcessing, False, cLog.eLogType.PrepareSubtotal)
        If e.m_objKioskOrder.m_arrTenderItems IsNot Nothing Then
            If e.m_objKioskOrder.m_arrTenderItems.Length > 0 Then
                For Each objTenderItem As cKioskOrders.cKioskOrdersRec.cKioskOrderTenderItem In e.m_objKioskOrder.m_arrTenderItems
                    Dim objModia As cMedia = New cMedia
                    ' A media id of 0 or below is replaced by the default media number, and the
                    ' replacement is written back into the tender item itself.
                    If objTenderItem.m_lMediaID < 1 Then
                        objTenderItem.m_lMediaID = e.m_lDefaultMediaNo
                    End If
                    ' Each tender overwrites m_objMediaRec and m_objMediaLineItem, so after the
                    ' loop they hold the lookup and line of the last tender; a last tender that is
                    ' not found leaves m_objMediaRec as Nothing.
                    e.m_objKioskOrderResult.m_objMediaRec = objModia.FindCache(objTenderItem.m_lMediaID)
                    If e.m_objKioskOrderResult.m_objMediaRec IsNot Nothing Then
                        e.m_objKioskOrderResult.m_objMediaLineItem = e.m_objKioskOrderResult.m_objTransaction.AddMedia(Nothing, e.m_szCurrSymbol, e.m_objKioskOrderResult.m_objMediaRec, objTenderItem.m_dAmount, e.m_objKioskClerk, e.m_objThisEcr, Nothing, Nothing, Nothing, 0, String.Empty, 0, Nothing, Date.MinValue, String.Empty, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, objTenderItem.m_szRef, 1, False, e.m_iPosLocation, 0, cTransItem.eAddSource.EposKioskController, String.Empty, String.Empty, 0, String.Empty, 0, 0, 0, String.Empty, e.m_szBaseCurrencyType, 0, String.Empty, String.Empty, "", Date.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                    Else
                        ' The loop goes on after an invalid media, and a later valid tender does
                        ' not clear the flag; m_szError holds the message for the last invalid
                        ' media id met.
                        e.m_objKioskOrderResult.m_bError = True
                        e.m_objKioskOrderResult.m_szError = "Media " & objTenderItem.m_lMediaID & " Not Valid"
                    End If
                Next
                ' The transaction is serialized only when every tender found its media. Serialize
                ' reports through m_szError, so any non-empty text there after the call is turned
                ' into an error flag. An order with no tender items is never serialized here.
                If e.m_objKioskOrderResult.m_bError = False Then
                    e.m_objKioskOrderResult.m_objTransaction.Serialize(e.m_objKioskOrderResult.m_szTrackFile, e.m_objKioskOrderResult.m_szError)
                    If e.m_objKioskOrderResult.m_szError.Length > 0 Then
                        e.m_objKioskOrderResult.m_bError = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs every loyalty interface against the transaction in a fixed order (5Loyalty, Pepper,
    ''' PlayTech Neon, ThankQ, EagleEye, Como, Logic Group) and then has the transaction work out
    ''' its own subtotal adjustments, so those adjustments see whatever the loyalty steps added.
    ''' eLogID defaults to eSubTotal when the caller omits it; PrepareSubTotal passes its own.
    ''' </summary>
    Public Sub CalcSubTotalAdjustmentsProc(ByRef objJournal As CustomJournal, szAppPath As String, ByRef objTrans As cTransaction,
                                           ByRef objCurrentClerk As cClerkRec, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objRearForm As frmRearScreen,
                                           objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, objThisEcr As cECRRec,
                                           ByRef objKeyEventArgs As PosLinkKeyEventArgs, bUnattended As Boolean, eCurrentMode As EngineEnums.eMode,
                                           bIgnoreCorrectedAtPayment As Boolean, Optional eLogID As cLog.eLogType = cLog.eLogType.eSubTotal, Optional bDontCalcServiceCharge As Boolean = False)

        Process5LoyaltySubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, String.Empty, True, objThisEcr)
        ProcessPepperSubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, cInterfaces.cPepperInterface.eNumAutoApplyMetods.SubTotal, String.Empty)
        ProcessPlayTechNeonSubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, 0, True, objThisEcr)
        ProcessThankQSubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, 0, True, objThisEcr)
        ProcessEagleEyeSubTotal(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, String.Empty)


        Dim objRet As KEYRETURN_STRUCT
        ' A Como error is only reported, as a message box when attended and silently when
        ' unattended, and processing carries on to the next step.
        objRet = ProcessComoLoyalty(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
        If objRet.iRetCode = EngineEnums.eNumRetCode.ResultError Then
            If bUnattended = False Then
                SafeShowMsgBox("Como Error", objRet.szText, 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        End If

        ' A Logic Group error, unlike Como, stops the whole step: the payment screen is left if it
        ' is showing and the transaction's subtotal adjustments are not recalculated.
        objRet = ProcessLogicGroupLoyalty(objJournal, objCurrentClerk, objTrans, objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr, bUnattended)
        If objRet.iRetCode = EngineEnums.eNumRetCode.ResultError Then
            If eCurrentMode = EngineEnums.eMode.ePaymentScreen Then
                ExitCurrentMode(objTrans)
            End If
            ' Clears the journal's SuspendUpdate flag before the early exit so the journal is not
            ' left suspended.
            If objJournal IsNot Nothing Then
                objJournal.SuspendUpdate = False
            End If
            Exit Sub
        End If

        ' The final step; bDontCalcServiceCharge is passed straight through, and PrepareSubTotal
        ' always sends False for it.
        objTrans.CalcSubtotalAdjustments(szAppPath, eLogID, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, bUnattended, bIgnoreCorrectedAtPayment, bDontCalcServiceCharge)
    End Sub

    ''' <summary>
    ''' Takes the sale's subtotal. The loyalty and subtotal adjustments are worked out again when
    ''' bCalcSubTotalAdjustments is set (callers that kept the adjustment lines pass False), the
    ''' prompt rewards are offered when asked, and the subtotal line is added. Unless bNoPreview is
    ''' set, the journal then shows the amount to pay.
    ''' </summary>
    Public Sub PrepareSubTotal(Optional ByRef objJournal As CustomJournal = Nothing, Optional ByVal szAppPath As String = "", Optional ByVal bNoPreview As Boolean = False,
                               Optional ByRef objTrans As cTransaction = Nothing, Optional ByRef objCurrentClerk As cClerkRec = Nothing,
                               Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByRef objRearForm As frmRearScreen = Nothing,
                               Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing,
                               Optional ByVal objThisEcr As cECRRec = Nothing, Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing,
                               Optional ByVal bUnattended As Boolean = False, Optional ByVal bDisplayPromptAdjustments As Boolean = False,
                               Optional ByVal bCalcSubTotalAdjustments As Boolean = True, Optional ByVal bIgnoreCorrectedAtPayment As Boolean = False,
                               Optional ByVal eLogID As cLog.eLogType = cLog.eLogType.PrepareSubtotal)
        ' Nothing to subtotal without a transaction; every later step dereferences objTrans.
        If objTrans Is Nothing Then Exit Sub
        ' Empty path, missing ECR and missing key args fall back to the global options and a new
        ' args object, so callers may omit them.
        If szAppPath.Length = 0 Then szAppPath = gblOptions.szAppPath
        If objThisEcr Is Nothing Then objThisEcr = gblOptions.cThisECR
        If objKeyEventArgs Is Nothing Then objKeyEventArgs = New PosLinkKeyEventArgs

        cLog.Log(szAppPath, eLogID, "PrepareSubTotal " & objTrans.TransactionGUID)

        If bCalcSubTotalAdjustments Then
            ' CurrentMode is read at the time of the call, so the Logic Group error path inside
            ' only leaves the payment screen if that screen is active now.
            CalcSubTotalAdjustmentsProc(objJournal, szAppPath, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr,
                                        objKeyEventArgs, bUnattended, CurrentMode, bIgnoreCorrectedAtPayment, eLogID, False)
        End If

        If bDisplayPromptAdjustments Then
            DisplayPromptAdjustments(objJournal, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended)
        End If

        ' Added after the adjustments and prompt rewards so the subtotal line reflects them.
        objTrans.AddSubTotal(szAppPath, eLogID, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice)

        If bNoPreview = False AndAlso objJournal IsNot Nothing Then
            objJournal.SubTotalAsChange = False
            ' Shows the amount still to pay, as returned by TotalToPay(False), as a subtotal
            ' rather than as change.
            objJournal.SubTotal = objTrans.TotalToPay(False)
        End If
    End Sub

    ''' <summary>
    ''' Handles an adjustment key press. The path is: sign-on check, a transaction that is not in
    ''' wastage mode, and an adjustment found by number. When attended, an active PLU select mode
    ''' takes the key over as a stock enable/disable; otherwise the validation code and reason code
    ''' prompts run. The adjustment is then triggered, with the subtotal removed before it and
    ''' rebuilt after it when one had been taken. Every failure is returned as a ResultError in the
    ''' KEYRETURN_STRUCT with user text.
    ''' </summary>
    Public Function Adjustment_KeyAction(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, lAdjustmentNo As Long, objFromKeybard As KeyboardControl, bFromMacro As Boolean, szVoucherCode As String, eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, bUnattended As Boolean, ByRef objAdjustmentResult As cTransaction.cAdjustmentResult, bRedeemVoucherAtEnd As Boolean,
                                         eRewardType As cTransItem.enumAdjustmentRewardType,
                                         iMaxTriggerTimes As Integer, bByPassChecks As Boolean, iUsePoints As Integer, ByRef objCurrentClerk As cClerkRec, objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' False by default; set only when the transaction already had a subtotal, so the subtotal
        ' is rebuilt only in that case.
        Dim bRecalcSubTotal As Boolean
        Dim eIRCJob As cUDPSender.eIRCJobTypes

        Dim bResult As KEYRETURN_STRUCT = Nothing
        ' bDoSuspendUpdate decides whether the PLU select mode is reset; bDoSuspendUpdateAtend set
        ' to False makes the method return straight after the PLU select handling instead of
        ' triggering the adjustment.
        Dim bDoSuspendUpdate As Boolean = True
        Dim bDoSuspendUpdateAtend As Boolean = True
        bResult.szText = String.Empty
        bResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
        ' Overwrites the defaults set just above, so the sign-on check's result is the starting
        ' result for everything below.
        bResult = SignOnCheck(objJournal, objTrans, objFromKeybard, bFromMacro, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objThisEcr)
        If bResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If objTrans IsNot Nothing Then
                If objTrans.WastageFlags.IsWastage = False Then
                    Dim objAdjust As cAdjustmentsItem = New cAdjustments().FindCache(lAdjustmentNo)
                    If objAdjust IsNot Nothing Then

                        If bUnattended = False Then
                            If m_objPluSelectMode IsNot Nothing Then
                                ' While a PLU select mode is active, the key number is not used as
                                ' an adjustment.
                                If m_objPluSelectMode.m_eMode <> EngineEnums.EnumPluSelectMode.None Then
                                    Dim bPluSelectOk As Boolean = False
                                    Dim szAccountNumbers As String = New String("")
                                    Select Case m_objPluSelectMode.m_eMode
                                        Case EngineEnums.EnumPluSelectMode.DisableItem
                                            ' The key's adjustment number is used as the item
                                            ' number to disable; both cases pass the same
                                            ' StockPurchasedCountDown state, and only the mode
                                            ' argument tells disable from enable.
                                            Dim iEnableDisableItemNo As Long = lAdjustmentNo
                                            Dim eEnableDisableState As cPluStockRec.eNumCountDownType = cPluStockRec.eNumCountDownType.StockPurchasedCountDown
                                            EnableDisableItemProc(eEnableDisableState, iEnableDisableItemNo, EngineEnums.EnumPluSelectMode.DisableItem, True, "ProcessPLU", cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.eNotOk, 0)
                                            eIRCJob = cUDPSender.eIRCJobTypes.ExternalStockURL
                                            bPluSelectOk = True
                                            ' Payload is item number, line feed, state as its enum
                                            ' number; with item 42 the UDP message below becomes
                                            ' mode number, LF, 42, LF, state number.
                                            szAccountNumbers = iEnableDisableItemNo & Chr(10) & eEnableDisableState
                                            bDoSuspendUpdate = True
                                            bDoSuspendUpdateAtend = False
                                        Case EngineEnums.EnumPluSelectMode.EnableItem
                                            Dim iEnableDisableItemNo As Long = lAdjustmentNo
                                            Dim eEnableDisableState As cPluStockRec.eNumCountDownType = cPluStockRec.eNumCountDownType.StockPurchasedCountDown
                                            EnableDisableItemProc(eEnableDisableState, iEnableDisableItemNo, EngineEnums.EnumPluSelectMode.EnableItem, True, "ProcessPLU", cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.eNotOk, 0)
                                            eIRCJob = cUDPSender.eIRCJobTypes.ExternalStockURL
                                            bPluSelectOk = True
                                            szAccountNumbers = iEnableDisableItemNo & Chr(10) & eEnableDisableState
                                            bDoSuspendUpdate = True
                                            bDoSuspendUpdateAtend = False

                                        ' Any other mode sends no UDP job and resets the mode, but
                                        ' bDoSuspendUpdateAtend stays True, so the key then
                                        ' carries on as a normal adjustment.
                                        Case Else
                                            bPluSelectOk = False
                                            bDoSuspendUpdate = True
                                    End Select

                                    If bPluSelectOk AndAlso szAccountNumbers.Length > 0 Then
                                        ' Sent only for enable/disable with a non-empty payload,
                                        ' through the proxy option flag, logged under
                                        ' AdjustmentKey.
                                        RunUDPJob(gblOptions.szAppPath, eIRCJob, CStr(m_objPluSelectMode.m_eMode) & Chr(10) & szAccountNumbers, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eIRCServerProxy), True, True, cLog.eLogType.AdjustmentKey)
                                    End If
                                    If bDoSuspendUpdate Then
                                        m_objPluSelectMode.Reset(objJournal)
                                    End If
                                    If bDoSuspendUpdateAtend = False Then
                                        ' Early return after an enable/disable; the result is
                                        ' still the sign-on check's result, normally OK.
                                        Return bResult
                                    End If
                                End If
                            End If
                            If bResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                If bByPassChecks = False Then
                                    ' Asked only when the adjustment has a validation code and the
                                    ' caller did not bypass checks.
                                    If objAdjust.ValidationCode.Length > 0 Then
                                        Dim bErr As Boolean = False
                                        Dim szCode As String = String.Empty
                                        Dim bEscaped As Boolean = False
                                        Dim frmDlg As New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, cGlobalOptions.GetOption.DefaultTheme,
                                                                            objThisEcr.GetFlag1(cECRRec.eFlags1.PopupNumericKeyboard),, False, "", cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
                                        frmDlg.Title = cUsrTxt.Txt("Enter Validation Code")
                                        frmDlg.Showdialog(m_ObjBaseForm)
                                        ' Cancel counts as escaped and fails with empty text. OK
                                        ' with nothing typed leaves szCode empty, which then fails
                                        ' the comparison against the non-empty code.
                                        If frmDlg.DialogResult = Windows.Forms.DialogResult.OK Then
                                            If frmDlg.Text.Length > 0 Then
                                                szCode = frmDlg.Text
                                            End If
                                        Else
                                            bEscaped = True
                                        End If
                                        frmDlg.Dispose()
                                        frmDlg = Nothing

                                        If bEscaped Then
                                            bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            bResult.szText = String.Empty
                                        Else
                                            ' Case-insensitive match: typing abc12 passes a code
                                            ' stored as ABC12.
                                            If szCode.ToUpper <> objAdjust.ValidationCode.ToUpper Then
                                                bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                bResult.szText = cUsrTxt.Txt("Invalid Validation Code")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Starts from the adjustment's own reason code; it is kept when the prompt
                        ' is skipped, cancelled, or closed with no selection, and is passed to
                        ' TriggerAdjustment.
                        Dim lReasonCodeUpdate As Long = objAdjust.m_lReasonCode
                        If bUnattended = False Then
                            If bResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                If bByPassChecks = False Then
                                    If objAdjust.PromptForReason Then
                                        Dim objReasons As New cReasonCodes
                                        Dim iReasonCodeCount As Integer = 0
                                        Dim popupselect As New frmSelectItem(objThisEcr.GetFlag1(cECRRec.eFlags1.PopupNumericKeyboard), cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cUsrTxt.Txt("Reason"), cUsrTxt.Txt("Description"))
                                        popupselect.TitleColour = cGlobalOptions.GetOption.m_TextColour
                                        popupselect.Title = cUsrTxt.Txt("Select Adjustment Reason")
                                        Dim objReasonRec As cReasonCodesRec
                                        Dim bAdd As Boolean
                                        ' First pass only finds out whether any adjustment reason
                                        ' code is tied to this adjustment through LongItemData.
                                        Dim theSortedList As System.Collections.SortedList = objReasons.SortedCache(cReasonCodes.eReasonCodes.AdjustmentReasonCodes, False)
                                        If theSortedList IsNot Nothing Then
                                            Dim bMatchFound As Boolean = False
                                            For Each DE As DictionaryEntry In theSortedList
                                                objReasonRec = CType(DE.Value, cReasonCodesRec)
                                                If objReasonRec.LongItemData = objAdjust.m_lAdjustMentNo Then
                                                    bMatchFound = True
                                                    Exit For
                                                End If
                                            Next
                                            ' Second pass filters the list: if some code is tied
                                            ' to this adjustment, only those tied codes are shown;
                                            ' otherwise only codes with LongItemData of 0 or below
                                            ' are shown. For adjustment 5, codes tied to 0, 5 and
                                            ' 8 show just the 5 code; codes tied to 0 and 8 show
                                            ' just the 0 code.
                                            For Each DE As DictionaryEntry In theSortedList
                                                objReasonRec = CType(DE.Value, cReasonCodesRec)
                                                bAdd = True
                                                If bMatchFound Then
                                                    If objReasonRec.LongItemData <> objAdjust.m_lAdjustMentNo Then
                                                        bAdd = False
                                                    End If
                                                ElseIf objReasonRec.LongItemData > 0 Then
                                                    If objReasonRec.LongItemData <> objAdjust.m_lAdjustMentNo Then
                                                        bAdd = False
                                                    End If
                                                End If
                                                If bAdd Then
                                                    popupselect.AddItem(objReasonRec.m_lCodeNo, objReasonRec.Description, objReasonRec.m_lCodeNo)
                                                    iReasonCodeCount += 1
                                                End If
                                            Next
                                        End If
                                        If lReasonCodeUpdate > 0 Then
                                            ' Preselects the adjustment's default reason so
                                            ' accepting the dialog as shown keeps it.
                                            popupselect.SelectItemFromItemData(lReasonCodeUpdate)
                                        End If
                                        ' The dialog is shown only when at least one code passed
                                        ' the filter.
                                        If iReasonCodeCount > 0 Then
                                            popupselect.ShowDialog(m_ObjBaseForm)
                                            If popupselect.DialogResult = Windows.Forms.DialogResult.OK Then
                                                Dim objResult As RoundedListview.RoundedListViewItem = popupselect.SelectedItem
                                                If objResult IsNot Nothing Then
                                                    lReasonCodeUpdate = objResult.ItemData
                                                End If
                                            End If
                                        End If
                                        popupselect.Dispose()
                                        popupselect = Nothing
                                        ' Compulsory applies only when a list was offered, so with
                                        ' no matching codes the adjustment goes ahead without a
                                        ' reason even if one is compulsory; a code below 1 after
                                        ' the prompt fails.
                                        If iReasonCodeCount > 0 Then
                                            If objAdjust.ReasonCodeCompulsory Then
                                                If lReasonCodeUpdate < 1 Then
                                                    bResult.szText = objAdjust.Description(False) & " Reason Code Compulsory"
                                                    bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    bResult.bResetFunctionBarPage = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If bResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            Dim bDontremoveSubTotalAdjustments As Boolean = True

                            ' Once the subtotal has been taken, its lines are removed before the
                            ' adjustment is triggered and rebuilt later. The flag sent to
                            ' RemoveSubTotalLines, and later used as PrepareSubTotal's
                            ' bCalcSubTotalAdjustments, is True unless the adjustment has
                            ' DontRemoveSubTotalAdjustmentsInPayment set.
                            If objTrans.DoneSubTotal Then
                                bRecalcSubTotal = True
                                bDontremoveSubTotalAdjustments = Not objAdjust.DontRemoveSubTotalAdjustmentsInPayment
                                objTrans.RemoveSubTotalLines(gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, bDontremoveSubTotalAdjustments, objRearForm, objRearDisplay, objCCTVDevice)
                            End If

                            If objKeyEventArgs Is Nothing Then
                                objKeyEventArgs = New PosLinkKeyEventArgs
                            End If
                            ' The keyed adjustment is triggered with the chosen reason code,
                            ' voucher details, reward type, points, trigger limit and the ECR's
                            ' location.
                            objAdjustmentResult = objTrans.TriggerAdjustment(gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, lAdjustmentNo, objRearForm, objRearDisplay,
                                                        objSalesBroadcast, False, False, False, objCCTVDevice, szVoucherCode, iMaxTriggerTimes, eVoucherSystem, String.Empty, 0, objKeyEventArgs.SecurityClerkOverride, bUnattended, bRedeemVoucherAtEnd,
                                                        eRewardType, objThisEcr.EcrLocation, lReasonCodeUpdate, iUsePoints)
                            ' A failed trigger copies its message box title and text into the
                            ' result, but the subtotal is still rebuilt below so the lines removed
                            ' above come back.
                            If objAdjustmentResult.ReturnCode = cTransaction.enumErrorStatus.ResultError Then
                                bResult.szMsgBoxTitleText = objAdjustmentResult.MsgBoxTitle
                                bResult.szText = objAdjustmentResult.ErrorText
                                bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                bResult.bResetFunctionBarPage = False
                            End If
                            If bRecalcSubTotal Then
                                ' With DontRemoveSubTotalAdjustmentsInPayment set, the flag is
                                ' False here, so PrepareSubTotal keeps the existing subtotal
                                ' adjustments instead of recalculating them.
                                PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, bDontremoveSubTotalAdjustments, False, cLog.eLogType.PrepareSubtotal)
                            End If
                            If bUnattended = False Then
                                ' On the payment screen the payment keyboard is rebuilt so it
                                ' reflects the new amount to pay.
                                If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                                    SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                                End If
                            End If
                        End If
                    Else
                        ' Unknown adjustment number; the message includes the number only when it
                        ' is above 0.
                        bResult.bResetFunctionBarPage = False
                        bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        If lAdjustmentNo > 0 Then
                            bResult.szText = cUsrTxt.Txt("Adjustment #1 Not Found", lAdjustmentNo)
                        Else
                            bResult.szText = cUsrTxt.Txt("Adjustment Not Found")
                        End If
                    End If
                Else
                    ' Wastage transactions never take adjustments.
                    bResult.bResetFunctionBarPage = False
                    bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    bResult.szText = cUsrTxt.Txt("Adjustments Not Allowed In Wastage Mode")
                End If
            Else
                ' No transaction; unlike the other errors, bResetFunctionBarPage is left as the
                ' sign-on check returned it.
                bResult.szText = cUsrTxt.NoTransaction
                bResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Runs UpdateSoftware on the UI thread: from another thread it marshals the call through
    ''' m_ObjBaseForm.Invoke with the InvokeUpdateSoftWare delegate, and on the UI thread it calls
    ''' UpdateSoftware directly.
    ''' </summary>
    Public Function SafeUpdateSoftWare(ByRef objJournal As CustomJournal, eUpdateMethod As frmUpdatePos.eNumUpdateMethod, bCheckForOpenTracks As Boolean, szUpdateToVersion As String, ByRef objRearform As CustomControl.frmRearScreen, bUnattended As Boolean, bRepatch As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, bBeta As Boolean, eFrameWork As cECRRec.SoftwareFrameWorkTypes) As KEYRETURN_STRUCT
        If Me.InvokeRequired Then
            Dim objRet As Object = Nothing
            Dim Result As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
            ' args(13) gives 14 slots, 0 to 13, one per parameter, in the order the delegate's
            ' target expects them.
            Dim args(13) As Object
            args(0) = objJournal
            args(1) = eUpdateMethod
            args(2) = bCheckForOpenTracks
            args(3) = szUpdateToVersion
            args(4) = objRearform
            args(5) = bUnattended
            args(6) = bRepatch
            args(7) = objRearDisplay
            args(8) = objSalesBroadcast
            args(9) = objCCTVDevice
            args(10) = objCurrentClerk
            args(11) = objTrans
            args(12) = bBeta
            args(13) = eFrameWork
            Try
                ' Exceptions from the marshalled call are passed to DoAssert and go no further, so
                ' the caller then gets the default KEYRETURN_STRUCT.
                objRet = m_ObjBaseForm.Invoke(InvokeUpdateSoftWare, args)
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try

            ' The transaction is read back from its slot after the call, so a transaction the
            ' UI-thread call places there reaches the caller through the ByRef parameter.
            objTrans = CType(args(11), cTransaction)
            ' Only a boxed KEYRETURN_STRUCT is taken as the result; Nothing or any other type
            ' leaves the default.
            If objRet IsNot Nothing AndAlso TypeOf (objRet) Is KEYRETURN_STRUCT Then
                Result = CType(objRet, KEYRETURN_STRUCT)
            End If
            Return Result
        Else
            ' The direct path adds the global ECR record, which the marshalled argument list does
            ' not carry.
            Return UpdateSoftware(objJournal, eUpdateMethod, bCheckForOpenTracks, szUpdateToVersion, objRearform, bUnattended, bRepatch, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, bBeta, gblOptions.cThisECR, eFrameWork)
        End If
    End Function

End Class
