' Handles the cash-movement function keys of the POS engine: paid in, paid out, DRS paid out,
' deposit taken, ledger settlement and on-account entries, plus resending the graphic logo and
' rebooting the machine. Most handlers follow one path. CheckNormalTransaction validates the
' transaction, and the track type must be Sales. The key's flag record, built from objRec,
' supplies presets, limits and options. Modal dialogs owned by m_ObjBaseForm then collect a
' reason, a value or details, and the matching cTransaction Add method records the line. Each
' handler returns a KEYRETURN_STRUCT whose iRetCode, szText and bResetFunctionBarPage tell the
' caller whether it failed, what to show and whether to reset the function bar page. The handlers
' share the transaction's PrintExtraReceipt flag, which they only ever switch on.
Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cUtilities
Imports System.Data.SqlClient
Imports PosLink.cEngineBase
Imports SoapApis
Imports EposComms
Imports CustomControl
Imports EposDatabase.FunctionFlags
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Records a paid-in on an open Sales transaction that holds no sold items. The order is fixed:
    ''' validation, then reason code, then value (checked against the configured maximum), then
    ''' optional free-text details, and only then AddPaidIn. A cancel at any dialog stops before
    ''' anything is added to the transaction.
    ''' </summary>
    Private Function PaidIn_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                     ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                     ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                     ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                     ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        ' The empty texts set here are replaced wholesale by the struct that
        ' CheckNormalTransaction returns on the next step.
        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        tRet = CheckNormalTransaction(objTrans, True)
        ' The Sales-only rule is tested only when the base check returned ResultOK. The next block
        ' goes ahead on any code other than ResultError, so a result that is neither OK nor an
        ' error skips the track type test.
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' objTrans may be Nothing here; that case is reported further down with
            ' cUsrTxt.NoTransaction rather than at this point.
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.Sales Then
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("You Cannot Add Paid In On #1 Transactions", objTrans.TrackDescription)
                End If
            End If
        End If

        If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
            ' Per-key options read from objRec: m_dMaxValue and the PromptForDetails and
            ' PrintExtraFinancialReceipt flags used below.
            Dim objFlags As New FunctionFlags.cPaidIn(objRec)
            If Not objTrans Is Nothing Then
                ' A paid in must stand alone. Any counted item sends control to the 'Items Have
                ' Been Sold' error in the Else branch further down.
                If objTrans.SubTotalItemCount(True, True) = 0 Then
                    Dim lReason As Long = 0
                    Dim szReason As String = String.Empty
                    Dim objRLIReason As RoundedListview.RoundedListViewItem = Nothing
                    ' The reason picker is created every time, but it is shown only when the list
                    ' it loads is non-empty.
                    Dim objReason As New frmSelectReasonCode
                    ' With no PaidIn reason codes configured, the picker is skipped, lReason stays
                    ' 0 and no error is raised. The entry then continues without a reason, and
                    ' also without the details prompt, because that prompt needs lReason > 0.
                    If objReason.InitList(cReasonCodes.eReasonCodes.PaidIn, Nothing) > 0 Then
                        objReason.ShowDialog(m_ObjBaseForm)
                        If objReason.DialogResult = Windows.Forms.DialogResult.OK Then
                            objRLIReason = objReason.SelectedItem
                            If Not objRLIReason Is Nothing Then
                                ' ItemData carries the numeric reason id and ItemData2 its text;
                                ' both are handed to AddPaidIn.
                                lReason = CLng(objRLIReason.ItemData)
                                szReason = CStr(objRLIReason.ItemData2)
                            End If
                        Else
                            ' Cancelling the picker is an error with no message text, so the
                            ' operation stops quietly and the function bar stays on its page.
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            tRet.bResetFunctionBarPage = False
                        End If

                        ' This also catches an OK with no selected item, or with an item whose id
                        ' is 0. A reason is therefore mandatory whenever the list was shown.
                        If lReason = 0 Then
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            tRet.bResetFunctionBarPage = False
                        End If
                    End If
                    ' Forms shown with ShowDialog are not disposed when they close, so each dialog
                    ' here is disposed explicitly once its result has been read.
                    objReason.Dispose()
                    objReason = Nothing

                    If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                        ' Value entry with two decimal places and at most six keyed characters.
                        Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Paid In Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
                        objEntry.DecimalPlaces = 2
                        objEntry.MaxEntryLength = 6
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            Dim dPaymentValue As Double = objEntry.ReturnValue
                            ' A zero value ends the function silently: nothing is added, and tRet
                            ' keeps its current non-error code.
                            If dPaymentValue <> 0 Then
                                ' A maximum of 0 means no limit. Example: with a limit of 50, an
                                ' entry of 75 gives the 'Cannot Be More Than' error with the
                                ' formatted limit, while exactly 50 passes because the test is
                                ' strictly greater.
                                If objFlags.m_dMaxValue <> 0 Then
                                    If dPaymentValue > objFlags.m_dMaxValue Then
                                        tRet.bResetFunctionBarPage = False
                                        tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        tRet.szText = cUsrTxt.Txt("Paid In Value Cannot Be More Than #1", FormatVal(objFlags.m_dMaxValue))
                                    End If
                                End If

                                If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                                    Dim szDetails As String = String.Empty
                                    Dim bGetDetailsCancelled As Boolean = False

                                    Dim bPromptForDetails As Boolean = False
                                    ' The details prompt needs both a chosen reason and the
                                    ' PromptForDetails flag.
                                    If lReason > 0 Then
                                        bPromptForDetails = objFlags.GetFlag(cPaidIn.Flags.PromptForDetails)
                                    End If
                                    If bPromptForDetails Then
                                        ' The popup keyboard takes its colours from the global
                                        ' options, and its button theme and all-caps setting from
                                        ' this ECR's record.
                                        Dim objKeyPad As New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, _
                                                                              cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, _
                                                                              cGlobalOptions.GetOption.m_TextColour, gblOptions.cThisECR.ButtonTheme, _
                                                                              gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.AllCaps), 0, False, "Enter Details", _
                                                                              cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
                                        objKeyPad.Showdialog(m_ObjBaseForm)
                                        If objKeyPad.DialogResult = Windows.Forms.DialogResult.OK Then
                                            ' An OK with nothing typed leaves szDetails empty and
                                            ' still records the paid in; only Cancel blocks it.
                                            If objKeyPad.Text.Length > 0 Then
                                                szDetails = objKeyPad.Text
                                            End If
                                        Else
                                            ' A cancelled details prompt skips AddPaidIn but sets
                                            ' no error code or text, so the caller cannot tell it
                                            ' apart from a completed entry.
                                            bGetDetailsCancelled = True
                                        End If
                                        objKeyPad.Dispose()
                                        objKeyPad = Nothing
                                    End If

                                    If Not bGetDetailsCancelled Then
                                        ' The line is recorded only here. It carries the collected
                                        ' value, reason and details, plus the security override
                                        ' clerk from the key event.
                                        objTrans.AddPaidIn(objJournal, CurrencySymbolFormatted, dPaymentValue, _
                                                           lReason, szReason, objCurrentClerk, gblOptions.cThisECR, _
                                                           objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, szDetails, objKeyEventArgs.SecurityClerkOverride)
                                        ' PrintExtraReceipt is only ever raised here, never
                                        ' cleared. Once any function has set it, this key's flag
                                        ' cannot turn it off.
                                        If Not (objTrans.PrintExtraReceipt) Then
                                            objTrans.PrintExtraReceipt = objFlags.GetFlag(cPaidIn.Flags.PrintExtraFinancialReceipt)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Cancelling the value entry sets no error code; it only keeps the
                            ' function bar page.
                            tRet.bResetFunctionBarPage = False
                        End If
                        objEntry.Dispose()
                        objEntry = Nothing
                    End If
                Else
                    ' Reached when the transaction already holds counted items.
                    tRet.bResetFunctionBarPage = False
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("Paid In Not Allowed When Items Have Been Sold")
                End If
            Else
                ' No transaction exists, so there is nothing to attach a paid in to.
                tRet.bResetFunctionBarPage = False
                tRet.szText = cUsrTxt.NoTransaction
                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            Return tRet
        Else
            Return tRet
        End If

    End Function

    ''' <summary>
    ''' Follows the same flow as PaidIn_Function, with two additions. The sold-items test passes a
    ''' line-type mask. An optional media restriction requires every uncorrected payment already on
    ''' the transaction to use that media before any dialog appears, and the restriction is also
    ''' passed to AddPaidOut.
    ''' </summary>
    Private Function PaidOut_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                      ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                      ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                      ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                      ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        tRet = CheckNormalTransaction(objTrans, True)
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.Sales Then
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("You Cannot Add Paid Out On #1 Transactions", objTrans.TrackDescription)
                End If
            End If
        End If

        If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
            Dim objFlags As New FunctionFlags.cPaidOut(objRec)
            If Not objTrans Is Nothing Then
                ' The third argument ORs the cash-movement, payment and change line types into one
                ' mask, so this count is not PaidIn's two-argument count. A non-zero result gives
                ' the 'Items Have Been Sold' error.
                If objTrans.SubTotalItemCount(True, True, cTransItem.eLineTypes.eCashMovements Or cTransItem.eLineTypes.ePayment Or cTransItem.eLineTypes.eChange) = 0 Then
                    ' A restriction of 0 or less allows any media. When a restriction is set but
                    ' FindCache returns no media record, the check below is skipped, yet the
                    ' restriction is still passed to AddPaidOut.
                    If objFlags.m_lMediaRestriction > 0 Then
                        Dim objed As cMediaRec = (New cMedia).FindCache(objFlags.m_lMediaRestriction)
                        If Not objed Is Nothing Then
                            ' Only payment lines that have not been corrected are compared; with
                            ' no such lines, the restriction passes.
                            Dim lstTransItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePayment)
                            ' A single uncorrected payment on another media fails the whole paid
                            ' out. For example, with restriction 3 and payments on media 3 and
                            ' then 1, the function stops at the media-1 line. This early return
                            ' leaves bResetFunctionBarPage as CheckNormalTransaction set it.
                            For Each objTransItem As cTransItem In lstTransItems
                                If objTransItem.Offset <> objFlags.m_lMediaRestriction Then
                                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    tRet.szText = cUsrTxt.Txt("Paid Out Only Allowed With Media #1", objed.Description)
                                    Return tRet
                                End If
                            Next
                        End If
                    End If

                    Dim lReason As Long = 0
                    Dim szReason As String = String.Empty
                    Dim objRLIReason As RoundedListview.RoundedListViewItem = Nothing
                    Dim objReason As New frmSelectReasonCode
                    ' Reason handling matches PaidIn. No PaidOut reason codes means no picker,
                    ' lReason 0 and no details prompt; a list that is shown demands a non-zero
                    ' choice.
                    If objReason.InitList(cReasonCodes.eReasonCodes.PaidOut, Nothing) > 0 Then
                        objReason.ShowDialog(m_ObjBaseForm)
                        If objReason.DialogResult = Windows.Forms.DialogResult.OK Then
                            objRLIReason = objReason.SelectedItem
                            If Not objRLIReason Is Nothing Then
                                lReason = CLng(objRLIReason.ItemData)
                                szReason = CStr(objRLIReason.ItemData2)
                            End If
                        Else
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            tRet.bResetFunctionBarPage = False
                        End If

                        If lReason = 0 Then
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            tRet.bResetFunctionBarPage = False
                        End If
                    End If
                    objReason.Dispose()
                    objReason = Nothing

                    ' Reached only after a reason was chosen, or when no reason codes exist.
                    If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                        Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Paid Out Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
                        objEntry.DecimalPlaces = 2
                        objEntry.MaxEntryLength = 6
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            Dim dPaymentValue As Double = objEntry.ReturnValue
                            If dPaymentValue <> 0 Then
                                ' Same maximum rule as paid in: 0 disables it, and only values
                                ' strictly above it fail.
                                If objFlags.m_dMaxValue <> 0 Then
                                    If dPaymentValue > objFlags.m_dMaxValue Then
                                        tRet.bResetFunctionBarPage = False
                                        tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        tRet.szText = cUsrTxt.Txt("Paid Out Value Cannot Be More Than #1", FormatVal(objFlags.m_dMaxValue))
                                    End If
                                End If

                                If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                                    Dim szDetails As String = String.Empty
                                    Dim bGetDetailsCancelled As Boolean = False

                                    Dim bPromptForDetails As Boolean = False
                                    If lReason > 0 Then
                                        bPromptForDetails = objFlags.GetFlag(cPaidOut.Flags.PromptForDetails)
                                    End If
                                    If bPromptForDetails Then
                                        Dim objKeyPad As New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, _
                                                                              cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, _
                                                                              cGlobalOptions.GetOption.m_TextColour, gblOptions.cThisECR.ButtonTheme, _
                                                                              gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.AllCaps), 0, False, "Enter Details", _
                                                                              cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)
                                        objKeyPad.Showdialog(m_ObjBaseForm)
                                        If objKeyPad.DialogResult = Windows.Forms.DialogResult.OK Then
                                            If objKeyPad.Text.Length > 0 Then
                                                szDetails = objKeyPad.Text
                                            End If
                                        Else
                                            ' As with paid in, a cancelled details prompt adds
                                            ' nothing and reports no error.
                                            bGetDetailsCancelled = True
                                        End If
                                        objKeyPad.Dispose()
                                        objKeyPad = Nothing
                                    End If

                                    If Not bGetDetailsCancelled Then
                                        ' Unlike AddPaidIn, AddPaidOut also receives the
                                        ' configured media restriction, even when the media lookup
                                        ' above found no record.
                                        objTrans.AddPaidOut(objJournal, CurrencySymbolFormatted, dPaymentValue, _
                                                            lReason, szReason, objCurrentClerk, gblOptions.cThisECR, _
                                                            objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, szDetails, objKeyEventArgs.SecurityClerkOverride, objFlags.m_lMediaRestriction)
                                        ' The same only-raise rule as the other handlers applies
                                        ' to the extra receipt.
                                        If Not (objTrans.PrintExtraReceipt) Then
                                            objTrans.PrintExtraReceipt = objFlags.GetFlag(cPaidOut.Flags.PrintExtraFinancialReceipt)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            tRet.bResetFunctionBarPage = False
                        End If
                        objEntry.Dispose()
                        objEntry = Nothing
                    End If
                Else
                    tRet.bResetFunctionBarPage = False
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("Paid Out Not Allowed When Items Have Been Sold")
                End If
            Else
                tRet.bResetFunctionBarPage = False
                tRet.szText = cUsrTxt.NoTransaction
                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            Return tRet
        Else
            Return tRet
        End If

    End Function

    ''' <summary>
    ''' Adds a DRS paid out for a preset or keyed value, with a quantity taken from the keypad
    ''' buffer. There is no reason code, details prompt, maximum check or sold-items test. The
    ''' function needs a Sales transaction and, when a restriction is configured, payments only on
    ''' the restricted media.
    ''' </summary>
    Private Function DRSPaidOut_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                     ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                     ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                     ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                     ByRef objCCTVDevice As cCCTVDevice, ByVal objThisECR As cECRRec, ByVal szKeyPadValue As String) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        tRet = CheckNormalTransaction(objTrans, True)
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.Sales Then
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("You Cannot Add DRS Paid Out On #1 Transactions", objTrans.TrackDescription)
                End If
            End If
        End If

        ' Exits early, so every later step runs only on a non-error result.
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultError Then
            Return tRet
        End If

        If Not objTrans Is Nothing Then
            If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then

                ' Flag record for this key, giving the preset value m_dValue and the media
                ' restriction.
                Dim objFlags As New FunctionFlags.cDRSPaidOut(objRec)
                ' A preset above 0 is used as it stands; a preset of 0 or below makes the operator
                ' key the value in below.
                Dim dPaymentValue As Double = objFlags.m_dValue

                Dim iQuantity = StringToInt(szKeyPadValue) ' get quantity from the keypad value
                ' The quantity is at least 1. For example, a keypad value of '4' gives 4, while
                ' anything that converts to 0 or less becomes 1.
                If iQuantity < 1 Then iQuantity = 1

                ' Same media restriction rule as paid out, with its own message and an early
                ' return on the first payment line whose media does not match.
                If objFlags.m_lMediaRestriction > 0 Then
                    Dim objed As cMediaRec = (New cMedia).FindCache(objFlags.m_lMediaRestriction)
                    If Not objed Is Nothing Then
                        Dim lstTransItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePayment)
                        For Each objTransItem As cTransItem In lstTransItems
                            If objTransItem.Offset <> objFlags.m_lMediaRestriction Then
                                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                tRet.szText = cUsrTxt.Txt("DRS Paid Out Only Allowed With Media #1", objed.Description)
                                Return tRet
                            End If
                        Next
                    End If
                End If

                ' Prompts only when no positive preset exists.
                If dPaymentValue <= 0 Then
                    Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Paid Out Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
                    objEntry.DecimalPlaces = 2
                    objEntry.MaxEntryLength = 6
                    objEntry.ShowDialog(m_ObjBaseForm)
                    If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                        dPaymentValue = objEntry.ReturnValue
                    Else
                        ' A cancelled entry is an error with no text, which stops the
                        ' AddDRSPaidOut call below.
                        tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                    objEntry.Dispose()
                    objEntry = Nothing
                End If

                ' This is a strict ResultOK test. The value, preset or keyed, goes with iQuantity
                ' and the media restriction. The ECR record here is the objThisECR argument, not
                ' gblOptions.cThisECR.
                If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    objTrans.AddDRSPaidOut(objJournal, CurrencySymbolFormatted, dPaymentValue, objCurrentClerk, objThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objFlags.m_lMediaRestriction, iQuantity)
                End If
            End If
        Else
            ' No transaction is open, so nothing is added.
            tRet.bResetFunctionBarPage = False
            tRet.szText = cUsrTxt.NoTransaction
            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If

        Return tRet

    End Function

    ''' <summary>
    ''' Takes a deposit against a ledger deposit account on a Sales transaction with no sold items.
    ''' The value is preset or keyed, must be non-zero and is bounded above by 9999999. The account
    ''' comes from an existing deposit line or from GetDepositCustomer. On a refund the value is
    ''' capped at the account balance, with an operator prompt when attended and a hard error when
    ''' bUnattended is True.
    ''' </summary>
    Private Function DepositTaken_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                      ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                      ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                      ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                      ByRef objCCTVDevice As cCCTVDevice, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        tRet = CheckNormalTransaction(objTrans, True)
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.Sales Then
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("You Cannot Take Deposits On #1 Transactions", objTrans.TrackDescription)
                End If
            End If
        End If

        If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
            ' Flag record giving m_dPresetValue and the extra financial receipt flag.
            Dim objFlags As New FunctionFlags.cDepositTaken(objRec)
            If Not objTrans Is Nothing Then

                ' Any counted item rejects the deposit at once, before any dialog is shown.
                If objTrans.SubTotalItemCount(True, True) <> 0 Then
                    tRet.bResetFunctionBarPage = False
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("Deposit Taken Not Allowed When Items Have Been Sold")
                    Return tRet
                End If

                If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                    ' Repeats the Sales test, because the first test ran only when
                    ' CheckNormalTransaction returned ResultOK. Other track types get the 'Not
                    ' Allowed On' error in the Else branch.
                    If objTrans.TrackType = cTransaction.eTrackType.Sales Then
                        Dim dPaymentValue As Double = objFlags.m_dPresetValue
                        ' A preset of 0 means the operator must key the value in.
                        If dPaymentValue = 0 Then
                            Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
                            objEntry.DecimalPlaces = 2
                            objEntry.MaxEntryLength = 6
                            objEntry.ShowDialog(m_ObjBaseForm)
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                dPaymentValue = objEntry.ReturnValue
                            Else
                                ' A cancelled entry is an error with no text, and the function bar
                                ' keeps its page.
                                tRet.bResetFunctionBarPage = False
                                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                        End If
                        ' A zero value ends here with no line added and no error.
                        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso dPaymentValue <> 0 Then
                            ' The bound is exclusive: 9999998.99 passes, while 9999999 gives 'Over
                            ' Limitation'. Only the upper end is tested here.
                            If dPaymentValue < 9999999 Then
                                ' An existing deposit-taken line supplies the account, because its
                                ' StringData1 converts back to a cLedgerDepositListRec. A further
                                ' deposit in the same transaction therefore reuses that customer
                                ' without asking again.
                                Dim objLineItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eDepositTakenLine)
                                Dim objRec1 As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing
                                If objLineItem IsNot Nothing Then
                                    objRec1 = LedgerDepositListRec_ToObject(objLineItem.StringData1)
                                End If
                                ' This is the fallback when no deposit line exists or its data did
                                ' not convert to a record.
                                If objRec1 Is Nothing Then
                                    ' GetDepositCustomer receives tRet, whose code is tested right
                                    ' after the call.
                                    objRec1 = GetDepositCustomer(tRet, objCurrentClerk, objTrans)
                                End If

                                If Not (tRet.iRetCode = EngineEnums.eNumRetCode.ResultError) Then
                                    ' With no customer and no error, nothing is added, and the
                                    ' function returns the current non-error tRet.
                                    If objRec1 Is Nothing Then
                                        ' Do nothing, end
                                    Else
                                        ' Account number and name as one string, which is passed
                                        ' to AddDepositReceived.
                                        Dim szAccountandName As String = LedgerDepositListRec_ToString(objRec1)

                                        ' Check if the transaction is a refund and if the value is greater than balance
                                        Dim decBalance As Decimal = CDec(objRec1.m_dTotalCredits - objRec1.m_dTotalDebits)
                                        ' The balance is credits minus debits. For example,
                                        ' credits of 100 and debits of 40 give 60, so a refund of
                                        ' 75 exceeds it and a refund of 60 does not.
                                        If objTrans.RefundFlags.IsRefund = True AndAlso dPaymentValue > CDbl(decBalance) = True Then
                                            ' An attended till lets the operator refund the
                                            ' balance instead of the keyed value; an unattended
                                            ' one cannot ask.
                                            If bUnattended = False Then

                                                ' The message box offers a 'Refund' button labelled
                                                ' with the formatted balance, and a Cancel button.
                                                Dim response = SafeShowMsgBox("Deposit Refund", "You Can Not Refund More Than " + FormatVal(decBalance) + " For This Account", 30, "Refund " + FormatVal(decBalance), "Cancel", "", "", frmPopupBase.eButtonSelected.eButton2)

                                                ' Button 1 is the 'Refund' choice. It lowers the
                                                ' value to the balance (60 in the example) and the
                                                ' deposit goes ahead. Any other response, including
                                                ' Cancel, fails with 'Refund Exceed Value On
                                                ' Account'.
                                                If frmPopupBase.eButtonSelected.eButton1 = response Then ' if ok
                                                    dPaymentValue = CDbl(decBalance)
                                                Else
                                                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    tRet.szText = "Refund Exceed Value On Account"
                                                End If
                                            Else
                                                ' Without an operator, a refund above the balance is
                                                ' always an error.
                                                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                tRet.szText = "Refund Exceed Value On Account"
                                            End If
                                        End If

                                        ' If we are still ok then finish.
                                        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                            ' The deposit line carries the account text and the
                                            ' record's e-mail address. The value may have been
                                            ' lowered to the balance above.
                                            objTrans.AddDepositReceived(objJournal, CurrencySymbolFormatted, dPaymentValue, _
                                                                        objCurrentClerk, gblOptions.cThisECR, _
                                                                        objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szAccountandName, objRec1.m_szEmail)
                                            If Not (objTrans.PrintExtraReceipt) Then
                                                objTrans.PrintExtraReceipt = objFlags.GetFlag(cDepositTaken.Flags.PrintExtraFinancialReceipt)
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                ' Reached for values of 9999999 or more.
                                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                tRet.szText = cUsrTxt.Txt("Over Limitation")
                            End If
                        End If
                    Else
                        ' Reached when the track type is not Sales, which this second check
                        ' catches.
                        tRet.bResetFunctionBarPage = False
                        tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        tRet.szText = cUsrTxt.Txt("Not Allowed On #1", objTrans.TrackTypeDescription(objTrans.TrackType))
                    End If
                End If
            Else
                tRet.bResetFunctionBarPage = False
                tRet.szText = cUsrTxt.NoTransaction
                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            Return tRet
        Else
            Return tRet
        End If

    End Function

    ''' <summary>
    ''' Settles a ledger account. The operator always keys a value, GetPLUCardType then identifies
    ''' the account using the ledger credit type, and AddLedgerSettlement records the settlement
    ''' with the card's guest name, scheme number, expiry and string data.
    ''' </summary>
    Private Function LedgerSettlement_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                  ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                  ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec, _
                                  ByVal objSalesBroadcast As cSalesBroadcast, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        tRet = CheckNormalTransaction(objTrans, True)
        If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If Not objTrans Is Nothing Then
                If objTrans.TrackType <> cTransaction.eTrackType.Sales Then
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("You Cannot Settle Ledgers On #1 Transactions", objTrans.TrackDescription)
                End If
            End If
        End If

        If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
            ' Flag record used only for the extra financial receipt flag.
            Dim objFlags As New FunctionFlags.cLedgerSettlement(objRec)
            If Not objTrans Is Nothing Then

                ' Any counted item rejects the settlement at once, before the value prompt.
                If objTrans.SubTotalItemCount(True, True) <> 0 Then
                    tRet.bResetFunctionBarPage = False
                    tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    tRet.szText = cUsrTxt.Txt("Ledger Settlement Not Allowed When Items Have Been Sold")
                    Return tRet
                End If

                If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                    Dim dPaymentValue As Double = 0
                    ' dPaymentValue was just set to 0, so this prompt always runs and no preset is
                    ' read.
                    If dPaymentValue = 0 Then
                        Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
                        objEntry.DecimalPlaces = 2
                        objEntry.MaxEntryLength = 6
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            dPaymentValue = objEntry.ReturnValue
                        Else
                            ' A cancelled entry is an error with no text.
                            tRet.bResetFunctionBarPage = False
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                        objEntry.Dispose()
                        objEntry = Nothing
                    End If
                    ' A zero value ends here with no lookup and no error.
                    If tRet.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso dPaymentValue <> 0 Then
                        ' Same exclusive upper bound as deposit taken: 9999999 and above give
                        ' 'Over Limitation'.
                        If dPaymentValue < 9999999 Then
                            If tRet.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                                Dim result As cGetCardTypeResult
                                ' The keyed value is passed in both amount positions of
                                ' GetPLUCardType. The unattended setting and the display devices
                                ' are passed through to it as well.
                                result = GetPLUCardType(objJournal, objTrans, cTransItem.eCreditType.ledger, dPaymentValue, dPaymentValue, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, gblOptions.cThisECR)
                                ' When the lookup reports an error, nothing is recorded here, and
                                ' tRet keeps its non-error code and empty text.
                                If result.m_bError = False Then
                                    ' The settlement line combines the card details from the
                                    ' lookup with the keyed value.
                                    objTrans.AddLedgerSettlement(objJournal, result.m_szGuestName, result.m_lSchemeNo, result.m_dtCardExpired, _
                                                                 result.m_szStringData1, CurrencySymbolFormatted, dPaymentValue, objCurrentClerk, gblOptions.cThisECR, _
                                                                 objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                                    If Not (objTrans.PrintExtraReceipt) Then
                                        objTrans.PrintExtraReceipt = objFlags.GetFlag(cLedgerSettlement.Flags.PrintExtraFinancialReceipt)
                                    End If
                                End If
                            End If
                        Else
                            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            tRet.szText = cUsrTxt.Txt("Over Limitation")
                        End If
                    End If
                End If
            Else
                tRet.bResetFunctionBarPage = False
                tRet.szText = cUsrTxt.NoTransaction
                tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            Return tRet
        Else
            Return tRet
        End If

    End Function

    ''' <summary>
    ''' Adds an on-account value to any existing transaction. Unlike the other handlers, it calls no
    ''' CheckNormalTransaction, accepts every track type, ignores sold items and applies no limit.
    ''' Only a missing transaction is an error.
    ''' </summary>
    Private Function OnAccount_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                      ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                      ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, _
                                      ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, _
                                      ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        ' Flag record used only for the extra financial receipt flag.
        Dim objFlags As New FunctionFlags.cOnAccount(objRec)
        If Not objTrans Is Nothing Then
            ' Value entry with two decimal places and at most six keyed characters, with no
            ' preset.
            Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumNotUsed, 10, False, False, String.Empty)
            objEntry.DecimalPlaces = 2
            objEntry.MaxEntryLength = 6
            objEntry.ShowDialog(m_ObjBaseForm)
            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim dPaymentValue As Double = objEntry.ReturnValue
                ' A zero value adds nothing and returns the initial non-error tRet.
                If dPaymentValue <> 0 Then
                    objTrans.AddOnAccount(objJournal, CurrencySymbolFormatted, dPaymentValue, objCurrentClerk, _
                                            gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, _
                                            objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                    ' The same only-raise rule for the extra receipt as the other handlers.
                    If Not (objTrans.PrintExtraReceipt) Then
                        objTrans.PrintExtraReceipt = objFlags.GetFlag(cOnAccount.Flags.PrintExtraFinancialReceipt)
                    End If
                End If
            Else
                ' Cancel only keeps the function bar page; no error is reported.
                tRet.bResetFunctionBarPage = False
            End If
            objEntry.Dispose()
            objEntry = Nothing
        Else
            ' The only error this handler raises: no transaction is open.
            tRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            tRet.szText = cUsrTxt.NoTransaction
            tRet.bResetFunctionBarPage = False
        End If

        Return tRet

    End Function

    ''' <summary>
    ''' Opens the resend-graphic-logo dialog, with its auto-close timeout taken from the global
    ''' dialog timeout. The result never carries an error, and only a Cancel result keeps the
    ''' function bar page.
    ''' </summary>
    Private Function SendGraphicLogo_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim tRet As KEYRETURN_STRUCT = Nothing
        tRet.szJournalText = String.Empty
        tRet.szText = String.Empty

        Dim dlg As New frmResendGraphicLogo
        dlg.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        dlg.ShowDialog(m_ObjBaseForm)
        ' Any result other than Cancel, including OK, lets the function bar page reset.
        If dlg.DialogResult = Windows.Forms.DialogResult.Cancel Then
            tRet.bResetFunctionBarPage = False
        End If
        ' Disposed explicitly, because a form shown with ShowDialog is not disposed when it
        ' closes.
        dlg.Dispose()

        Return tRet

    End Function

    ''' <summary>
    ''' Restarts the machine at once through the Windows shutdown command. The -r switch restarts
    ''' rather than powering off, and -f forces running applications to close without waiting. Being
    ''' Shared, the method needs no engine instance.
    ''' </summary>
    Public Shared Sub RebootPos()
        Try
            System.Diagnostics.Process.Start("shutdown", "-r -f")
        Catch ex As Exception
            ' A failure to start the shutdown process is passed to DoAssert rather than thrown to
            ' the caller, so the caller is not told whether the restart began.
            cEngineBase.DoAssert(ex)
        End Try
    End Sub

End Class
