' Partial class of the POS engine that handles loyalty prompt adjustments, screen-mode changes,
' home keyboard reloads, spend limits, image distribution to other terminals, and web-order
' status, printing and notification. DisplayPromptAdjustments filters the last loyalty card's
' adjustments, lets the clerk pick some in a dialog, and triggers each pick through the
' transaction. The Show…Screen methods and DoExitModeEvent share CurrentMode and the reward
' keyboard's m_eExitToMode, so the mode a reward screen was opened from is the one exit returns
' to. The web-order routines each read WebOrdersHeader rows into cWebOrderRec objects and filter
' them before acting. SetWebOrdersNotification keeps m_iWebOrdersQty and m_iLastWebOrdersQty so
' order-count buttons are only refreshed when the count changes.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports PosLink.EngineEnums

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Shared routine that collects the prompt-type adjustments earned by the last loyalty card in
    ''' the transaction, shows them in a selection form, and triggers each chosen adjustment the
    ''' number of times shown in its row. It returns early when unattended, when there is no
    ''' transaction or loyalty card, or when an adjustments-select function key exists.
    ''' </summary>
    Public Shared Sub DisplayPromptAdjustments(ByRef objJournal As CustomControl.CustomJournal, _
                                               ByRef objTrans As cTransaction, _
                                               ByRef objClerk As cClerkRec, _
                                               ByRef objSalesBroadcast As cSalesBroadcast, _
                                               ByRef objRearForm As CustomControl.frmRearScreen, _
                                               ByRef objRearDisplay As cRearDisplay, _
                                               ByRef objCCTVDevice As cCCTVDevice, _
                                               ByRef objThisEcr As cECRRec, _
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                               ByRef bUnattended As Boolean)
        ' Unattended runs return before any logging or dialog.
        If bUnattended Then
            Exit Sub
        End If
        If objTrans Is Nothing Then
            Exit Sub
        End If
        Dim objLast As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard
        If objLast Is Nothing Then
            Exit Sub
        End If
        Dim objFunc As New cFunctions
        ' When an adjustments-select function is configured, the prompt is not shown here and the
        ' early return is logged.
        Dim objFuncRec As cFunctionsRec = objFunc.FindFunctionByType(cFunctions.FunctionKey.eAdjustmentsSelect)
        If objFuncRec IsNot Nothing Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments - Wont Show As We Have a functionRec")
            Exit Sub
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments")

        'have to know what adjustments applied
        Dim objAdjustments As New cAdjustments
        'build up a list of prompt adjustments - list of cTransaction.cLoyaltyAdjustment
        Dim bOK As Boolean
        Dim objAdjustment As cAdjustmentsItem
        ' A null or empty adjustment array skips straight to the closing log line.
        If objLast.m_arrAdjustments IsNot Nothing AndAlso objLast.m_arrAdjustments.Length > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Have " & objLast.m_arrAdjustments.Length & " Adj")

            Dim arrPromptAdjustments As New ArrayList
            For Each cLoyaltyTotal As cTransactionItems.cLoyaltyInfo.cCounterResult In objLast.m_arrAdjustments

                ' Each counter result is matched by its adjustment number to a cached adjustment
                ' record; a miss is logged and that entry is skipped.
                objAdjustment = objAdjustments.FindCache(cLoyaltyTotal.m_lAdjustMentNo)

                If objAdjustment IsNot Nothing Then


                    ' A service-charge adjustment is refused once the transaction's service charge
                    ' has been removed, and an email-only one is refused when the card's email
                    ' isn't validated; the second test can only clear bOK, never set it.
                    If (objAdjustment.m_bServiceCharge = True) And (objTrans.ServiceChargeRemoved = True) Then
                        bOK = False
                    Else
                        bOK = True
                    End If

                    'Is there an option to only apply gets if email validated?
                    If cLoyaltyTotal.m_bOnlyAllowedIfEmailValidated AndAlso (objLast.m_bEMailValidated = False) Then
                        bOK = False
                    End If

                    If bOK Then
                        ' Only entries whose apply type is ePrompt are offered; any other type is
                        ' logged with its adjustment number and type.
                        Select Case cLoyaltyTotal.m_eNumApplyTypes
                            Case cTransactionItems.cLoyaltyInfo.eApplyTypes.ePrompt
                                arrPromptAdjustments.Add(cLoyaltyTotal)
                            Case Else
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Not Type For Adj " & cLoyaltyTotal.m_lAdjustMentNo & " Type Is " & cLoyaltyTotal.m_eNumApplyTypes)
                        End Select
                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Not OK For Adj " & cLoyaltyTotal.m_lAdjustMentNo)
                    End If
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments FindCache Fail For Adj " & cLoyaltyTotal.m_lAdjustMentNo)

                End If
            Next

            ' The form is only built when at least one entry survived the filters; the currency
            ' settings supply the plain symbol for the form and the formatted symbol for
            ' TriggerAdjustment.
            If arrPromptAdjustments.Count > 0 Then
                Dim objSettings As New cGlobalSettings
                Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = objSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Have " & arrPromptAdjustments.Count & " Prompts")
                Dim objForm As New frmSelectLoyaltyAdjustment(objTrans, objJournal, arrPromptAdjustments, objClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrencySettings.CurrencySymbol, objLast.m_lCustomerNo)
                ' If Init fails, no dialog is shown and nothing is triggered, but the form is
                ' still disposed below.
                If objForm.Init Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Init OK")
                    objForm.ShowDialog()
                    ' Selections are read after the modal dialog closes; each item's ItemData
                    ' holds the cCounterResult that was added to arrPromptAdjustments.
                    For Each item As CustomControl.RoundedListview.RoundedListViewItem In objForm.SelectedItems
                        Dim cLoyaltyTotal As cTransactionItems.cLoyaltyInfo.cCounterResult = item.ItemData
                        ' The repeat count comes from the row's Item(5, 1) text: "3" triggers the
                        ' adjustment three times, while 0 or a negative value runs the loop zero
                        ' times; CInt throws on text that isn't numeric.
                        For x As Integer = 1 To CInt(item.Item(5, 1))
                            ' Each call applies a quantity of 1 as a prompt-adjustment reward at
                            ' this terminal's location.
                            Dim objResult As cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(gblOptions.szAppPath, _
                                                                                                     cLog.eLogType.eAllErrors, _
                                                                                                     objJournal, _
                                                                                                     objCurrencySettings.CurrencySymbolFormatted, _
                                                                                                     objClerk, _
                                                                                                     objThisEcr, _
                                                                                                     cLoyaltyTotal.m_lAdjustMentNo, _
                                                                                                     objRearForm, _
                                                                                                     objRearDisplay, _
                                                                                                     objSalesBroadcast, _
                                                                                                     False, False, False, objCCTVDevice, _
                                                                                                     String.Empty, 1, _
                                                                                                     FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, _
                                                                                                     String.Empty, 0, 0, False, False, _
                                                                                                     cTransItem.enumAdjustmentRewardType.ePromptAdjustment, _
                                                                                                     objThisEcr.EcrLocation, 0, 0, 0, False)
                            ' On an error the message auto-closes after the dialog timeout, and
                            ' Exit For leaves only the repeat loop for this item; the remaining
                            ' selected items are still tried.
                            If objResult.ReturnCode = cTransaction.enumErrorStatus.eReturnError Then
                                Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Error"), objResult.ErrorText)
                                objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                objMsgBox.initOK()
                                objMsgBox.ShowDialog()
                                objMsgBox.Dispose()
                                Exit For
                            End If
                        Next
                    Next
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "In DisplayPromptAdjustments Init Failed")
                End If
                objForm.Dispose()
                objForm = Nothing
            End If
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLoyalty, "Out DisplayPromptAdjustments")
    End Sub
    ''' <summary>
    ''' The previous mode is captured before switching, so SafeDoLayout gets the old mode as its
    ''' argument and the new one through CurrentMode.
    ''' </summary>
    Private Sub ShowPaymentScreen(ByRef objTrans As cTransaction)
        Dim eCurrent As eMode = CurrentMode
        CurrentMode = eMode.ePaymentScreen
        SafeDoLayout(eCurrent, objTrans)
    End Sub
    Private Sub ShowAdjustmentRewardsScreen(ByRef objTrans As cTransaction)

        Dim eCurrent As eMode = CurrentMode
        ' Coming from another mode, that mode becomes the exit target for DoExitModeEvent.
        ' Reopening from this same screen resets it to sales mode, so the screen is never its own
        ' exit. For example, opening from eTablePlan exits back to eTablePlan.
        If CurrentMode <> eMode.eAdjustmentRewards Then
            m_objAdjustmentsRewardKeyboard.m_eExitToMode = CurrentMode
        Else
            m_objAdjustmentsRewardKeyboard.m_eExitToMode = eMode.eSalesMode
        End If
        CurrentMode = eMode.eAdjustmentRewards
        SafeDoLayout(eCurrent, objTrans)
    End Sub
    Private Sub ShowEmployeeAdjustmentScreen(ByRef objTrans As cTransaction)
        Dim eCurrent As eMode = CurrentMode

        ' This shares m_eExitToMode with the adjustment rewards screen, so whichever reward screen
        ' was opened last sets the exit target. Switching here from eAdjustmentRewards stores
        ' eAdjustmentRewards as the target.
        If CurrentMode <> eMode.eEmployeeRewards Then
            m_objAdjustmentsRewardKeyboard.m_eExitToMode = CurrentMode
        Else
            m_objAdjustmentsRewardKeyboard.m_eExitToMode = eMode.eSalesMode
        End If

        CurrentMode = eMode.eEmployeeRewards
        SafeDoLayout(eCurrent, objTrans)
    End Sub

    ''' <summary>
    ''' Leaves the current mode for the one above it and lays the screen out again: the payment,
    ''' condiment, option and split bill screens and the table plan go back to sales mode, the
    ''' reward screens to the mode they were opened from, and every other mode to the main menu.
    ''' </summary>
    Public Sub DoExitModeEvent(ByRef objTrans As cTransaction)
        ' The mode before the change is kept so SafeDoLayout can lay out from it to the new
        ' CurrentMode.
        Dim eLastMode As eMode = CurrentMode

        Select Case CurrentMode
            ' Menu and no-mode have no mode above them, so nothing is laid out.
            Case eMode.eMenu, eMode.eNONE
                Exit Sub
            Case eMode.ePaymentScreen, eMode.eCondmentMode, eMode.ePluOptions, eMode.eSplitBill, eMode.eTablePlan
                CurrentMode = eMode.eSalesMode
            ' These three modes return to whatever target the reward Show methods last stored.
            Case eMode.eAdjustmentRewards, eMode.eEmployeeRewards, eMode.eShowAdjustments
                CurrentMode = m_objAdjustmentsRewardKeyboard.m_eExitToMode
            Case Else
                CurrentMode = eMode.eMenu
        End Select

        SafeDoLayout(eLastMode, objTrans)
    End Sub

    ''' <summary>
    ''' Only sales mode and condiment mode do anything here; every other mode returns untouched.
    ''' </summary>
    Public Sub LoadHomekeyboard(ByRef objTrans As cTransaction)
        Dim bSuspended As Boolean = False
        If Not objTrans Is Nothing Then
            ' A non-empty main PLU key on the active condiment marks a condiment selection in
            ' progress, which suspends the keyboard reload in sales mode.
            If objTrans.ActiveCondiment.MainPluKey <> String.Empty Then
                bSuspended = True
            End If
        End If

        Select Case CurrentMode
            Case eMode.eSalesMode
                If bSuspended = False Then
                    ' Kiosk fast-food style reloads the keyboard-groups keyboard at level 0 and
                    ' stops there.
                    If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eMainPosMode_KioskFastFoodStyle Then
                        SafeInitKeyboardGroupsKeyboard(0, True, False, True, objTrans)
                        Exit Sub
                    Else
                        ' Otherwise the default main level is looked up; a keyboard number of 0 or
                        ' less leaves every keyboard untouched.
                        Dim objLevel As cMainDefaultKeyboardLevelResult = MainDefaultKeyboardLevel(True, objTrans)
                        If objLevel.m_lKeyboardNo > 0 Then
                            'When switching session need to ensure quick service keyboard is not reinitialised
                            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eFastFood Then
                                ' The quick-service keyboard is rebuilt only when it is not
                                ' already on this terminal's quick-service top level.
                                If QuickServiceKeyboard.KeyboardLevel <> gblOptions.cThisECR.QuickServiceTopKeyboard Then
                                    SafeInitQuickServiceKeyboard()
                                End If
                            End If

                            ' The main keyboard is rebuilt only when it shows a different level,
                            ' so repeated calls on the default level cost nothing.
                            If (MainKeyboard.KeyboardLevel <> objLevel.m_lKeyboardNo) Then
                                SafeInitMainKeyboard(objLevel.m_lKeyboardNo, True, False, True, objTrans, 1)
                            End If
                        End If
                    End If
                End If
            Case eMode.eCondmentMode
                ' Both condiment and substitution keyboards leave the same way. DoExitModeEvent
                ' first returns condiment mode to sales mode and lays out, then
                ' ExitCondimentModeProc runs with fresh empty key arguments. Other screen modes,
                ' or a null transaction, do nothing.
                Select Case MainKeyboard.ScreenMode
                    Case CustomControl.KeyboardControl.eScreenMode.eCondimentKeyboard
                        If Not objTrans Is Nothing Then
                            DoExitModeEvent(objTrans)
                            ExitCondimentModeProc(objTrans, New PosLinkKeyEventArgs)
                        End If
                    Case CustomControl.KeyboardControl.eScreenMode.eSubstitutionKeyboard
                        If Not objTrans Is Nothing Then
                            DoExitModeEvent(objTrans)
                            ExitCondimentModeProc(objTrans, New PosLinkKeyEventArgs)
                        End If

                End Select
        End Select
    End Sub
    ''' <summary>
    ''' A limit of 0 is passed straight to the transaction; any other limit must be at least the
    ''' current TotalToPay. With TotalToPay 25.00, a limit of 20 returns ResultError with
    ''' "Transaction Value Is Already" and the formatted 25.00, while 30 is added. On success the
    ''' struct is returned as constructed.
    ''' </summary>
    Private Function AddTrackSpendLimit(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByRef objTrans As cTransaction, _
                                        ByVal dVal As Double, _
                                        ByVal objFlags As FunctionFlags.cTrackSpendLimit, _
                                        ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByRef objRearform As CustomControl.frmRearScreen, _
                                        ByRef objRearDisplay As cRearDisplay, _
                                        ByRef objCCTVDevice As cCCTVDevice, _
                                        ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim StructKeyReturn As New KEYRETURN_STRUCT
        If dVal = 0 Then
            objTrans.AddTrackSpendLimit(objJournal, CurrencySymbolFormatted, dVal, objCurrentClerk, gblOptions.cThisECR, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, objFlags.m_lPercentWarning, objKeyEventArgs.SecurityClerkOverride)
        Else
            ' A negative limit reaches the error branch unless TotalToPay is at or below it.
            If objTrans.TotalToPay <= dVal Then
                objTrans.AddTrackSpendLimit(objJournal, CurrencySymbolFormatted, dVal, objCurrentClerk, gblOptions.cThisECR, objRearform, objRearDisplay, objSalesBroadcast, objCCTVDevice, objFlags.m_lPercentWarning, objKeyEventArgs.SecurityClerkOverride)
            Else
                StructKeyReturn.bResetFunctionBarPage = False
                StructKeyReturn.iRetCode = eNumRetCode.ResultError
                StructKeyReturn.szText = cUsrTxt.Txt("Transaction Value Is Already") & " " & FormatVal(objTrans.TotalToPay)
            End If
        End If
        Return StructKeyReturn
    End Function
    ''' <summary>
    ''' Sends every .jpg of one image type to each online terminal listed in the IRC file, after
    ''' deleting that type's images on the terminal. The result counts only files sent successfully
    ''' to the first terminal that accepted a connection.
    ''' </summary>
    Private Function DoSendImages(ByVal szDrive As String, ByVal eNumImageType As cImages.eImageType) As Long
        Dim lSent As Long = 0
        Dim szPathToImages As String = szDrive
        Dim bFirst As Boolean = True
        Select Case eNumImageType
            ' szDrive is joined with no separator, so it must already end in one: "D:\" with
            ' eKioskImages gives "D:\Images\Kiosk\". An unlisted type yields an empty path and
            ' returns 0.
            Case cImages.eImageType.eRearDisplayVideos : szPathToImages = szDrive & "Images\RearDisplay"
            Case cImages.eImageType.eBioMetrics : szPathToImages = szDrive & "BioTemplates"
            Case cImages.eImageType.eKeyboardImages : szPathToImages = szDrive & "Images\Keyboard\"
            Case cImages.eImageType.eNotesImages : szPathToImages = szDrive & "Images\PluNotes\"
            Case cImages.eImageType.ePrinterLogoImages : szPathToImages = szDrive & "Images\PrinterLogo\"
            Case cImages.eImageType.eReceiptImages : szPathToImages = szDrive & "Images\ReceiptImages\"
            Case cImages.eImageType.eRearDisplayImages : szPathToImages = szDrive & "Images\RearDisplay\"
            Case cImages.eImageType.eScreenSaverImages : szPathToImages = szDrive & "Images\ScreenSaver\"
            Case cImages.eImageType.eTablePlanImages : szPathToImages = szDrive & "Images\TablePlan\"
            Case cImages.eImageType.eKioskImages : szPathToImages = szDrive & "Images\Kiosk\"
            Case cImages.eImageType.eKioskScreenSaverImages : szPathToImages = szDrive & "Images\KioskScreenSaver\"
            Case Else : szPathToImages = String.Empty
        End Select

        If szPathToImages.Length > 0 Then
            If System.IO.Directory.Exists(szPathToImages) Then
                ' Only .jpg files are sent; a missing folder, or no matching files, returns 0
                ' without contacting any terminal.
                Dim arrStr As String() = EposDatabase.cUtilities.GetFilesEx(szPathToImages, "*.jpg")
                If arrStr IsNot Nothing Then
                    If arrStr.Length > 0 Then
                        Dim arrIRCTerminals As New ArrayList
                        Dim objFile As New cIRCFile
                        ' Each row's EcrNo is stored as ItemData in a list, and the file is closed
                        ' before any network work, so it is not held open during transfers.
                        If objFile.Find(-1, True) Then
                            Do Until objFile.EOF
                                Dim objTerminalItem As New CustomControl.RoundedListview.RoundedListViewItem
                                objTerminalItem.ItemData = objFile.Fields("EcrNo")
                                arrIRCTerminals.Add(objTerminalItem)
                                objFile.MoveNext()
                            Loop
                        End If
                        objFile.Close()
                        objFile = Nothing

                        For Each ircTerminal As CustomControl.RoundedListview.RoundedListViewItem In arrIRCTerminals
                            ' Terminal numbers are resolved against this ECR; numbers that aren't
                            ' found, or terminals that are offline, are skipped.
                            Dim objTerminal As cECRRec = EposDatabase.cIRCFile.FindTerminal(ircTerminal.ItemData, gblOptions.cThisECR)
                            If objTerminal IsNot Nothing Then
                                If objTerminal.OnLine Then
                                    Dim objClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                                    ' Disconnect is called whether or not Connect succeeded.
                                    If objClient.Connect(objTerminal, 16000) Then
                                        ' Files are only sent after deleting all images of this
                                        ' type succeeds; a failed delete sends nothing to that
                                        ' terminal.
                                        If objClient.DeleteALLImages(eNumImageType) Then 'delete all images before sending new
                                            For Each szImage As String In arrStr
                                                If objClient.SendSingleImage(eNumImageType, szImage) Then
                                                    ' Sends to later terminals still happen but are not
                                                    ' counted.
                                                    If bFirst Then
                                                        lSent += 1
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' bFirst is cleared after the first successful connection
                                        ' even if its delete failed, in which case the result
                                        ' stays 0.
                                        bFirst = False
                                    End If
                                    objClient.Disconnect()
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
        Return lSent
    End Function


    Private Sub SetAutoDeliveryCollection()
        ' Runs only when the auto-set-delivery-collected web order flag is on. It marks
        ' ready-for-delivery, non-EPOS orders as collected once their delivery window has opened.
        If cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.AutoSetDeliveryCollected) Then
            Dim objDatabase As New cWebOrdersHead
            Dim objWebOrderRec As SoapApis.WebOrdersReference.cWebOrderRec
            Dim arrResults As New ArrayList
            ' Matching rows are buffered into arrResults and the recordset is closed before any
            ' status update, so no update runs while the query is open.
            If objDatabase.Open("Select * From WebOrdersHeader Where (OrderStatus = " & SoapApis.WebOrdersReference.eOrderStatus.eReadyFordelivery & ") AND (OrderType <> " & SoapApis.WebOrdersReference.eOrderType.eEpos & ")", False) Then
                If Not objDatabase.EOF Then
                    Do While Not objDatabase.EOF
                        objWebOrderRec = New SoapApis.WebOrdersReference.cWebOrderRec
                        cWebOrdersAPI.InitRec(objWebOrderRec, objDatabase)
                        ' Only orders with a normal cancel status qualify, and an accept status of
                        ' auto-rejected, rejected or unknown also disqualifies them.
                        If objWebOrderRec.m_eCanceledStatus = SoapApis.WebOrdersReference.eNumCanceledStatus.eNormal Then
                            Dim bOK As Boolean = True

                            Select Case objWebOrderRec.m_eAcceptStatus
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eAutoRejected
                                    bOK = False
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eReject
                                    bOK = False
                                Case SoapApis.WebOrdersReference.eNumAcceptStatus.eUnknown
                                    bOK = False
                            End Select

                            If bOK Then
                                ' Orders whose window opening, built from the delivery date and
                                ' DelTimeFrom, is still in the future are left for a later call.
                                Dim dtEarliestDeliveryTime As DateTime = cUtilities.MakeDateFromTimeString(objWebOrderRec.m_dtDeliveryDate, objWebOrderRec.m_szDelTimeFrom)
                                If Date.Now() >= dtEarliestDeliveryTime Then
                                    arrResults.Add(objWebOrderRec)
                                End If
                            End If
                        End If

                        objDatabase.MoveNext()
                    Loop
                End If
            End If
            objDatabase.Close()
            If arrResults.Count > 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "SetAutoDeliveryCollection - Got " & arrResults.Count & " Records")
                For Each objWebOrderRec In arrResults
                    ' The query already excludes EPOS orders, so this check repeats that filter
                    ' per record.
                    If objWebOrderRec.m_eNumOrderType <> SoapApis.WebOrdersReference.eOrderType.eEpos Then
                        Dim objResult As SoapApis.WebOrdersReference.cUpdateTotalsResult = UpdateWebOrderStatus(objWebOrderRec, SoapApis.WebOrdersReference.eOrderStatus.eDeliveryCollected, False)
                        If objResult IsNot Nothing Then
                            If objResult.m_objError.m_bError = False Then
                                ' An auto-accepted reply only updates the in-memory record, which
                                ' is discarded when the loop ends.
                                If objResult.m_eNumAcceptStatus = SoapApis.WebOrdersReference.eNumAcceptStatus.eAutoAccepted Then
                                    objWebOrderRec.m_eAcceptStatus = SoapApis.WebOrdersReference.eNumAcceptStatus.eAutoAccepted
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Prints receipts for acknowledged-but-unprinted or print-rejected web orders, stopping at the
    ''' first failed print.
    ''' </summary>
    Private Sub PrintWebOrderReciepts()
        Dim objWebOrders As New cWebOrdersHead
        Dim objWeborder As SoapApis.WebOrdersReference.cWebOrderRec
        Dim bOK As Boolean = False
        ' Only the day, month and year of today are compared against each order's delivery date
        ' below.
        Dim dtToday As Date = cUtilities.MakeDate(DateTime.Now.Day, DateTime.Now.Month, DateTime.Now.Year)

        Dim hshOrders As New Hashtable
        Dim iCount As Integer = 0
        ' By SQL precedence the filter reads (not cancelled AND acknowledged-not-printed) OR
        ' print-rejected, so print-rejected rows of any status come back and are screened by the
        ' checks below.
        If objWebOrders.Open("Select * From WebOrdersHeader Where (OrderStatus <> " & SoapApis.WebOrdersReference.eOrderStatus.eCancelled & ") AND (PrintOrderStatus=" & SoapApis.WebOrdersReference.ePrintOrderStatus.eOrderAcknowledgedNotPrinted & ") OR (PrintOrderStatus=" & SoapApis.WebOrdersReference.ePrintOrderStatus.ePrintRejected & ")", False) Then
            If Not objWebOrders.EOF Then
                Do Until objWebOrders.EOF
                    objWeborder = New SoapApis.WebOrdersReference.cWebOrderRec
                    cWebOrdersAPI.InitRec(objWeborder, objWebOrders)
                    bOK = False
                    ' With print-on-acceptance on, only orders for today's delivery date qualify;
                    ' otherwise every returned order passes this step.
                    If cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.PrintReceiptOnWebOrderAcceptance) Then
                        If objWeborder.m_dtDeliveryDate.Year = dtToday.Year Then
                            If objWeborder.m_dtDeliveryDate.Month = dtToday.Month Then
                                If objWeborder.m_dtDeliveryDate.Day = dtToday.Day Then
                                    bOK = True
                                End If
                            End If
                        End If
                    Else
                        bOK = True
                    End If

                    If bOK Then
                        ' Normal orders need a non-cancelled status and an accept status other
                        ' than auto-rejected, rejected or unknown. To-be-cancelled orders qualify
                        ' only if their receipt was already printed. Any other cancel status
                        ' matches no case and keeps the result of the date check.
                        Select Case objWeborder.m_eCanceledStatus
                            Case SoapApis.WebOrdersReference.eNumCanceledStatus.eNormal
                                If objWeborder.m_eNumOrderStatus <> SoapApis.WebOrdersReference.eOrderStatus.eCancelled Then
                                    If bOK Then
                                        Select Case objWeborder.m_eAcceptStatus
                                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eAutoRejected
                                                bOK = False
                                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eReject
                                                bOK = False
                                            Case SoapApis.WebOrdersReference.eNumAcceptStatus.eUnknown
                                                bOK = False
                                        End Select
                                    End If
                                Else
                                    bOK = False
                                End If
                            Case SoapApis.WebOrdersReference.eNumCanceledStatus.eOrderToBeCancelled
                                If objWeborder.m_eReceiptPrintedStatus = SoapApis.WebOrdersReference.ePrintOrderStatus.eOrderAcknowledgedPrinted Then
                                    bOK = True
                                Else
                                    bOK = False
                                End If
                        End Select

                        If bOK Then
                            ' The start line is logged before the first print attempt; iCount
                            ' stays 0 until a print succeeds.
                            If iCount = 0 Then
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "** In PrintWebOrderReciepts Start **")
                            End If
                            ' The same hshOrders table is passed to every print in this run. A
                            ' failed print stops the loop, leaving the remaining orders for a
                            ' later call.
                            If PrintWebOrderRecieptProc(objWeborder, True, gblOptions.cThisECR, "cHandleKeys.PrintWebOrderReceipts", Nothing, Nothing, Nothing, GetCurrentSession, hshOrders) Then
                                iCount += 1
                            Else
                                Exit Do
                            End If
                        End If
                    End If

                    objWebOrders.MoveNext()
                Loop
                ' The end line, with the count, is logged only when at least one receipt printed.
                If iCount <> 0 Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "** Out PrintWebOrderReciepts End Count: " & iCount & " **")
                End If
            End If
        Else
            ' On open failure the last database error is logged, and Close is still called below.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "Failed To Open WebOrdersHead Error: " & objWebOrders.GetLastError.Description)
        End If
        objWebOrders.Close()
    End Sub
    ''' <summary>
    ''' A null or errored poll result keeps the previous in-progress count. Buttons are only
    ''' refreshed when that count differs from the last one pushed: with last 2 and a poll of 3,
    ''' every new-orders-count function button is set to 3 and the last count becomes 3, so a
    ''' following poll of 3 does nothing.
    ''' </summary>
    Private Sub SetWebOrdersNotification(ByVal objResult As SoapApis.WebOrdersReference.cPollWebOrdersResult)
        If Not objResult Is Nothing Then
            If Not objResult.m_objError.m_bError Then
                m_iWebOrdersQty = objResult.m_iWebOrdersInProgress
            End If

        End If
        If m_iLastWebOrdersQty <> m_iWebOrdersQty Then
            Dim arrFunctions As ArrayList = (New cFunctions).GetFunctionsFromType(cFunctions.FunctionKey.eDisplayNewOrdersCount)
            If arrFunctions.Count > 0 Then
                For Each objFunctionRec As cFunctionsRec In arrFunctions
                    ' Each matching function button receives the same count under the "WEBORDER"
                    ' tag.
                    SetNotificationQty(CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction, objFunctionRec.m_lFunctionNo, m_iWebOrdersQty, "WEBORDER")
                Next
            End If
            ' Recorded only after the buttons are refreshed, so an unchanged count skips the
            ' refresh on the next call.
            m_iLastWebOrdersQty = m_iWebOrdersQty
        End If
    End Sub
End Class
