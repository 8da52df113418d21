' Holds three private cEposEngine functions: one assigns biometric templates to a clerk, and two
' redeem web vouchers through the cFishBowlRequests and cEagleEyeRequests request classes. None of
' them throws to its caller. Each reports through a result object whose iRetCode starts as
' ResultOK and is only ever set to ResultError, with szText carrying the message. The biometric
' path opens the reader, picks a clerk, runs the allocation dialog, reopens the reader, and then
' starts a template sender for each changed finger. The voucher paths ask the remote service first
' and then add discount or adjustment lines to the cTransaction. The second voucher path must also
' pair every lock taken on the voucher with a later unlock or redemption.
Imports System.Threading
Imports PosLink.CTCLClientLib
Imports EposDatabase.CTCLClientLib
Imports System.Xml.XPath
Imports EposDatabase
Imports EposDatabase.EposPrinters
Imports CustomControl
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Sockets
Imports zxing.aztec
Imports System.Reflection
Imports SoapApis
Imports EposDatabase.cSiteRec
Imports EposDatabase.cUsrRec
Imports EposDatabase.cUsrRec.cUsrTxt


Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Success depends on three steps in order: the reader must be open, a clerk must be selected,
    ''' and the dialog must return OK. Each failure turns the struct into ResultError with
    ''' bResetFunctionBarPage False, so the current function bar page stays in place.
    ''' </summary>
    Private Function AllocateBioMetricDevice_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim objKeyReturnStruct As KEYRETURN_STRUCT = Nothing

        objKeyReturnStruct = New KEYRETURN_STRUCT
        objKeyReturnStruct.szJournalText = String.Empty
        objKeyReturnStruct.szText = String.Empty
        objKeyReturnStruct.iRetCode = eNumRetCode.ResultOK

        cLog.Log(gblOptions.szAppPath, 10, "In AllocateBioMetricDevice_Function")

        Dim bOpen As Boolean = False
        ' Any non-zero OpenMode counts as open. The Try catches exceptions from the native
        ' wrapper, so a missing library or entry point leaves bOpen False instead of ending the
        ' key action.
        Try
            If cBioMetric.OpenMode <> 0 Then
                bOpen = True
            End If
        Catch ex As Exception       ' Just in case the dll was not found or a function is missing
            DoAssert(ex)
        End Try

        If bOpen = False Then
            objKeyReturnStruct.szText = cUsrTxt.Txt("Biometric Reader Not Open")
            ' The reader is closed and opened again once. The open result replaces both bOpen and
            ' szText, so the "Not Open" text set just above survives only if OpenBioMetrics
            ' returns no error text of its own.
            CloseBioMetrics()
            Dim objResult As cBioMetric.cBioMetricResult = OpenBioMetrics(True, Nothing)
            bOpen = objResult.m_bOK
            objKeyReturnStruct.szText = objResult.m_szError
        End If

        If bOpen = True Then
            ' This clears any leftover text from the reopen attempt, so a later success does not
            ' carry a message.
            objKeyReturnStruct.szText = String.Empty
            Dim lSelectedClerk As Long = 0

            Dim objDevices As cExternalDevices = New cExternalDevices
            Dim hashCurrent As Hashtable = Nothing
            ' The biometric device record is handed to the allocation dialog, and the finger count
            ' comes from the function's flags.
            Dim objDevice As cExternalDevicesRec = objDevices.GetDeviceRec(cExternalDevicesRec.eDeviceType.eBioMetric)

            ' The flags are parsed from the function record. IgnoreLocks is passed on to clerk
            ' selection, and m_iFingers sets how many fingers the dialog offers.
            Dim objAllocations As New FunctionFlags.cAllocateBioMetricDevice(objRec)
            Dim bIgnoreLocks As Boolean
            If objAllocations IsNot Nothing Then
                bIgnoreLocks = objAllocations.GetFlag(FunctionFlags.cAllocateBioMetricDevice.Flags.IgnoreLocks)
            End If
            ' This call replaces the whole return struct and fills lSelectedClerk by reference. A
            ' clerk id of 0 means nobody was chosen, and then both the dialog and the reader
            ' reopen below are skipped.
            objKeyReturnStruct = GetSelectedClerkForFunction(objCurrentClerk, bIgnoreLocks, lSelectedClerk)
            If lSelectedClerk > 0 AndAlso objKeyReturnStruct.iRetCode = eNumRetCode.ResultOK Then
                Dim objalocateBio As New frmAllocateBioMetricDevice(lSelectedClerk, objDevice, objAllocations.m_iFingers)
                objalocateBio.AutoCloseTimeOut = 0
                objalocateBio.ShowDialog(m_ObjBaseForm)
                Dim eAllocateResult As System.Windows.Forms.DialogResult
                eAllocateResult = objalocateBio.DialogResult
                ' Only OK yields the assignment table. Any other dialog result becomes
                ' ResultError, which later stops template processing.
                If eAllocateResult = Windows.Forms.DialogResult.OK Then
                    hashCurrent = objalocateBio.GetItems
                Else
                    objKeyReturnStruct.bResetFunctionBarPage = False
                    objKeyReturnStruct.iRetCode = eNumRetCode.ResultError
                    cLog.Log(gblOptions.szAppPath, 10, "AllocateBio Abort")
                End If
                ' The dialog is disposed here, but the Hashtable returned by GetItems is still
                ' used further down.
                objalocateBio.Dispose()
                objalocateBio = Nothing
            End If

            ' The reader is reopened after the dialog whenever a clerk was selected, even when the
            ' dialog was cancelled.
            If lSelectedClerk > 0 Then
                cLog.Log(gblOptions.szAppPath, 10, "AllocateBio Reopen Reader")
                Dim objResult As cBioMetric.cBioMetricResult = OpenBioMetrics(False, Nothing)
                If Not objResult Is Nothing Then
                    cLog.Log(gblOptions.szAppPath, 10, "AllocateBio OpenBioMetrics Result = " & objResult.m_bOK & " Error: " & objResult.m_szError)
                End If

                ' Assignments are processed only if both clerk selection and the dialog succeeded.
                ' A cancelled dialog only reaches the log line in the Else branch.
                If objKeyReturnStruct.iRetCode = eNumRetCode.ResultOK Then
                    If objResult IsNot Nothing Then
                        ' A failed reopen only shows a 30-second message box. It does not stop the
                        ' assigned or deleted templates below from being sent.
                        If objResult.m_bOK = False Then
                            cLog.Log(gblOptions.szAppPath, 10, "BioMetrics Failed: " & objResult.m_szError)
                            SafeShowMsgBox("Error", "BioMetrics Failed: " & objResult.m_szError, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If

                        ' A Nothing or empty table means the user confirmed without changing
                        ' anything, and the result stays OK.
                        If hashCurrent IsNot Nothing AndAlso hashCurrent.Count > 0 Then
                            Dim objTemp As frmAllocateBioMetricDevice.cAssignment
                            Dim enumUserItem As IDictionaryEnumerator = hashCurrent.GetEnumerator
                            While enumUserItem.MoveNext
                                Dim itemuser As DictionaryEntry = DirectCast(enumUserItem.Current, DictionaryEntry)
                                objTemp = itemuser.Value
                                cLog.Log(gblOptions.szAppPath, 10, "AllocateBio Clerk: " & objTemp.m_lClerkID & " Finger " & objTemp.m_lFingerID & " Mode: " & objTemp.m_eMode)
                                ' eAssigned copies the saved template file into the
                                ' BioTemplatesToSend folder under the application path, keeping
                                ' its file name, then starts a sender with the delete flag False.
                                ' eDeleted copies nothing and starts a sender with the flag True.
                                ' Any other mode is skipped.
                                Select Case objTemp.m_eMode
                                    Case frmAllocateBioMetricDevice.cAssignment.eAllocMode.eAssigned
                                        Dim szFilename As String = IO.Path.GetFileName(objTemp.m_szSavedFile)
                                        cUtilities.CopyFile(objTemp.m_szSavedFile, gblOptions.szAppPath & "BioTemplatesToSend\" & szFilename)
                                        Dim objSender As New cSendBioMetricTemplate(objTemp.m_lClerkID, objTemp.m_lFingerID, False)
                                        ' The loop calls Start for each entry and does not read
                                        ' any outcome from the sender.
                                        objSender.Start()
                                    Case frmAllocateBioMetricDevice.cAssignment.eAllocMode.eDeleted
                                        Dim objSender As New cSendBioMetricTemplate(objTemp.m_lClerkID, objTemp.m_lFingerID, True)
                                        objSender.Start()
                                End Select
                            End While
                        End If
                    End If
                Else
                    cLog.Log(gblOptions.szAppPath, 10, "Result not ok user pressed cancel")
                End If

            End If
        Else
            ' Keep the error text returned by OpenBioMetrics if there is one, and fall back to the
            ' generic text only when it is empty.
            If objKeyReturnStruct.szText.Length = 0 Then
                objKeyReturnStruct.szText = cUsrTxt.Txt("BioMetrics Not Open")
            End If
            objKeyReturnStruct.bResetFunctionBarPage = False
            objKeyReturnStruct.iRetCode = eNumRetCode.ResultError
            ' If the biometric DLL is missing from the application folder, a second line is
            ' appended after a CR LF, so the operator sees both the cause and the symptom.
            If cUtilities.FileExists(gblOptions.szAppPath & "BioMetricsV2.dll") = False Then
                objKeyReturnStruct.szText &= Chr(13) & Chr(10) & cUsrTxt.Txt("BioMetricsV2.dll Not Found")
            End If
            cLog.Log(gblOptions.szAppPath, 10, "Error: " & objKeyReturnStruct.szText)
        End If

        ' The exit log includes the final error text, so every failure branch above is recorded
        ' once here.
        If objKeyReturnStruct.iRetCode = eNumRetCode.ResultOK Then
            cLog.Log(gblOptions.szAppPath, 10, "Out AllocateBioMetricDevice_Function")
        Else
            cLog.Log(gblOptions.szAppPath, 10, "Out AllocateBioMetricDevice_Function Error: " & objKeyReturnStruct.szText)
        End If
        Return objKeyReturnStruct
    End Function

    ''' <summary>
    ''' The bill comes from the current transaction. The service is asked to redeem the code, and a
    ''' manager may supply an override value that triggers a second redeem request. A successful
    ''' redemption with apply items adds one negative discount line, and the subtotal is rebuilt
    ''' around it. bValidateOnly does not change anything in this function.
    ''' </summary>
    Private Function RedeemWebVoucherFishBowl(ByRef objJournal As CustomJournal, _
                            ByRef objFromKeyboard As KeyboardControl, _
                            ByRef objTrans As cTransaction, _
                            ByVal szVoucherCode As String, _
                            ByVal bFromMacro As Boolean, _
                            ByRef objCurrentClerk As cClerkRec, _
                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                            ByRef objRearForm As frmRearScreen, _
                            ByVal bUnattended As Boolean, _
                            ByVal szLocation As String, _
                            ByVal szCompanyCode As String, _
                            ByVal iTerminalNo As Int32, _
                            ByVal lAdjustmentNo As Int64, _
                            ByVal lCustomerNo As Int64, _
                            ByVal arrItems As cWebVoucherRedeem.cLineItems(), _
                            ByRef objRearDisplay As cRearDisplay, _
                            ByRef objSalesBroadcast As cSalesBroadcast, _
                            ByRef objCCTVDevice As cCCTVDevice, _
                            ByVal objThisEcr As cECRRec, szAppPath As String, bValidateOnly As Boolean) As cRedeemVoucherResult
        Dim objAdjustmentResult As New cRedeemVoucherResult
        Dim objFishbowl As cInterfaces.cFishBowlInterface
        ' Interface settings are read on every call. The service object is created once and kept
        ' in m_objFishBowlService, and later calls re-initialise it so changed settings take
        ' effect.
        objFishbowl = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eFishBowl), cInterfaces.cFishBowlInterface)
        If m_objFishBowlService Is Nothing Then
            m_objFishBowlService = New cFishBowlRequests(objThisEcr, gblOptions.szAppPath, objFishbowl.URL, objFishbowl.StoreID, objFishbowl.Password, objFishbowl.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode)
        Else
            m_objFishBowlService.Init(objThisEcr, gblOptions.szAppPath, objFishbowl.URL, objFishbowl.StoreID, objFishbowl.Password, objFishbowl.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
        End If

        Dim objRedeem As New cFishBowlRequests.cFishBowlBill
        Dim objOverride As cFishBowlRequests.cManagerOverride = Nothing
        ' Init fills the bill from the transaction, the clerk and any security override already
        ' recorded on the key event. Its line items decide whether a request is sent at all.
        objRedeem.Init(objTrans, objCurrentClerk, objKeyEventArgs.SecurityClerkOverride)
        objRedeem.m_bStaffSelected = True
        ' The check number is generated for this terminal. It is stored on the discount line as
        ' Reference below.
        objRedeem.m_iCheckNumber = objTrans.GenerateFishBowlCheckNo(objThisEcr.EcrNo)
        objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eNONE
        ' A transaction without a seating area falls back to the terminal's default area. An area
        ' of 0 skips the matching and ends as eDineIn.
        Dim iSeatingArea As Integer = objTrans.SeatingArea
        If iSeatingArea = 0 Then
            iSeatingArea = objThisEcr.DefaultSeatArea
        End If
        ' The three comparisons run in order and the last match wins. For example, with seating
        ' area 5 and both TakeOutArea and DeliveryArea set to 5, the order type ends as eDelivery.
        If iSeatingArea > 0 Then
            If objFishbowl.TakeOutArea = iSeatingArea Then
                objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eCarryOut
            End If
            If objFishbowl.DeliveryArea = iSeatingArea Then
                objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eDelivery
            End If
            If objFishbowl.OnLineOrderArea = iSeatingArea Then
                objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eOnLineOrder
            End If
        End If

        If objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eNONE Then
            objRedeem.m_eOrderTypeId = cFishBowlRequests.cFishBowlBill.eOrderTypeId.eDineIn
        End If
        Dim bSubTotalRemoved As Boolean = False
        ' A bill with no line items sends no request and returns "No Items Sold".
        If objRedeem.m_arrBillLineItems IsNot Nothing AndAlso objRedeem.m_arrBillLineItems.Length > 0 Then
            ' The first redeem request goes out without an override. Its response decides whether
            ' an override prompt is offered.
            Dim objRedeemResult As cFishBowlRequests.cRedeemResult = m_objFishBowlService.Redeem(szVoucherCode, objRedeem, objOverride, False, True, Nothing, 0, False, objFishbowl)
            ' An override is only offered to an attended terminal, when the service asks for one.
            ' The message box's second button is the override choice.
            If objRedeemResult.m_bPromptForOverride AndAlso bUnattended = False Then
                Dim iRes As frmPopupBase.eButtonSelected
                Dim dOverride As Decimal = Nothing
                If bUnattended = False Then
                    Dim obgMsgBox As New frmMsgBox(cUsrTxt.Txt("FishBowl Voucher Error"), objRedeemResult.m_objResult.m_szDescription)
                    obgMsgBox.ButtonText(1, "OK")
                    obgMsgBox.ButtonText(2, "Override")

                    obgMsgBox.ShowDialog(m_ObjBaseForm)
                    iRes = obgMsgBox.ButtonSelected
                    obgMsgBox.Dispose()
                Else
                    iRes = frmPopupBase.eButtonSelected.eButton1
                End If
                ' The current clerk may override if their security level has
                ' m_bAllowAdjustmentOverride. Otherwise ClerkSecurityOverride asks another clerk
                ' to authorise. Whoever authorises is recorded as SecurityClerkOverride on the key
                ' event.
                If iRes = frmPopupBase.eButtonSelected.eButton2 Then
                    Dim bAllowed As Boolean = False
                    If objCurrentClerk IsNot Nothing Then
                        Dim objClerkSec As cClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
                        Dim objOverrideResult1 As cClerkSecurityOverrideResult = Nothing
                        If objClerkSec IsNot Nothing Then
                            bAllowed = objClerkSec.m_bAllowAdjustmentOverride
                            If bAllowed = True Then
                                objKeyEventArgs.SecurityClerkOverride = objCurrentClerk.ClerkID
                            End If
                        End If
                        ' If no clerk is present, bAllowed stays False, and the Else branch
                        ' further down returns ResultError with no text.
                        If bAllowed = False Then
                            objOverrideResult1 = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("You Are Not Allowed To Override Adjustments"), bUnattended, objTrans, False)
                            If Not objOverrideResult1.m_objClerkSecurity Is Nothing Then
                                bAllowed = objOverrideResult1.m_objClerkSecurity.m_bAllowAdjustmentOverride
                                If bAllowed = True Then
                                    objKeyEventArgs.SecurityClerkOverride = objOverrideResult1.m_lClerkUsed
                                End If
                            End If
                            If bAllowed = False Then
                                objAdjustmentResult.bResetFunctionBarPage = False
                                objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                objAdjustmentResult.szText = cUsrTxt.Txt("Access Denied")
                            End If
                        End If
                    End If
                    If bAllowed = True Then
                        If bUnattended = False Then
                            ' The override value is entered to two decimal places. Cancelling the
                            ' entry sets the value to 0 and returns ResultError with empty text,
                            ' so no second request is sent.
                            Dim frmOverride As New frmEntry("Enter Value", cMagCardConfig.eNumCardTypes.eNegative, 6, False, False, String.Empty)
                            frmOverride.DecimalPlaces = 2
                            frmOverride.ShowDialog(m_ObjBaseForm)
                            If frmOverride.DialogResult = Windows.Forms.DialogResult.OK Then
                                dOverride = frmOverride.ReturnValue
                            Else
                                dOverride = 0
                                objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                objAdjustmentResult.szText = String.Empty
                            End If
                            frmOverride.Dispose()
                            frmOverride = Nothing
                        Else
                            dOverride = 0
                            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                            objAdjustmentResult.szText = String.Empty
                        End If
                        ' A MaxOverrideValue of 0 means there is no cap, and an entered 0 also
                        ' passes this check. For example, with a cap of 10 an entry of 12.50 fails
                        ' with the formatted cap in the message.
                        If dOverride > 0 AndAlso objFishbowl.MaxOverrideValue > 0 AndAlso dOverride > objFishbowl.MaxOverrideValue Then
                            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                            objAdjustmentResult.szText = cUsrTxt.Txt("Maximum Override Value of #1", FormatVal(objFishbowl.MaxOverrideValue))
                        End If
                        ' The second request carries the entered value and the redemption id
                        ' returned by the first response. Its result replaces objRedeemResult for
                        ' the checks below.
                        If objAdjustmentResult.iRetCode = eNumRetCode.ResultOK Then
                            objOverride = New cFishBowlRequests.cManagerOverride("managerOverride")
                            objOverride.m_dManagerOverrideValue = dOverride
                            objOverride.m_objredemption = New cFishBowlRequests.cRedemption("redemption")
                            objOverride.m_objredemption.m_szID = objRedeemResult.m_objRedeption.m_szID
                            objRedeemResult = m_objFishBowlService.Redeem(szVoucherCode, objRedeem, objOverride, False, True, Nothing, 0, False, objFishbowl)
                        End If
                    Else
                        objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    ' Choosing the first button (OK) on the error box abandons the voucher,
                    ' returning ResultError with no text.
                    objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                    objAdjustmentResult.szText = String.Empty
                End If
            End If
            If objAdjustmentResult.iRetCode = eNumRetCode.ResultOK Then
                ' Status 0 is success. A successful response with no apply items returns OK
                ' without adding any line.
                If objRedeemResult.m_objResult.m_iStatusCode = 0 Then
                    If objRedeemResult.m_arrApplyItems.Count > 0 Then
                        ' Subtotal lines are removed before the discount is added and rebuilt
                        ' afterwards by PrepareSubTotal. This keeps the discount ahead of the
                        ' subtotal on the journal.
                        If bSubTotalRemoved = False AndAlso objTrans.DoneSubTotal = True Then
                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                            bSubTotalRemoved = True
                        End If
                        ' The service reports the discount as a positive amount, and it is negated
                        ' for the line. For example, 5.00 becomes a line value of -5.00.
                        Dim dVal As Double = (objRedeemResult.m_objRedeption.m_dDiscountAmount * -1)
                        Dim objAddDiscResult As cTransaction.AddDiscountResult = objTrans.AddDiscount(objJournal, objCurrentClerk, objRedeemResult.m_lAdjustMentNo, objRedeemResult.m_objRedeption.m_szReceiptText, dVal, objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, objRedeemResult.m_arrApplyItems, objThisEcr.EcrLocation, cTransItem.eAddSource.eVoucher, CurrencySymbolFormatted, String.Empty, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eFishBowl, szVoucherCode, cTransItem.enumAdjustmentRewardType.eFishBowl, False, szAppPath, "RedeemWebVoucherFishBowl")
                        If objAddDiscResult.m_bError = True Then
                            objAdjustmentResult.szMsgBoxTitleText = cUsrTxt.Txt("Fishbowl Voucher Error")
                            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                            objAdjustmentResult.szText = objAddDiscResult.m_szError
                        ElseIf objAddDiscResult.m_objDiscitem IsNot Nothing Then
                            ' The promotion, discount and redemption ids, the voucher code and the
                            ' check number are copied onto the new discount item. This only
                            ' happens when AddDiscount reports no error and returns an item.
                            objAddDiscResult.m_objDiscitem.FishBowlPromoID = objRedeemResult.m_objPromotion.m_iID
                            objAddDiscResult.m_objDiscitem.FishBowlDiscountID = objRedeemResult.m_objRedeption.m_lDiscountId
                            objAddDiscResult.m_objDiscitem.FishBowlRedeptionID = objRedeemResult.m_objRedeption.m_szID
                            objAddDiscResult.m_objDiscitem.VoucherCodeUsed = szVoucherCode
                            objAddDiscResult.m_objDiscitem.VoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eFishBowl
                            objAddDiscResult.m_objDiscitem.AdjustmentRewardType = cTransItem.enumAdjustmentRewardType.eFishBowl
                            objAddDiscResult.m_objDiscitem.Reference = objRedeem.m_iCheckNumber
                        End If
                        ' The subtotal is rebuilt even when AddDiscount reported an error, because
                        ' the old subtotal lines have already been removed.
                        If bSubTotalRemoved = True Then
                            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, 0)
                        End If
                    End If
                Else
                    ' A non-zero status returns the service's own description as the error text.
                    objAdjustmentResult.szMsgBoxTitleText = cUsrTxt.Txt("Fishbowl Voucher Error")
                    objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                    objAdjustmentResult.szText = objRedeemResult.m_objResult.m_szDescription
                End If
            End If
        Else
            objAdjustmentResult.szMsgBoxTitleText = cUsrTxt.Txt("Fishbowl Voucher Error")
            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
            objAdjustmentResult.szText = cUsrTxt.Txt("No Items Sold")
        End If
        Return objAdjustmentResult
    End Function

    ''' <summary>
    ''' The voucher is checked with cEagleEyeRequests. Only the cashback type is applied, through
    ''' Adjustment_KeyAction, and the resulting lines are returned in m_arrDiscLines. Whether the
    ''' voucher is left locked depends on the API mode, on failure, and on bValidateOnly.
    ''' </summary>
    Private Function RedeemWebVoucherEagleEye(ByRef objJournal As CustomJournal, _
                        ByRef objFromKeyboard As KeyboardControl, _
                        ByRef objTrans As cTransaction, _
                        ByVal szVoucherCode As String, _
                        ByVal bFromMacro As Boolean, _
                        ByRef objCurrentClerk As cClerkRec, _
                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                        ByRef objRearForm As frmRearScreen, _
                        ByVal bUnattended As Boolean, _
                        ByVal szLocation As String, _
                        ByVal szCompanyCode As String, _
                        ByVal iTerminalNo As Int32, _
                        ByRef objRearDisplay As cRearDisplay, _
                        ByRef objSalesBroadcast As cSalesBroadcast, _
                        ByRef objCCTVDevice As cCCTVDevice, _
                        ByVal eReaderType As cKeyboardWedge.ReaderTypes, _
                        ByVal bValidateOnly As Boolean, _
                        ByVal objThisEcr As cECRRec) As cRedeemVoucherResult
        Dim objAdjustmentResult As New cRedeemVoucherResult
        Dim objEagleEye As cInterfaces.cEagleEyeInterface
        objEagleEye = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eEagleEye), cInterfaces.cEagleEyeInterface)
        ' A new request object is built on every call from the interface settings. It is disposed
        ' before returning.
        Dim objEagleEyeRequests As New cEagleEyeRequests(objThisEcr, gblOptions.szAppPath, objEagleEye.URL, objEagleEye.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objEagleEye.UserName, objEagleEye.Password, objEagleEye.MerchantID, gblOptions.szVersionString, objEagleEye.POSConnect_URL, objEagleEye.POSConnect_ClientID, objEagleEye.POSConnect_Secret)

        Dim objCheckResult As cEagleEyeRequests.cCheckVoucherResult
        objAdjustmentResult.m_eVoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemNotApplicable
        ' In POS Connect mode the first check only verifies the voucher, and the lock is taken
        ' after the adjustment lines exist. In the other mode eVerifyLocked locks the voucher up
        ' front.
        If objEagleEyeRequests.UsePosConnectAPI = True Then
            objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eVerify, String.Empty, objTrans.RefundFlags.IsRefund, BaseCurrency)
        Else
            objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eVerifyLocked, String.Empty, objTrans.RefundFlags.IsRefund, BaseCurrency)
        End If
        If objCheckResult.m_bError = False Then
            ' Only eCashback is handled. Any other type returns an error naming the type number,
            ' and it still reaches the unlock logic below.
            Select Case objCheckResult.m_lType
                Case cEagleEyeRequests.eNumDiscountType.eCashback
                    ' The adjustment number from the service must be positive and must exist in
                    ' the local adjustments cache. Otherwise the error says which of the two
                    ' failed.
                    If objCheckResult.m_lAdjustMentNo > 0 Then
                        Dim objAdjust As cAdjustmentRec = New cAdjustments().FindCache(objCheckResult.m_lAdjustMentNo)
                        If objAdjust IsNot Nothing Then
                            Dim objAdjustment As cTransaction.cAdjustmentResult = Nothing
                            ' Adjustment_KeyAction applies the adjustment and hands back the added
                            ' lines through objAdjustment by reference. The service's usage count
                            ' is passed along with it.
                            Dim objKeyReturn As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objCheckResult.m_lAdjustMentNo, objFromKeyboard, bFromMacro, szVoucherCode, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemNotApplicable, objKeyEventArgs, objRearForm, bUnattended, objAdjustment, False, cTransItem.enumAdjustmentRewardType.eFishBowl, objCheckResult.m_lUsage, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                            If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                If objAdjustment IsNot Nothing Then
                                    If objAdjustment.AdjustmentLines.Count > 0 Then
                                        ' In POS Connect mode the voucher is locked only now. If
                                        ' locking fails, every line just added is error-corrected,
                                        ' so the transaction keeps no discount for an unlocked
                                        ' voucher.
                                        If objCheckResult.m_bPosConnectAPI Then
                                            objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eVerifyLocked, String.Empty, objTrans.RefundFlags.IsRefund, BaseCurrency)
                                            If objCheckResult.m_bError = True Then
                                                ' Failed to lock the voucher struck off and error correct lines
                                                For Each objTransItem As cTransItem In objAdjustment.AdjustmentLines
                                                    ErrorCorrectItem(objJournal, _
                                                             objTransItem, _
                                                             cTransItem.eCorrectionType.eErrorCorrectAdjustment, _
                                                             True, _
                                                             False, _
                                                             False, _
                                                             objTrans, _
                                                             False, _
                                                             objCurrentClerk, _
                                                             objKeyEventArgs, _
                                                             objRearForm, _
                                                             True, _
                                                             False, _
                                                             False, _
                                                             Nothing, _
                                                             objThisEcr, _
                                                             objSalesBroadcast, _
                                                             objRearDisplay, _
                                                             objCCTVDevice, _
                                                             False,
                                                     m_eCurrentMode,
                                                             True)
                                                Next
                                                objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                                objAdjustmentResult.szText = objCheckResult.m_szError
                                            Else
                                                ' A locked voucher's lines get the service
                                                ' transaction number and NeedRedemption False. They
                                                ' must be redeemed or unlocked when the sale ends.
                                                For Each objTransItem As cTransItem In objAdjustment.AdjustmentLines
                                                    objTransItem.TransactionRef = objCheckResult.m_szTransNo
                                                    objTransItem.ReaderType = eReaderType
                                                    objTransItem.NeedRedemption = False ' Voucher has already been locked We must redeem or UNLOCK at the end
                                                    objAdjustmentResult.m_arrDiscLines.Add(objTransItem)
                                                Next
                                            End If
                                        Else
                                            ' In the other mode the lines are marked
                                            ' NeedRedemption True. This is so the lock is applied
                                            ' later.
                                            For Each objTransItem As cTransItem In objAdjustment.AdjustmentLines
                                                objTransItem.TransactionRef = objCheckResult.m_szTransNo
                                                objTransItem.ReaderType = eReaderType
                                                objTransItem.NeedRedemption = True ' Voucher needs to be locked
                                                objAdjustmentResult.m_arrDiscLines.Add(objTransItem)
                                            Next
                                        End If
                                    Else
                                        objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                        objAdjustmentResult.szText = cUsrTxt.Txt("Failed To Apply Adjustment #1", objCheckResult.m_lAdjustMentNo)
                                    End If
                                Else
                                    objAdjustmentResult.szText = cUsrTxt.Txt("No Adjustment")
                                    objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                End If
                            Else
                                objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                                objAdjustmentResult.szText = objKeyReturn.szText
                            End If
                        Else
                            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                            objAdjustmentResult.szText = cUsrTxt.Txt("Adjustment Code " & objCheckResult.m_lAdjustMentNo & " Not Setup In PosLink")
                        End If
                    Else
                        objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                        If objCheckResult.m_szAdjustmentString.Length > 0 Then
                            objAdjustmentResult.szText = cUsrTxt.Txt("Invalid Adjustment Number " & objCheckResult.m_szAdjustmentString & " Received From EagleEye")
                        Else
                            objAdjustmentResult.szText = cUsrTxt.Txt("Adjustment Code Not Received From EagleEye")
                        End If
                    End If
                Case Else
                    objAdjustmentResult.iRetCode = eNumRetCode.ResultError
                    objAdjustmentResult.szText = cUsrTxt.Txt("Voucher Type " & objCheckResult.m_lType & " Not Supported")
            End Select
            ' Unless the service set m_bDontReleaseLock, a failed redemption unlocks the voucher
            ' using m_szTransNo. A validate-only call unlocks it even on success. The flag and
            ' transaction number come from the latest response, which may be the lock response
            ' from the POS Connect branch.
            If objCheckResult.m_bDontReleaseLock = False Then
                If objAdjustmentResult.iRetCode = eNumRetCode.ResultError Then
                    objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eUNLOCK, objCheckResult.m_szTransNo, objTrans.RefundFlags.IsRefund, BaseCurrency)
                    If objCheckResult.m_bError = True Then
                        ' An unlock failure is only logged. The returned result keeps its earlier
                        ' code and text.
                        cLog.Log(gblOptions.szAppPath, 10, "EagleEye Unlock Failed: " & objCheckResult.m_szError)
                    End If
                ElseIf bValidateOnly = True Then
                    objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eUNLOCK, objCheckResult.m_szTransNo, objTrans.RefundFlags.IsRefund, BaseCurrency)
                    If objCheckResult.m_bError = True Then
                        cLog.Log(gblOptions.szAppPath, 10, "EagleEye Unlock Failed: " & objCheckResult.m_szError)
                    End If

                End If
            End If
        Else
            ' A failed check returns the service's error. It still tries to unlock with whatever
            ' transaction number that response carried, unless told not to.
            objAdjustmentResult.iRetCode = eNumRetCode.ResultError
            objAdjustmentResult.szText = objCheckResult.m_szError
            If objCheckResult.m_bDontReleaseLock = False Then
                objCheckResult = objEagleEyeRequests.CheckVoucher(szVoucherCode, objCurrentClerk, eReaderType, cEagleEyeRequests.eNumMessageType.eUNLOCK, objCheckResult.m_szTransNo, objTrans.RefundFlags.IsRefund, BaseCurrency)
                If objCheckResult.m_bError = True Then
                    cLog.Log(gblOptions.szAppPath, 10, "EagleEye Unlock Failed: " & objCheckResult.m_szError)
                End If
            End If
        End If
        ' The request object is disposed on every path before the result is returned.
        objEagleEyeRequests.Dispose()
        objEagleEyeRequests = Nothing

        Return objAdjustmentResult
    End Function


End Class
