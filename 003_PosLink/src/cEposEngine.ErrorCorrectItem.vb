' Handles error correction (voiding) of lines in the engine's current transaction.
' ErrorCorrectItem checks the transaction, the line and its totals, then runs
' ErrorCorrectSecurityChecks. It also offers condiment editing where that applies and lets
' OnBeforeErrorCorrectItem veto the correction. It then works out which adjustment lines must be
' reversed along with the item and passes each one to OnAfterErrorCorrectItem. The adjustments go
' first and the item itself goes last. Afterwards it rebuilds an existing subtotal on the payment
' screen, refreshes the journal, optionally sends the real-time KV update, and shows the new total
' on the rear displays. ReversePepper sends a line-level order update through the ePepper
' interface for lines that want notifications, then removes the transaction's voucher items for
' the line's user.
Imports EposDatabase.cAPICardAccount
Imports EposDatabase.cAPICardAccount.clsAPICardAccountInfoResult
Imports EposDatabase.cClockEventsRec
Imports EposDatabase.cDRCRentals.cDRCRentRec
Imports EposDatabase.cInterfaces
Imports EposDatabase.cMixAndMatch
Imports EposDatabase.cPlu
Imports EposDatabase.cPluTouchScreenLinks
Imports EposDatabase.cPriceChangeItem
Imports EposDatabase.cReasonCodes
Imports EposDatabase.cTransaction
Imports EposDatabase.EposEnums
Imports EposDatabase.FunctionFlags
Imports Microsoft.VisualBasic.FileIO
Imports CustomControl
Imports CustomControl.CustomJournal
Imports EposDatabase.cFloats
Imports EposDatabase.cTerminals
Imports EposComms.cNetwork
Imports EposDatabase.cPluWriteOffHistory
Imports EposComms
Imports System.Data.OleDb
Imports CustomControl.CustDefinitions
Imports CustomControl.CustomJournal.eLineFormat
Imports EposDatabase.cCustAccount
Imports PosLink.EngineEnums
Imports System.Runtime.InteropServices
Imports CustomControl.Printing
Imports PosLink.EFTLink.Datacap
Imports EposDatabase
Imports System.Drawing.Printing
Imports PrinterDrivers
Imports System.Threading.Thread
Imports System.Threading
Imports CustomControl.frmTouchKeyboard
Imports CustomControl.cTouchKeyboard
Imports CustomControl.CustDefinitions.eBarCodeType
Imports SingleInstancing
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cVATCodes
Imports EposDatabase.cClerkSecurity
Imports EposDatabase.cProgrammingGroups
Imports EposDatabase.cClerk
Imports EposDatabase.cGlobalFlags
Imports CustomControl.frmCustomInputPanel
Imports PosLink.EFTLink.ParamDownload
Imports Microsoft.PointOfService
Imports EposDatabase.cAdjustments
Imports EposDatabase.cPosHost
Imports HoneywellDriver
Imports System.Web.Script.Serialization
Imports System.Collections
Imports EposWebComms.cEposWebComms
Imports PosLink.cEposEngine.cLabelPrinting
Imports EposDatabase.cLabelPrinterFormats
Imports EposDatabase.BasketToTheCloudJSON
Imports System.Text.Encoding
Imports Newtonsoft
Imports Newtonsoft.Json


Partial Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Runs the permission checks for an item-level error correction and returns ResultOK or
    ''' ResultError with the message to show. The checks run in a fixed order: the general right,
    ''' the last-item rule, stored items, after subtotal, the time limit and service charge. The
    ''' first check that fails while attended returns at once, so later checks never run. Any other
    ''' correction type skips every check and returns ResultOK.
    ''' </summary>
    Private Function ErrorCorrectSecurityChecks(ByRef objTrans As cTransaction, _
                                                       ByRef objTransItem As cTransItem, _
                                                       ByVal objJournal As CustomJournal, _
                                                       ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                       ByVal bUnattended As Boolean, _
                                                       ByVal objCurrentClerk As cClerkRec, _
                                                       ByVal objClerkSecurity As cClerkSecurityRec, _
                                                       ByVal eCorrectMethod As cTransItem.eCorrectionType) As KEYRETURN_STRUCT


        ' The result starts as OK with empty text, so falling through every check, or passing a
        ' non-Item correction type, means the caller may go on.
        ErrorCorrectSecurityChecks = New KEYRETURN_STRUCT
        ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultOK
        ErrorCorrectSecurityChecks.szText = ""

        ' Only eCorrectionType.Item is checked; all other correction methods reach the final
        ' Return untouched.
        If eCorrectMethod = cTransItem.eCorrectionType.Item Then

            ' The override result is kept across all the checks. If a supervisor signs in once,
            ' that supervisor's rights can satisfy later checks without another prompt.
            Dim objOverrideResult As cClerkSecurityOverrideResult = Nothing

            Dim bAllowed As Boolean = False

            ' Each check follows the same pattern. The current clerk's own flag is used when a
            ' security record exists. With no record, an unattended terminal is allowed and an
            ' attended one is refused.
            If objClerkSecurity IsNot Nothing Then
                bAllowed = objClerkSecurity.m_bAllowedErrorCorrect
            Else
                If bUnattended Then
                    bAllowed = True
                End If
            End If

            ' When the clerk lacks the right, ClerkSecurityOverride is asked for another clerk's
            ' authority. Only that clerk's m_bAllowedErrorCorrect flag decides the outcome.
            If Not bAllowed Then
                objOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Error Correct Items"), bUnattended, objTrans, False)

                If objOverrideResult IsNot Nothing Then
                    If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                        bAllowed = objOverrideResult.m_objClerkSecurity.m_bAllowedErrorCorrect
                        If bAllowed Then
                            ' SecurityClerkOverride on the key event args records which clerk
                            ' authorised the action so the caller can log it. Each later
                            ' successful override overwrites it.
                            objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                        End If
                    End If
                End If
            End If

            ' An unattended terminal is never blocked here, even when bAllowed is still False;
            ' only attended sessions return ResultError.
            If Not bUnattended AndAlso Not bAllowed Then
                ErrorCorrectSecurityChecks.szText = cUsrTxt.Txt("You Are Not Allowed To Error Correct Items")
                ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                ' bResetFunctionBarPage is set False on every refusal, so the function bar stays
                ' on its current page after the message.
                ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                Return ErrorCorrectSecurityChecks
            End If

            ' The last-item rule applies only when a journal is supplied and the selected journal
            ' line is not the last one.
            If objJournal IsNot Nothing Then
                If Not objJournal.LastItemSelected Then
                    bAllowed = False

                    If objClerkSecurity IsNot Nothing Then
                        bAllowed = objClerkSecurity.m_bAllowedErrorCorrectAllItems
                    Else
                        If bUnattended Then
                            bAllowed = True
                        End If
                    End If

                    ' A supervisor who already overrode the first check is reused here. Their
                    ' m_bAllowedErrorCorrectAllItems flag can grant access without prompting
                    ' again.
                    If objOverrideResult IsNot Nothing Then
                        If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                            If objOverrideResult.m_objClerkSecurity.m_bAllowedErrorCorrectAllItems Then
                                bAllowed = True
                            End If
                        End If
                    End If

                    If Not bAllowed Then
                        ' The message passed to the override prompt is the same text returned as
                        ' the error if the override fails.
                        objOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Only Allowed To Error Correct The Last Item"), bUnattended, objTrans, False)

                        If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                            bAllowed = objOverrideResult.m_objClerkSecurity.m_bAllowedErrorCorrectAllItems

                            If bAllowed Then
                                objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                            End If
                        End If
                    End If

                    If Not bUnattended AndAlso Not bAllowed Then
                        ErrorCorrectSecurityChecks.szText = cUsrTxt.Txt("You Are Only Allowed To Error Correct The Last Item")
                        ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                        ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                        Return ErrorCorrectSecurityChecks
                    End If
                End If
            End If

            ' Stored lines need m_bAllowErrorCorrectStoredItems, either from the clerk or from a
            ' supervisor override.
            If objTransItem IsNot Nothing AndAlso objTransItem.Stored Then
                bAllowed = False

                If objClerkSecurity IsNot Nothing Then
                    bAllowed = objClerkSecurity.m_bAllowErrorCorrectStoredItems
                Else
                    If bUnattended Then
                        bAllowed = True
                    End If
                End If

                If objOverrideResult IsNot Nothing Then
                    If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                        If objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectStoredItems Then
                            bAllowed = True
                        End If
                    End If
                End If

                If Not bAllowed Then
                    objOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Cannot Correct Stored Items"), bUnattended, objTrans, False)

                    If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                        bAllowed = objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectStoredItems

                        If bAllowed Then
                            objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                        End If
                    End If
                End If

                If Not bUnattended AndAlso Not bAllowed Then
                    ErrorCorrectSecurityChecks.szText = cUsrTxt.Txt("You Cannot Correct Stored Items")
                    ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                    ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                    Return ErrorCorrectSecurityChecks
                End If
            End If

            ' Lines flagged SubTotalPerformed need m_bAllowErrorCorrectAfterSubTotal.
            If objTransItem IsNot Nothing AndAlso objTransItem.SubTotalPerformed Then
                bAllowed = False

                If objClerkSecurity IsNot Nothing Then
                    bAllowed = objClerkSecurity.m_bAllowErrorCorrectAfterSubTotal
                Else
                    If bUnattended Then
                        bAllowed = True
                    End If
                End If

                If objOverrideResult IsNot Nothing Then
                    If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                        If objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectAfterSubTotal Then
                            bAllowed = True
                        End If
                    End If
                End If

                If Not bAllowed Then
                    ' For a recalled transaction there is no override prompt. The refusal below is
                    ' also skipped, so after-subtotal corrections on recalled transactions always
                    ' pass this check.
                    If Not objTrans.RecalledTransaction Then
                        objOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Error Correct After Sub Total"), bUnattended, objTrans, False)

                        If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                            bAllowed = objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectAfterSubTotal
                            If bAllowed Then
                                objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                            End If
                        End If
                    End If
                End If

                If Not bUnattended AndAlso Not bAllowed Then
                    If Not objTrans.RecalledTransaction Then
                        ErrorCorrectSecurityChecks.szText = cUsrTxt.Txt("You Are Not Allowed To Error Correct After Sub Total")
                        ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                        ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                        Return ErrorCorrectSecurityChecks
                    End If
                End If
            End If

            ' The time limit applies to every non-null line. Holders of
            ' m_bOverrideErrorCorrectSecondsRestriction, from the clerk or an earlier override,
            ' bypass it entirely.
            If objTransItem IsNot Nothing Then
                bAllowed = False

                If objClerkSecurity IsNot Nothing Then
                    bAllowed = objClerkSecurity.m_bOverrideErrorCorrectSecondsRestriction
                Else
                    If bUnattended Then
                        bAllowed = True
                    End If
                End If

                If objOverrideResult IsNot Nothing Then
                    If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                        If objOverrideResult.m_objClerkSecurity.m_bOverrideErrorCorrectSecondsRestriction Then
                            bAllowed = True
                        End If
                    End If
                End If


                If Not bAllowed Then
                    Dim lMinErrorCorrectTimeInSeconds As Integer = cGlobalOptions.GetOption.MinimumErrorCorrectSeconds
                    ' A MinimumErrorCorrectSeconds of zero or less turns the time limit off.
                    If lMinErrorCorrectTimeInSeconds > 0 Then
                        Dim objTimespan As System.TimeSpan
                        ' The line's age is the time from DateTimeSold until now. For example,
                        ' with the option at 120 and an item sold 150 seconds ago, 150 > 120, so
                        ' an override is requested. An item sold 90 seconds ago passes.
                        objTimespan = System.DateTime.Now - objTransItem.DateTimeSold

                        If objTimespan.TotalSeconds > lMinErrorCorrectTimeInSeconds Then
                            Dim szTime As String = cUtilities.TimeFromSeconds(cGlobalOptions.GetOption.MinimumErrorCorrectSeconds)
                            ' The limit is formatted by cUtilities.TimeFromSeconds and substituted
                            ' for #1 in the message. That same message is used for the override
                            ' prompt and the error text.
                            Dim szMsg As String = cUsrTxt.Txt("You Only Allowed To Error Correct Items Sold Less Than #1 Ago", szTime)
                            objOverrideResult = ClerkSecurityOverride(objCurrentClerk, szMsg, bUnattended, objTrans, False)

                            If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                                bAllowed = objOverrideResult.m_objClerkSecurity.m_bOverrideErrorCorrectSecondsRestriction
                                If bAllowed Then
                                    objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                                End If
                            End If

                            If Not bUnattended AndAlso Not bAllowed Then
                                ErrorCorrectSecurityChecks.szText = szMsg
                                ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                                ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                                Return ErrorCorrectSecurityChecks
                            End If
                        End If
                    End If
                End If
            End If

            If objTransItem IsNot Nothing Then
                ' The service-charge rule applies only to adjustment lines. For those lines the
                ' Offset is used as the key into the cached adjustment definitions.
                If objTransItem.LineType = cTransItem.eLineTypes.Adjustment Then
                    Dim objThisAdjustment As cAdjustmentsItem = New cAdjustments().FindCache(objTransItem.Offset)

                    ' If no adjustment definition is found in the cache, the line is not treated
                    ' as a service charge and no check is made.
                    If objThisAdjustment IsNot Nothing AndAlso _
                        objThisAdjustment.m_bServiceCharge Then
                        bAllowed = False

                        If objClerkSecurity IsNot Nothing Then
                            bAllowed = objClerkSecurity.m_bAllowErrorCorrectServiceCharge
                        Else
                            If bUnattended Then
                                bAllowed = True
                            End If
                        End If

                        If objOverrideResult IsNot Nothing Then
                            If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                                If objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectServiceCharge Then
                                    bAllowed = True
                                End If
                            End If
                        End If


                        If Not bAllowed Then
                            objOverrideResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Cannot Correct Service Charge Items"), bUnattended, objTrans, False)

                            If objOverrideResult.m_objClerkSecurity IsNot Nothing Then
                                bAllowed = objOverrideResult.m_objClerkSecurity.m_bAllowErrorCorrectServiceCharge
                                If bAllowed Then
                                    objKeyEventArgs.SecurityClerkOverride = objOverrideResult.m_lClerkUsed
                                End If
                            End If
                        End If

                        If Not bUnattended AndAlso Not bAllowed Then
                            ErrorCorrectSecurityChecks.szText = cUsrTxt.Txt("You Cannot Correct Service Charge Items")
                            ErrorCorrectSecurityChecks.iRetCode = eNumRetCode.ResultError
                            ErrorCorrectSecurityChecks.bResetFunctionBarPage = False
                            Return ErrorCorrectSecurityChecks
                        End If
                    End If
                End If
            End If

        End If

        ' Reached when every applicable check passed, when an unattended terminal fell through
        ' refused checks, or when the correction type was not Item.
        Return ErrorCorrectSecurityChecks

    End Function


    ''' <summary>
    ''' Main entry for correcting a transaction line; it returns ResultOK or ResultError with
    ''' display text. The item can be swapped for its linked line, and a line with condiments can
    ''' instead open condiment editing. Adjustments tied to the item, or ones the lower total would
    ''' no longer qualify for, are corrected before the item. Every actual reversal goes through
    ''' OnAfterErrorCorrectItem, which receives all the flags, devices and the shared Pepper key
    ''' list and reason code.
    ''' </summary>
    Private Function ErrorCorrectItem(ByRef objJournal As CustomJournal, _
                            ByVal objTransItem As cTransItem, _
                            ByVal eCorrectMethod As EposDatabase.cTransItem.eCorrectionType, _
                            ByVal bDontShowCondimentScreens As Boolean, _
                            ByVal bPromptForReason As Boolean, _
                            ByVal bPrintExtraReceiptWithSignature As Boolean, _
                            ByRef objTrans As cTransaction, _
                            ByVal bPrintErrorCorrectsAfterStore As Boolean, _
                            ByRef objCurrentClerk As cClerkRec, _
                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                            ByRef objRearForm As frmRearScreen, _
                            ByVal bUnattended As Boolean, _
                            ByVal bCheckNegative As Boolean, _
                            ByVal bRemovingCondiment As Boolean, _
                            ByRef objFromKeyboard As KeyboardControl, _
                            ByVal objThisEcr As cECRRec, _
                            ByRef objSalesBroadcast As cSalesBroadcast, _
                            ByRef objRearDisplay As cRearDisplay, _
                            ByRef objCCTVDevice As cCCTVDevice, _
                            ByVal bFromAPI As Boolean, _
                            ByVal eCurrentMode As eMode, _
                            ByVal bDeductStock As Boolean) As KEYRETURN_STRUCT


        ErrorCorrectItem = New KEYRETURN_STRUCT
        ErrorCorrectItem.iRetCode = EngineEnums.eNumRetCode.ResultOK
        ErrorCorrectItem.szText = ""

        Dim lReasonCode As Long = 0
        Dim ePromptRes As DialogResult
        ' Security is resolved once for the current clerk on this ECR and then handed to
        ' ErrorCorrectSecurityChecks.
        Dim objClerkSecurity As cClerkSecurityRec = New cClerkSecurity().GetClerkSecurity(objCurrentClerk, objThisEcr)
        ' This list is passed to every OnAfterErrorCorrectItem call and later to RealTimeKVSend,
        ' so all lines corrected in this call go out in one send.
        Dim alAllPepperLineKeys As New ArrayList
        Dim bInPaymentMode As Boolean = False
        Dim bPepperUpdateError As Boolean = False

        ' Payment-screen state is worked out before any correction so OnAfterErrorCorrectItem sees
        ' the mode as it was when the key was pressed.
        If eCurrentMode = EngineEnums.eMode.ePaymentScreen Then
            bInPaymentMode = True
        End If

        ' An attended terminal with no security record is refused outright; unattended terminals
        ' carry on, and the security checks then treat a missing record as allowed.
        If Not bUnattended AndAlso objClerkSecurity Is Nothing _
        Then
            'Security object failure
            ErrorCorrectItem.szText = cUsrTxt.Txt("No Clerk Security")
            ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
            Exit Function
        End If

        ' Every path below needs a live transaction; without one the Else branch returns the
        ' NoTransaction text.
        If objTrans IsNot Nothing Then

            If objTransItem Is Nothing Then
                ErrorCorrectItem.szText = EposDatabase.cUsrTxt.Txt("No Item Selected")
                ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                Exit Function
            End If

            ' When the selected line points to a linked line that exists in the transaction, that
            ' linked line is corrected instead. An unresolved key leaves the original selection in
            ' place.
            If objTransItem.LinkedItemKey.Length > 0 Then
                ' This is a linked item 
                Dim szLinkItemKey As String = objTransItem.LinkedItemKey
                Dim objThisTransItem As cTransItem = objTrans.Item(szLinkItemKey)

                If objThisTransItem IsNot Nothing Then
                    objTransItem = objThisTransItem
                End If
            End If

            ' A line that is already corrected fails with empty text, so nothing is shown to the
            ' operator.
            If objTransItem.ErrorCorrected Then
                ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                Exit Function
            End If


            ' API callers bypass the line's AllowErrorCorrect flag; keyboard callers are refused
            ' when it is False.
            If Not bFromAPI Then
                If Not objTransItem.AllowErrorCorrect Then
                    ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                    ErrorCorrectItem.szText = cUsrTxt.Txt("This Item Cannot Be Corrected")
                    Exit Function
                End If
            End If

            ' The sign check runs only when requested, only when attended, and only for lines that
            ' count toward the subtotal and are not condiments.
            If bCheckNegative Then
                If Not bUnattended Then
                    If objTransItem.AddToSubTotal AndAlso _
                    objTransItem.LineType <> cTransItem.eLineTypes.Condiment Then
                        Dim lLineTotal As Decimal
                        lLineTotal = CDec(objTransItem.TotalValue)

                        Dim objTotals As cGetTotalsResult = objTrans.GetTotals(False)
                        ' The remaining total is the amount to pay minus this line's value and
                        ' minus the paid-out amount. For example, a 10.00 total with a 12.00 line
                        ' and nothing paid out leaves -2.00.
                        Dim lSandCTotal As Decimal = objTotals.m_dTotalToPay - lLineTotal - objTotals.m_dDrsPaidOut
                        Dim dLineTotal As Double = System.Convert.ToDouble(lLineTotal)

                        ' In a refund the line value is negated, so a negative refund line becomes
                        ' non-negative and enters the refund test below.
                        If objTrans.RefundFlags.RefundType <> cTransItem.eRefundType.NoRefund Then
                            dLineTotal = dLineTotal * -1
                        End If

                        ' For a normal sale, removing a non-negative line must not push the
                        ' remaining total below zero. In the example above, -2.00 is rejected as
                        ' "Transaction Would Be Negative".
                        If dLineTotal >= 0 AndAlso objTrans.RefundFlags.RefundType = cTransItem.eRefundType.NoRefund Then
                            ' Would be a negative transaction
                            If lSandCTotal < 0 Then
                                ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                                ErrorCorrectItem.szText = cUsrTxt.Txt("Transaction Would Be Negative")
                                Exit Function
                            End If
                        End If

                        ' For a refund the total must not turn positive. For example, a total of
                        ' -5.00 with a -8.00 line leaves -5 - (-8) = 3.00 > 0, so it is rejected
                        ' as "Transaction Would Be Positive".
                        If dLineTotal >= 0 AndAlso objTrans.RefundFlags.RefundType <> cTransItem.eRefundType.NoRefund Then

                            If lSandCTotal > 0 Then
                                ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                                ErrorCorrectItem.szText = cUsrTxt.Txt("Transaction Would Be Positive")
                                Exit Function
                            End If

                        End If

                    End If
                End If
            End If

            '20/04/2009 Security checks
            ErrorCorrectItem = ErrorCorrectSecurityChecks(objTrans, objTransItem, objJournal, objKeyEventArgs, bUnattended, _
                                                          objCurrentClerk, objClerkSecurity, eCorrectMethod)

            ' Any refusal from the security checks is returned as is, with its message.
            If ErrorCorrectItem.iRetCode <> eNumRetCode.ResultOK Then
                Exit Function
            End If

            ' Only item-level corrections of lines that carry condiments offer the choice between
            ' editing the condiments and correcting the line.
            If objTransItem.HasCondiments Then
                If eCorrectMethod = EposDatabase.cTransItem.eCorrectionType.Item Then
                    Dim eButtonRes As frmPopupBase.eButtonSelected
                    ' Unattended terminals take eButton2, the Error Correct Item choice, without
                    ' showing the popup.
                    If bUnattended Then
                        eButtonRes = frmPopupBase.eButtonSelected.eButton2
                    Else
                        ' The popup passes 30 together with eButton3 (Cancel) as the default
                        ' button. Button 1 edits condiments, button 2 corrects the item and button
                        ' 3 cancels.
                        eButtonRes = SafeShowMsgBox( _
                            cUsrTxt.Txt("Error Correct"), cUsrTxt.Txt("Correct Item Or Edit") & " ?", 30, _
                            cUsrTxt.Txt("Edit Condiments"), _
                            cUsrTxt.Txt("Error Correct Item"), _
                            cUsrTxt.Txt("Cancel"), String.Empty, _
                            frmPopupBase.eButtonSelected.eButton3)
                    End If

                    ' Cancel returns ResultError with empty text, so the caller aborts without
                    ' showing a message.
                    If eButtonRes = frmPopupBase.eButtonSelected.eButton3 Then
                        ErrorCorrectItem.szText = String.Empty
                        ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
                        ErrorCorrectItem.bResetFunctionBarPage = False
                        Exit Function

                    ElseIf eButtonRes = frmPopupBase.eButtonSelected.eButton1 Then
                        ' Before condiment editing starts, the payment screen is left through
                        ' ExitCurrentMode. The edit then returns ResultOK without correcting
                        ' anything.
                        If eCurrentMode = EngineEnums.eMode.ePaymentScreen Then
                            ExitCurrentMode(objTrans)
                        End If

                        Call EditCondiemnt(objJournal, objTrans, objTransItem, objCurrentClerk, objThisEcr)
                        ErrorCorrectItem.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        ErrorCorrectItem.szText = String.Empty
                        Return ErrorCorrectItem
                    End If
                End If
            End If

            ' This checks again that the (possibly swapped) line is still uncorrected before any
            ' reversal begins.
            If Not objTransItem.ErrorCorrected Then

                ' OnBeforeErrorCorrectItem can veto the correction. Its result replaces the
                ' security-check result and is returned unchanged if it is not OK.
                ErrorCorrectItem = OnBeforeErrorCorrectItem(objThisEcr, objJournal, objTransItem, eCorrectMethod, objCurrentClerk, objKeyEventArgs, objTrans, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, bFromAPI)


                If Not ErrorCorrectItem.iRetCode = eNumRetCode.ResultOK Then
                    Exit Function
                End If

                ' The count starts with the item's own adjustment keys. Adjustment keys on
                ' condiment lines whose MainPlu is this item are added to it, so a discount on a
                ' condiment also forces the confirmation path.
                Dim lTotalAdjustmentQuantityToReverse As Integer = objTransItem.AdjustMentKeys.Count

                'Count Any Condiment Adjustments
                For Each objTItemList As cTransactionItems In objTrans.Transactions.Items
                    ' Item lists that are already cashed off are skipped, so only the open part of
                    ' the transaction is counted.
                    If Not objTItemList.CashedOff Then
                        Dim objCondimentItem As cTransItem
                        For lItemCounter As Integer = 0 To objTItemList.Items.Count - 1
                            objCondimentItem = objTItemList.Items.Item(lItemCounter)
                            If Not objCondimentItem.MainPlu Is Nothing Then
                                If objCondimentItem.MainPlu.Key = objTransItem.Key Then
                                    lTotalAdjustmentQuantityToReverse += objCondimentItem.AdjustMentKeys.Count
                                End If
                            End If
                        Next
                    End If
                Next

                'Are There Any Adjustments?
                If lTotalAdjustmentQuantityToReverse > 0 Then

                    ' Retrieve all the Adjustments For This plus
                    Dim lAdjustmentCounter As Integer
                    ' The arrays start with one slot and the counter at zero.
                    ' AdjustmentListForPlus fills them for this item and sets the counter.
                    Dim lAdjTotalCounter As Int32 = 0
                    Dim aAdjustments(0) As String
                    Dim aAdjustmentObjects(0) As cTransItem

                    'Get a list of adjustments For This Plus
                    objTrans.AdjustmentListForPlus(objTransItem, aAdjustments, aAdjustmentObjects, lAdjTotalCounter)

                    ' A zero counter, even when adjustment keys were counted, falls to the Else
                    ' branch and corrects the item alone.
                    If lAdjTotalCounter > 0 Then
                        Dim objThisItem As cTransItem
                        ' Only button 1 from the removal confirmation goes ahead. Any other answer
                        ' leaves everything uncorrected and returns the OK result from
                        ' OnBeforeErrorCorrectItem.
                        If ShowRemoveAdjustmentsMsg(eCorrectMethod, aAdjustments, "Error Correct", "Error Correcting This Item Will Remove The Following Adjustments", bUnattended) = frmPopupBase.eButtonSelected.eButton1 Then

                            ' The reason code is asked for once, and the same lReasonCode is
                            ' recorded against every line corrected in this pass.
                            If bPromptForReason Then
                                ePromptRes = ShowReasons(lReasonCode, eReasonCodes.ErrorCorrectItem, Nothing)
                            Else
                                ePromptRes = DialogResult.OK
                            End If

                            If ePromptRes = DialogResult.OK Then

                                For lAdjustmentCounter = 0 To aAdjustmentObjects.Length - 1
                                    objThisItem = aAdjustmentObjects(lAdjustmentCounter)

                                    OnAfterErrorCorrectItem(objJournal, objThisItem, eCorrectMethod, bDontShowCondimentScreens, bPromptForReason, bPrintExtraReceiptWithSignature, objTrans, bPrintErrorCorrectsAfterStore, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)

                                Next

                                OnAfterErrorCorrectItem(objJournal, objTransItem, eCorrectMethod, bDontShowCondimentScreens, bPromptForReason, bPrintExtraReceiptWithSignature, objTrans, bPrintErrorCorrectsAfterStore, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)

                            End If

                        End If
                    Else

                        If bPromptForReason Then
                            ePromptRes = ShowReasons(lReasonCode, eReasonCodes.ErrorCorrectItem, Nothing)
                        Else
                            ePromptRes = DialogResult.OK
                        End If

                        If ePromptRes = DialogResult.OK Then

                            OnAfterErrorCorrectItem(objJournal, objTransItem, eCorrectMethod, bDontShowCondimentScreens, bPromptForReason, bPrintExtraReceiptWithSignature, objTrans, bPrintErrorCorrectsAfterStore, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)

                        End If
                    End If
                Else

                    Dim lTransactionTotal As Decimal

                    ' With no adjustments on the item, the code finds transaction-level
                    ' adjustments whose threshold the lower total would no longer reach.
                    ' SaleTotal(True, False) minus this line's value gives the total after
                    ' correction.
                    lTransactionTotal = objTrans.SaleTotal(True, False)

                    lTransactionTotal = lTransactionTotal - objTransItem.TotalValue

                    Dim aAdjustmentsToRemove As New ArrayList
                    Dim aAdjustmentForAutoAdjustmentDescriptions(0) As String
                    Dim lNumfoundAdjustmentBelowThreshold As Integer = 0

                    For Each objTransItemList As cTransactionItems In objTrans.Transactions.Items
                        If Not objTransItemList.CashedOff Then
                            For Each objTransactionAdjustment As cTransItem In objTransItemList.Items.Items
                                If objTransactionAdjustment.LineType = cTransItem.eLineTypes.Adjustment Then
                                    If Not objTransactionAdjustment.ErrorCorrected Then
                                        ' A non-zero StockModifier on an adjustment line is used
                                        ' here as the minimum total the adjustment needs.
                                        If objTransactionAdjustment.StockModifier <> 0 Then
                                            ' For example, a sale of 25.00 with a 10.00 item
                                            ' leaves 15.00. An uncorrected adjustment with a
                                            ' StockModifier of 20 has 15 < 20, so it is marked for
                                            ' removal.
                                            If lTransactionTotal < objTransactionAdjustment.StockModifier Then
                                                aAdjustmentsToRemove.Add(objTransactionAdjustment)
                                                ' The description array starts with one slot, so the
                                                ' first match reuses index 0 and each later match
                                                ' grows it by one. Each description ends in a line
                                                ' break for the popup list.
                                                ReDim Preserve aAdjustmentForAutoAdjustmentDescriptions(lNumfoundAdjustmentBelowThreshold)
                                                aAdjustmentForAutoAdjustmentDescriptions(lNumfoundAdjustmentBelowThreshold) = objTransactionAdjustment.Description & vbCrLf
                                                lNumfoundAdjustmentBelowThreshold += 1
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    Next

                    Dim eReason As frmPopupBase.eButtonSelected

                    ' Only when some adjustment falls below its threshold does the operator have
                    ' to confirm; otherwise eReason is set to button 1 and the item proceeds.
                    If aAdjustmentsToRemove.Count > 0 Then
                        eReason = ShowRemoveAdjustmentsMsg(eCorrectMethod, aAdjustmentForAutoAdjustmentDescriptions, "Error Correct", "Error Correcting This Item Will Remove The Following Adjustments", bUnattended)

                        If eReason = frmPopupBase.eButtonSelected.eButton1 Then
                            If bPromptForReason Then
                                ePromptRes = ShowReasons(lReasonCode, eReasonCodes.ErrorCorrectItem, Nothing)
                            Else
                                ePromptRes = DialogResult.OK
                            End If

                            If ePromptRes = DialogResult.OK Then
                                For Each objAdj As cTransItem In aAdjustmentsToRemove
                                    OnAfterErrorCorrectItem(objJournal, objAdj, eCorrectMethod, bDontShowCondimentScreens, bPromptForReason, bPrintExtraReceiptWithSignature, objTrans, bPrintErrorCorrectsAfterStore, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)
                                Next

                            Else
                                ' Cancelling the reason prompt after confirming the removal sets
                                ' eReason to button 2. That stops the item itself from being
                                ' corrected as well, so the transaction keeps all its lines.
                                eReason = frmPopupBase.eButtonSelected.eButton2
                            End If
                        End If

                    Else
                        eReason = frmPopupBase.eButtonSelected.eButton1
                    End If

                    'ok now time to deal with the actual plu
                    If eReason = frmPopupBase.eButtonSelected.eButton1 Then

                        ' The condiment screen is shown again only when the line was sold as a
                        ' condiment, is not an ad hoc condiment, and the caller has not suppressed
                        ' condiment screens.
                        Dim bShowCondimentScreen As Boolean
                        'get rid of the condidiment screens
                        If Not objTransItem.AdHocCondiment Then
                            If Not bDontShowCondimentScreens Then
                                bShowCondimentScreen = objTransItem.SoldAsCondiment
                            Else
                                bShowCondimentScreen = False
                            End If
                        Else
                            bShowCondimentScreen = False
                        End If


                        ' For a condiment line, the main item's NewCondiments list decides the
                        ' outcome. A non-empty list reopens condiment mode rather than correcting
                        ' the line. An empty list corrects the line directly. A missing list does
                        ' nothing.
                        If bShowCondimentScreen Then
                            If objTransItem.MainPlu IsNot Nothing Then
                                If objTransItem.MainPlu.NewCondiments IsNot Nothing Then
                                    If objTransItem.MainPlu.NewCondiments.ListCount > 0 Then
                                        ' SetCondimentMode leaves the line uncorrected here, so
                                        ' the rear-display total update below is skipped for it.
                                        SetCondimentMode(objJournal, eCurrentMode, objTrans, objTransItem, objCurrentClerk, objThisEcr)

                                    ElseIf Not objTrans Is Nothing Then

                                        If bPromptForReason Then
                                            ePromptRes = ShowReasons(lReasonCode, eReasonCodes.ErrorCorrectItem, Nothing)
                                        Else
                                            ePromptRes = DialogResult.OK
                                        End If

                                        If ePromptRes = DialogResult.OK Then

                                            OnAfterErrorCorrectItem(objJournal, objTransItem, eCorrectMethod, _
                                                                    bDontShowCondimentScreens, bPromptForReason, _
                                                                    bPrintExtraReceiptWithSignature, objTrans, _
                                                                    bPrintErrorCorrectsAfterStore, objCurrentClerk, _
                                                                    objKeyEventArgs, objRearForm, bUnattended, _
                                                                    bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)

                                        End If

                                    End If
                                End If
                            End If

                        Else
                            If Not objTrans Is Nothing Then


                                If bPromptForReason Then
                                    ' On the ordinary path a reason is asked for only when the
                                    ' line counts toward the subtotal. Lines that do not count are
                                    ' corrected without a reason prompt, even when reasons are
                                    ' enabled.
                                    If objTransItem.AddToSubTotal Then
                                        ePromptRes = ShowReasons(lReasonCode, _
                                                            eReasonCodes.ErrorCorrectItem, Nothing)
                                    Else
                                        ePromptRes = DialogResult.OK
                                    End If
                                Else
                                    ePromptRes = DialogResult.OK
                                End If

                                If ePromptRes = DialogResult.OK Then
                                    OnAfterErrorCorrectItem(objJournal, objTransItem, eCorrectMethod, _
                                                            bDontShowCondimentScreens, bPromptForReason, _
                                                            bPrintExtraReceiptWithSignature, objTrans, bPrintErrorCorrectsAfterStore, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, _
                                                            bCheckNegative, bRemovingCondiment, objFromKeyboard, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, alAllPepperLineKeys, bPepperUpdateError, lReasonCode, bInPaymentMode, bDeductStock)

                                End If

                            End If

                        End If

                    End If
                End If

            End If

            ' On the payment screen an existing subtotal no longer matches the changed lines. Its
            ' lines are removed and PrepareSubTotal builds them again from the current
            ' transaction.
            If eCurrentMode = eMode.ePaymentScreen Then

                Dim bTotals As Boolean = False

                If objTrans.DoneSubTotal Then
                    bTotals = True
                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.DebugLogging, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
                End If

                If bTotals Then
                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.DebugLogging)

                End If
            End If


            ' The journal is refreshed on every path that reaches here, including when the
            ' operator declined.
            SafeRefreshControl(objJournal)

            ' When RealTimeKVSend is enabled, the Pepper line keys collected during the
            ' corrections are sent together with the transaction.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.RealTimeKVSend) Then
                cPrinting.RealTimeKVSend(objTrans, alAllPepperLineKeys, objThisEcr, objCurrentClerk)
            End If

            If Not objTransItem Is Nothing Then
                ' The rear displays change only when a line that counts toward the subtotal
                ' actually ended up corrected; declined or deferred corrections leave them alone.
                If objTransItem.AddToSubTotal AndAlso objTransItem.ErrorCorrected Then


                    Dim dSaleTotal As Decimal

                    ' The new total comes from SaleTotal(False, True), called with different
                    ' arguments from the threshold total above.
                    dSaleTotal = objTrans.SaleTotal(False, True)

                    If objRearDisplay IsNot Nothing Then
                        Dim objDisplayLines As New cRearDisplayLines
                        objDisplayLines.AddLine1WithValue("", "", 0, 0, False, False)
                        objDisplayLines.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", CurrencySymbolFormatted, 1, dSaleTotal, True, False)

                        objRearDisplay.AddDisplayLines(objDisplayLines)
                    End If

                    If Not objRearForm Is Nothing Then
                        ' The rear-screen form gets the same two lines, marked as total lines,
                        ' with the amount converted to Double.
                        objRearForm.AddLine1WithValue("", "", 0, 0, False, frmRearScreen.eLineType.eTotal)
                        objRearForm.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", CurrencySymbolFormatted, 1, CDbl(dSaleTotal), True, frmRearScreen.eLineType.eTotal)
                    End If

                End If
            End If

        Else
            ' No transaction in progress: the call is refused and the function bar page is kept.
            ErrorCorrectItem.bResetFunctionBarPage = False
            ErrorCorrectItem.iRetCode = eNumRetCode.ResultError
            ErrorCorrectItem.szText = cUsrTxt.NoTransaction ' Can not error correct - no transaction in progress
        End If

    End Function

    ''' <summary>
    ''' Reverses a line's effects outside the basket. When the line wants notifications and carries
    ''' an order ID, an order update built from the line is sent through the ePepper interface. The
    ''' transaction's voucher items for the line's user ID are then always removed. Nothing happens
    ''' unless both the transaction and the line are supplied.
    ''' </summary>
    Private Sub ReversePepper(ByRef objTrans As cTransaction _
                            , ByVal objTransItem As cTransItem _
                            , ByRef objCurrentClerk As cClerkRec _
                            , ByVal bUnattended As Boolean _
                           , ByVal objEcr As cECRRec _
                           , ByVal objJournal As CustomControl.CustomJournal _
                           , ByRef objSalesBroadcast As cSalesBroadcast _
                           , ByRef objRearDisplay As cRearDisplay _
                           , ByRef objCCTVDevice As cCCTVDevice _
                           , ByVal objRearform As CustomControl.frmRearScreen _
                           , ByVal objKeyEventArgs As PosLinkKeyEventArgs _
                           , ByVal objThisEcr As cECRRec
             )

        If objTrans IsNot Nothing AndAlso objTransItem IsNot Nothing Then

            '24/11/2010 extra bits for pepper
            If objTransItem.WantNotifications AndAlso objTransItem.OrderID.Length > 0 Then
                ' The interface settings supply the URLs, application ID, tokens, location and
                ' timeout. The request object also takes this terminal's number, description and
                ' terminal code from gblOptions.cThisECR rather than from the ECR parameters.
                Dim objPepper As cPepperInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePepper, gblOptions.szAppPath)
                Dim objPepperRequest As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objPepper.URL, objPepper.ApplicationID, objPepper.APIToken, objPepper.LocationID, objPepper.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                ' The order JSON is built for this line's order ID, user ID, Pepper line key and
                ' location, together with the transaction position and version string.
                Dim szJSON As String = objTrans.CreateOrderJSON(objTransItem.OrderID, objTransItem.UserID, _
                                                                objTrans.TransactionPos, objTransItem.PepperLineKey, _
                                                                objTransItem.PepperLocationID, String.Empty, Nothing, _
                                                                False, True, Nothing, 1, Nothing, 0, String.Empty, _
                                                                Nothing, gblOptions.szVersionString, "", Nothing)

                ' The update goes to the notification URL with the notification token and
                ' application ID, which are separate from those given to the request constructor.
                Dim objResult As cPepperRequests.cUpdatePepperOrderResult = _
                objPepperRequest.UpdatePepperOrder(
                        objPepper.NotificationURL, _
                        objPepper.NotificationAPIToken, _
                        objPepper.NotificationApplicationID, _
                        objTransItem.OrderID, _
                        szJSON, objTransItem, objThisEcr)

                ' A failed update is reported in a popup only on attended terminals; either way
                ' processing continues and vouchers are still removed.
                If Not bUnattended AndAlso objResult.m_bError Then
                    SafeShowMsgBox(cUsrTxt.Txt("Pepper Error"), objResult.ErrorMessage, 30, cUsrTxt.txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                End If

                ' The request object is disposed once the update has finished and any error has
                ' been shown.
                objPepperRequest.Dispose()
            End If

            ' Voucher removal runs for every line that reaches here, with or without a
            ' notification. It uses objEcr, the recorded override clerk, the FunctionFlagsComics
            ' voucher system and the line's user ID.
            objTrans.RemoveVoucherItems(gblOptions.szAppPath, cLog.eLogType.DebugLogging, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, cRedeemWebVoucher.enumVoucherSystem.FunctionFlagsComics, objTransItem.UserID)

        End If


    End Sub


End Class
