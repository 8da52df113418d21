' Implements several keyboard function handlers for the POS engine: a stock update check, credit
' card or pre-auth capture, spend limit entry, the print spooler, EFT bill lodging, and switching
' the quick service or default keyboard layouts. Each handler takes the current transaction and
' function record, shows any modal dialogs over m_ObjBaseForm, and reports its outcome in a
' KEYRETURN_STRUCT by setting iRetCode, szText and bResetFunctionBarPage. Two members hold state
' across calls. m_objGetStockLinkUpdates is non-Nothing only while an update check is running, and
' m_objBillLodege is created on the first bill lodging and then reused. SetTransToNULL is the
' shared way to clear the caller's transaction reference once bill lodging has stored the sale.
Imports PosLink.cEftEngine
Imports PosLink.cChipAndPin
Imports EposDatabase.FunctionFlags
Imports System.Data.SqlClient
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase


    '-------------------------------------------------------------------------------------------------------
    Private Function GetStockNetTillUpdates_Function(ByVal objRec As EposDatabase.cFunctionsRec, _
                                   ByRef objTrans As EposDatabase.cTransaction, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                   ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT()
        ' Starts as the No button, so the update only runs if the prompt answers Yes or the call
        ' is unattended.
        Dim objReturn As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2

        ' An attended call asks the clerk to confirm. The prompt defaults to the second button
        ' (No) if it closes on its own.
        If bUnattended = False Then
            objReturn = SafeShowMsgBox(cUsrTxt.Txt("Check For Updates"), _
                                       cUsrTxt.Txt("Check For Updates Now"), 30, _
                                       cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, _
                                       frmPopupBase.eButtonSelected.eButton2)
        Else
            ' Unattended calls act as if Yes was pressed, so no dialog blocks an unattended run.
            objReturn = frmPopupBase.eButtonSelected.eButton1
        End If


        ' Any other answer leaves the struct as initialised, so a declined check is not an error.
        If objReturn = frmPopupBase.eButtonSelected.eButton1 Then

            ' Sends the stock link update job over UDP before the local check starts. The
            ' all-sites global flag decides the scope of the job. This runs even when the guard
            ' below rejects a second check.
            RunUDPJob(gblOptions.szAppPath, _
                      EposComms.cUDPSender.eIRCJobTypes.eGetStockLinkUpdatesNow, _
                      String.Empty, _
                      gblOptions.cThisECR, _
                      cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GetStockLinkUpdateAllSites), _
                      False, _
                      False, _
                      cLog.eLogType.Errors)

            ' m_objGetStockLinkUpdates is the re-entrancy guard. It is only non-Nothing while a
            ' check is in progress, so a second press during a check takes the Else branch.
            If m_objGetStockLinkUpdates Is Nothing = True Then
                m_objGetStockLinkUpdates = New frmGetStockLinkUpdates()
                ' An auto-close timeout of 0 with button 1 as the default, set before
                ' CheckForUpdates runs.
                m_objGetStockLinkUpdates.SetAutoCloseTimeOut(0, frmPopupBase.eButtonSelected.eButton1)
                Dim objResult As frmGetStockLinkUpdates.cResult = m_objGetStockLinkUpdates.CheckForUpdates(True, m_ObjBaseForm)
                ' Only a reported error changes the return. A successful check leaves the struct's
                ' defaults in place.
                If objResult.m_bError = True Then
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objKeyBoardReturn.szText = objResult.m_szError
                End If

                ' Disposing and clearing the field releases the guard. If this is skipped, every
                ' later call reports "Already Checking For Updates".
                m_objGetStockLinkUpdates.Dispose()
                m_objGetStockLinkUpdates = Nothing
            Else
                ' The form already exists, so another check is under way and this press is
                ' rejected with a message.
                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyBoardReturn.szText = cUsrTxt.Txt("Already Checking For Updates")
            End If

        End If

        Return objKeyBoardReturn

    End Function

    '-------------------------------------------------------------------------------------------------------
    Private Function CaptureCreditCardDetails_Function(ByRef objJournal As CustomJournal, _
                                                       ByRef objTrans As EposDatabase.cTransaction, _
                                                       ByVal objRec As EposDatabase.cFunctionsRec, _
                                                       ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                       ByRef objRearform As CustomControl.frmRearScreen, _
                                                       ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                       ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                                       ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                                       ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT
        ' Both texts start empty so that branches which only set iRetCode return no stray message.
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty

        ' Wraps the function record's flags. It supplies PreAuth, NoInitialValue, the configured
        ' pre-auth value and the pre-auth increment.
        Dim objFlags As New cCaptureCreditCardDetails(objRec)

        ' Credit card lines already on the transaction. The non-pre-auth branch below uses only
        ' the count to choose between capturing new details and editing existing ones.
        Dim colCCDets As ArrayList = objTrans.GetCreditCardDetails(0)

        ' The pre-auth branch charges or verifies a card through the chip and PIN process. The
        ' Else branch only records card details typed into a form.
        If objFlags.GetFlag(cCaptureCreditCardDetails.Flags.PreAuth) = True Then
            '--------------------------------------------------------
            '       **** Pre Auth ****
            '--------------------------------------------------------

            Dim dValue As Decimal = -1D
            ' -1 is the "value not known yet" sentinel. NoInitialValue forces 0 (verification
            ' only). A configured positive value is used as is. Otherwise the clerk is prompted
            ' below.
            If objFlags.GetFlag(cCaptureCreditCardDetails.Flags.NoInitialValue) = True Then
                dValue = 0D

            ElseIf objFlags.m_dPreAuthValue > 0D Then
                dValue = objFlags.m_dPreAuthValue

            End If

            ' The clerk is only prompted when neither flag source supplied a value.
            If dValue = -1D Then
                Dim objEnterValue As New frmEntry("Enter Pre-Auth Value", cMagCardConfig.eNumCardTypes.eNone, 6, False, False, String.Empty)
                objEnterValue.DecimalPlaces = 2
                objEnterValue.ShowDialog(m_ObjBaseForm)
                ' A cancelled entry leaves dValue at -1, which the dValue >= 0 test below turns
                ' into an error return.
                If objEnterValue.DialogResult = Windows.Forms.DialogResult.OK Then
                    dValue = objEnterValue.ReturnValue
                End If
                objEnterValue.Dispose()
                objEnterValue = Nothing
            End If

            ' Zero is accepted here, so a verification-only pre-auth with no value still reaches
            ' the terminal.
            If dValue >= 0 Then

                Dim objResult As cChipPinResult = Nothing
                Dim eEftMode As enumChipPinMode

                ' With no initial value the terminal is asked only for a verification token.
                ' Otherwise it is asked for a token against the entered amount.
                If objFlags.GetFlag(cCaptureCreditCardDetails.Flags.NoInitialValue) = True Then
                    eEftMode = enumChipPinMode.eGetTokenVerificationOnly
                Else
                    eEftMode = enumChipPinMode.eGetTokenWithValue
                End If

                Dim dPreviousValue As Decimal = 0D
                Dim objPrevCardDets As cCreditCardDetails = Nothing
                Dim objSelectedType As cEFTDevices.eEFTSystem

                ' Earlier uncorrected pre-auth reservation lines on the same transaction. They
                ' decide whether this press can increment an existing pre-auth.
                Dim colPrevious As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePreAuthRes)

                If colPrevious.Count > 0 Then
                    ' The values of all earlier reservations are summed. objPrevCardDets is
                    ' replaced on each pass, so only the last line's decoded card details are
                    ' kept.
                    For Each objItem As cTransItem In colPrevious
                        dPreviousValue += objItem.TotalValue
                        objPrevCardDets = New cCreditCardDetails()
                        objPrevCardDets.DedcodeString(objItem.StringData1)
                    Next

                End If

                ' An increment is only offered when an earlier reservation exists and its summed
                ' value is positive.
                If objPrevCardDets Is Nothing = False Then
                    If dPreviousValue > 0 Then

                        Dim dTotalValue As Decimal = dPreviousValue + dValue

                        ' Yes switches to an increment of the running total on the previous card's
                        ' EFT system. Cancel aborts with an error without resetting the function
                        ' bar. No continues with a fresh token request, although objPrevCardDets
                        ' is still passed to the chip and PIN form. Example: earlier reservations
                        ' of 50 and 30 plus a new 20 send 100 to the terminal as the increment.
                        Select Case SafeShowMsgBox("Pre-Auth", "Increment PreAuth", 30, "Yes", "No", "Cancel", "", frmPopupBase.eButtonSelected.eButton3)
                            Case frmPopupBase.eButtonSelected.eButton1
                                eEftMode = enumChipPinMode.eIncrementPreAuth
                                dValue = dTotalValue
                                objSelectedType = objPrevCardDets.EftType

                            ' Cancel leaves the function bar page where it is and returns at once.
                            ' No device is contacted.
                            Case frmPopupBase.eButtonSelected.eButton3
                                objKeyBoardReturn.bResetFunctionBarPage = False
                                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Return objKeyBoardReturn

                        End Select

                    End If
                End If

                Dim objResponse As cGetDeviceDetailsResult

                ' An increment uses the previous card's EFT system in pre-auth mode. If no device
                ' record comes back, a bare device record holding only that EFT system is built so
                ' the terminal can still be driven.
                If eEftMode = enumChipPinMode.eIncrementPreAuth Then
                    '--------------------------------------------------------------------------------------
                    objResponse = GetDeviceDetails(objPrevCardDets.EftType, cEFTDevices.eEftMode.ePreAuth)
                    If objResponse Is Nothing Then
                        objResponse = New cGetDeviceDetailsResult
                        objResponse.m_objSelectedDevice = New EposDatabase.cEFTDeviceRec
                        objResponse.m_objSelectedDevice.m_eEftSystem = objPrevCardDets.EftType
                    End If
                    '--------------------------------------------------------------------------------------
                ElseIf objSelectedType = cEFTDevices.eEFTSystem.eNone Then
                    ' objSelectedType is only assigned in the increment case. When it still equals
                    ' eNone, the device is chosen from this terminal's own configuration.
                    objResponse = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)
                Else
                    ' A specific EFT system was selected, so its pre-auth device is looked up
                    ' directly.
                    objResponse = GetDeviceDetails(objSelectedType, cEFTDevices.eEftMode.ePreAuth)

                End If

                ' A missing device means nothing can be charged. objResult stays Nothing, and the
                ' check further down returns an error.
                If objResponse.m_objSelectedDevice Is Nothing = True Then
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    ' The "No EFT Devices Configured" message is suppressed when the device
                    ' selection was cancelled, so a deliberate cancel shows no text.
                    If objResponse.m_bCancel = False Then objKeyBoardReturn.szText = cUsrTxt.Txt("No EFT Devices Configured")

                Else

                    ' Runs the chip and PIN dialog for dValue in the chosen mode on the selected
                    ' device. This terminal's ECR, the business date and the location code are
                    ' passed for the transaction record.
                    Dim objBalanceDueResult As New frmChipAndPinProcess(gblOptions.szAppPath, _
                                                                         dValue, _
                                                                         False, _
                                                                         objTrans, _
                                                                         eEftMode, _
                                                                         0, Nothing, _
                                                                         objResponse.m_objSelectedDevice, _
                                                                         False, _
                                                                         gblOptions.cThisECR.EcrNo, _
                                                                         Nothing, _
                                                                         CurrencySymbol, _
                                                                         objPrevCardDets, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)

                    ' An auto-close timeout of 0 is set before the chip and PIN dialog is shown.
                    objBalanceDueResult.AutoCloseTimeOut = 0
                    objBalanceDueResult.ShowDialog(m_ObjBaseForm)
                    objResult = objBalanceDueResult.Result

                    ' The terminal was asked for the running total, so the earlier reservations
                    ' are subtracted to get this press's share. Example: the device returns 100
                    ' after 80 was already reserved, so the new line records 20.
                    If eEftMode = enumChipPinMode.eIncrementPreAuth Then
                        objResult.m_dValue -= dPreviousValue
                    End If

                    ' The result object is read before the form is disposed, so objResult stays
                    ' usable below.
                    objBalanceDueResult.Dispose()

                End If


                ' objResult is Nothing when no device was found. That case falls to the generic
                ' error at the end of this block.
                If objResult Is Nothing = False Then

                    ' A non-zero error code returns an error with no text, leaving the message to
                    ' whatever the chip and PIN process reported.
                    If objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                        ' A successful result still needs a token before the card line can be
                        ' stored. The masked card number, token and adjusted value go to the
                        ' transaction together with the EFT system that produced them.
                        If objResult.Token.Length > 0 Then
                            objTrans.AddCreditCardDetails(objJournal, CurrencySymbolFormatted, objCurrentClerk, _
                                                          objResult.MaskedCardNo, String.Empty, _
                                                          objResult.StartDate, objResult.CardExpiryDate, _
                                                          String.Empty, objResult.IssueNo, objResult.Token, _
                                                          objResult.m_dValue, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearform, objFlags.GetFlag(cCaptureCreditCardDetails.Flags.NoInitialValue), _
                                                           objResponse.m_objSelectedDevice.m_eEftSystem, objFlags.m_dPreAuthIncrement)
                        Else
                            ' The terminal reported success but returned an empty token, so no
                            ' card line is added.
                            objKeyBoardReturn.bResetFunctionBarPage = False
                            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objKeyBoardReturn.szText = cUsrTxt.Txt("No Token Returned")

                        End If

                    Else
                        ' The terminal returned an error code.
                        objKeyBoardReturn.bResetFunctionBarPage = False
                        objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                    End If

                Else
                    ' No device was available, so no chip and PIN result exists.
                    objKeyBoardReturn.bResetFunctionBarPage = False
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                End If

            Else
                ' The value prompt was cancelled, leaving dValue at -1.
                objKeyBoardReturn.bResetFunctionBarPage = False
                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

            End If

            '--------------------------------------------------------

        Else
            ' No card line exists yet, so the details form captures new details and adds them as a
            ' fresh line with EFT system eNone. With more than one existing line neither dialog is
            ' shown and the struct is returned as initialised.
            If colCCDets.Count = 0 Then
                Dim objEnterDetails As New frmCaptureCreditCardDetails()

                ' This capture dialog closes itself after the globally configured dialog timeout.
                objEnterDetails.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objEnterDetails.ShowDialog(m_ObjBaseForm)
                ' Only an OK result adds the card line. Any other close of the form returns an
                ' error below.
                If objEnterDetails.DialogResult = Windows.Forms.DialogResult.OK Then
                    objTrans.AddCreditCardDetails(objJournal, CurrencySymbolFormatted, objCurrentClerk, _
                                                      objEnterDetails.CardDetails.CardNumber, _
                                                      objEnterDetails.CardDetails.CardHolderName, _
                                                      objEnterDetails.CardDetails.StartDate, _
                                                      objEnterDetails.CardDetails.CardExpiryDate, _
                                                      objEnterDetails.CardDetails.CV2, _
                                                      objEnterDetails.CardDetails.IssueNo, _
                                                      objEnterDetails.CardDetails.Token, _
                                                      objEnterDetails.CardDetails.AuthVal, _
                                                      gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearform, objFlags.GetFlag(cCaptureCreditCardDetails.Flags.NoInitialValue), EposDatabase.cEFTDevices.eEFTSystem.eNone, objFlags.m_dPreAuthIncrement)

                Else
                    ' The capture form was cancelled or timed out, so nothing was added.
                    objKeyBoardReturn.bResetFunctionBarPage = False
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                End If
                ' The form is disposed after its details have been copied into the transaction.
                objEnterDetails.Dispose()
                objEnterDetails = Nothing

            ElseIf colCCDets.Count = 1 Then
                ' Exactly one card line exists. Its stored details are decoded from StringData1,
                ' edited in the form and written back in place.
                Dim objLineItem As cTransItem = colCCDets(0)
                Dim objCardDets As New cCreditCardDetails()
                ' DedcodeString rebuilds the card details object from the line's encoded string so
                ' the form can be pre-filled.
                objCardDets.DedcodeString(objLineItem.StringData1)

                Dim objEditCardDets As New frmCaptureCreditCardDetails()
                ' Init pre-fills the edit form with the decoded details.
                objEditCardDets.Init(objCardDets)
                objEditCardDets.ShowDialog(m_ObjBaseForm)
                If objEditCardDets.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The edited details are written back by re-encoding them into the same line's
                    ' StringData1. No new line is added.
                    objLineItem.StringData1 = objEditCardDets.CardDetails.EncodedString

                Else
                    ' Cancelling the edit leaves the existing line unchanged and returns an error.
                    objKeyBoardReturn.bResetFunctionBarPage = False
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                End If
                objEditCardDets.Dispose()
                objEditCardDets = Nothing


            End If

        End If

        ' Every branch ends here apart from the pre-auth cancel, which returns early.
        Return objKeyBoardReturn

    End Function


    '-------------------------------------------------------------------------------------------------------

    Private Function TrackSpendLimit_Function(ByRef objJournal As CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, _
                                            ByVal objRec As EposDatabase.cFunctionsRec, _
                                            ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                            ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                            ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT
        ' Both texts start empty so that a cancelled entry returns a struct with no message.
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty

        ' Flags from the function record are passed unchanged to AddTrackSpendLimit.
        Dim objFlags As New cTrackSpendLimit(objRec)

        ' A spend limit needs an open transaction to attach to.
        If objTrans Is Nothing = False Then

            ' Prompts for the maximum spend with two decimal places.
            Dim objEnterValue As New frmEntry(cUsrTxt.Txt("Enter Max Spend"), cMagCardConfig.eNumCardTypes.eNone, 7, False, False, String.Empty)
            objEnterValue.DecimalPlaces = 2
            objEnterValue.ShowDialog(m_ObjBaseForm)
            ' On OK the struct returned by AddTrackSpendLimit replaces this one wholesale. A
            ' cancelled prompt returns the initial empty struct, not an error.
            If objEnterValue.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim dSpendLimit As Decimal = objEnterValue.ReturnValue
                ' AddTrackSpendLimit receives the entered limit along with the journal, clerk and
                ' display objects.
                objKeyBoardReturn = AddTrackSpendLimit(objJournal, objTrans, dSpendLimit, objFlags, objCurrentClerk, _
                                                           objKeyEventArgs, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

            End If
            ' The entry form is disposed on both the OK and the cancel path.
            objEnterValue.Dispose()
            objEnterValue = Nothing

        Else
            ' With no transaction the function bar page is kept and the standard no-transaction
            ' message is shown.
            objKeyBoardReturn.bResetFunctionBarPage = False
            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyBoardReturn.szText = cUsrTxt.NoTransaction

        End If

        ' Returns either the struct from AddTrackSpendLimit, the initial empty struct, or the
        ' no-transaction error.
        Return objKeyBoardReturn

    End Function


    '-------------------------------------------------------------------------------------------------------

    Private Function PrintSpooler_Function(ByVal objRec As EposDatabase.cFunctionsRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT()
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty

        ' Shows the print spooler modally with an auto-close timeout of 0, then disposes it.
        Dim objPrintSpooler As New frmPrintSpooler()
        objPrintSpooler.AutoCloseTimeOut = 0
        objPrintSpooler.ShowDialog(m_ObjBaseForm)
        objPrintSpooler.Dispose()

        ' The struct is always returned as initialised, whatever happened in the spooler form.
        Return objKeyBoardReturn

    End Function

    '-------------------------------------------------------------------------------------------------------
    Private Sub SetTransToNULL(ByVal szAppPath As String, ByRef objTrans As EposDatabase.cTransaction, ByVal szFromProc As String)

        ' objTrans is ByRef, so setting it to Nothing clears the caller's own variable as well as
        ' this parameter.
        If objTrans Is Nothing = False Then
            ' The transaction's description and GUID are logged before the reference is dropped,
            ' because they cannot be read afterwards. szFromProc records which procedure asked for
            ' the clear.
            cLog.Log(szAppPath, cLog.eLogType.eDiagnosticData, "Set Trans NULL: " & objTrans.TrackDescription & " ID: " & objTrans.TransactionGUID & " Proc: " & szFromProc)
            ' Only the reference is cleared here. Nothing is saved or closed.
            objTrans = Nothing

        Else
            ' A call with an already cleared transaction is still logged, so repeated clears can
            ' be traced to their caller.
            cLog.Log(szAppPath, cLog.eLogType.eDiagnosticData, "Set Trans NULL Already NULL Proc: " & szFromProc)

        End If

    End Sub

    '-------------------------------------------------------------------------------------------------------
    Private Function EFTBillLodging_Function(ByRef objJournal As CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, _
                                            ByVal objRec As EposDatabase.cFunctionsRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                            ByVal bUnattended As Boolean, _
                                            ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                            ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                            ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                            ByVal szAppPath As String, _
                                            ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT()
        ' Both texts start empty so that error branches which set only iRetCode show no old
        ' message.
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty

        ' The bill lodging function is refused while the ILink server is listening, which this
        ' code reads as the PosLink Bill Manager running.
        Dim bBillManagerRunning As Boolean = False

        If m_objILinkServer Is Nothing = False Then
            If m_objILinkServer.ServerListening = True Then
                bBillManagerRunning = True
            End If
        End If

        ' An early return here means nothing has been added to the transaction yet.
        If bBillManagerRunning = True Then
            objKeyBoardReturn.szText = cUsrTxt.Txt("Function Not Allowed With PosLink Bill Manager")
            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyBoardReturn.bResetFunctionBarPage = False
            Return objKeyBoardReturn
        End If


        ' The remaining checks need an open transaction holding items, and the transaction must
        ' not be a training transaction.
        If objTrans Is Nothing = False Then
            ' PluCount(False, True) is read as a Boolean. A false result means there are no
            ' qualifying items to lodge.
            If objTrans.PluCount(False, True) Then

                ' Training transactions are refused before any lodging state is created.
                If objTrans.TrainingTrack = False Then

                    ' The function record's flags supply the EFT bill system, the media number,
                    ' the server IP and the slip options.
                    Dim objFlags As New cEFTBillLodging(objRec)

                    ' Starts at 0 and is filled from the keypad or, failing that, from the
                    ' transaction total.
                    Dim dTotalToPay As Double = 0D
                    Dim objEFTMedia As EposDatabase.cMediaRec = Nothing

                    Dim objMediaFinder As New EposDatabase.cMedia
                    Dim bHaveTakenSubTotal As Boolean = False
                    Dim eBillType As cBillLodgeProcess.eType = cBillLodgeProcess.eType.eNone

                    ' Only Verifone is mapped to a bill lodging type. Every other system leaves
                    ' eBillType as eNone.
                    Select Case objFlags.m_eEFTSystem

                        Case FunctionFlags.cEFTBillLodging.eEFTBillSystem.Verifone
                            eBillType = cBillLodgeProcess.eType.eVerifone

                        Case Else


                    End Select

                    ' A media number of 0 or less means no EFT media is passed to Start. A
                    ' positive number must exist in the media cache, or the call fails before any
                    ' subtotal is taken.
                    If objFlags.m_lMediaNo > 0 Then
                        objEFTMedia = objMediaFinder.FindCache(objFlags.m_lMediaNo)
                        ' The configured media number is not in the cache, so the call stops
                        ' before any subtotal is taken.
                        If objEFTMedia Is Nothing Then
                            objKeyBoardReturn.bResetFunctionBarPage = False
                            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objKeyBoardReturn.szText = EposDatabase.cUsrTxt.Txt("Invalid EFT Bill Lodging Media")
                            Return objKeyBoardReturn

                        End If

                    End If

                    ' The bill lodging process is created and initialised once with this ECR's
                    ' bill manager media, timeout and retry settings. Later calls reuse it, so a
                    ' later change to eBillType is only passed to Start, not to Init.
                    If m_objBillLodege Is Nothing = True Then
                        m_objBillLodege = New cBillLodgeProcess()
                        m_objBillLodege.Init(gblOptions.szAppPath, _
                                    eBillType, _
                                   gblOptions.cThisECR.BillManagerCashMediaNo, _
                                   gblOptions.cThisECR.BillManagerEFTMediaNo, _
                                   gblOptions.cThisECR.BillManagerTimeout, cGlobalOptions.GetOption.LocationCode, InterNetOK, Me, gblOptions.cThisECR.BillManagerRetrys)

                    End If

                    ' A subtotal is taken if the sale has none. bHaveTakenSubTotal records this so
                    ' that every failure path below can remove the subtotal lines again.
                    If objTrans.DoneSubTotal = False Then
                        PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True)

                        ' This flag tells the failure paths below that this call, not an earlier
                        ' one, added the subtotal lines.
                        bHaveTakenSubTotal = True

                    End If

                    ' A value typed on the keypad overrides the full amount due. It is negated for
                    ' a refund, so 25 typed on a refund lodges -25.
                    If m_ObjKeyPad Is Nothing = False Then

                        dTotalToPay = KeyPadValue()
                        ' Zero is not negated, so an empty keypad still falls through to the
                        ' transaction total below.
                        If dTotalToPay.Equals(0D) = False AndAlso objTrans.RefundFlags.IsRefund = True Then
                            dTotalToPay = dTotalToPay * -1
                        End If

                    End If

                    ' No keypad amount, or a zero one, means the whole TotalToPay is lodged.
                    If dTotalToPay = 0D Then
                        dTotalToPay = objTrans.TotalToPay
                    End If


                    ' Slip printing defaults to off, with printer number -1 when no copy is made.
                    Dim bPrintSlip As Boolean = False
                    Dim bCopySlip As Boolean = False
                    Dim iPrinterNo As Integer = -1

                    ' Slip options apply only when this ECR has a receipt printer (number above
                    ' 0). Otherwise both stay False.
                    If gblOptions.cThisECR.ReceiptPrinter > 0 Then

                        If objFlags.GetFlag(cEFTBillLodging.Flags.PrintSlip) = True Then
                            bPrintSlip = True
                        End If

                        ' Copying the slip also sends the receipt printer's number to Start.
                        ' Otherwise -1 is passed.
                        If objFlags.GetFlag(cEFTBillLodging.Flags.CopySlipToReceiptPrinter) Then
                            bCopySlip = True
                            iPrinterNo = gblOptions.cThisECR.ReceiptPrinter

                        End If

                    End If

                    ' Start hands the transaction, amount, media, slip options, business date and
                    ' global subtotal flag to the bill lodging process. Its result decides between
                    ' the error path and storing the sale.
                    Dim objResult As cBillLodgeProcess.cStartResult = m_objBillLodege.Start(objTrans, objFlags.m_szServerIP, objEFTMedia, objCurrentClerk, dTotalToPay, gblOptions.cThisECR, bPrintSlip, eBillType, bCopySlip, iPrinterNo, gblOptions.cThisECR.BusinessDate, True, gblOptions.cThisECR.SendSalesToTerminal, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SubTotalWithBillLodging), cGlobalOptions.GetOption.LocationCode, InterNetOK)

                    ' Start failed, so its error text is appended to the message and any subtotal
                    ' added by this call is removed.
                    If objResult.m_bResult = False Then
                        objKeyBoardReturn.bResetFunctionBarPage = False
                        objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objKeyBoardReturn.szText = cUsrTxt.Txt("Cannot Start Bill Lodging Process") & " " & objResult.m_szErrorText

                        ' Only a subtotal added by this call is removed on failure.
                        If bHaveTakenSubTotal = True Then
                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.Errors, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                        End If
                    Else

                        ' When the global flag is set, the kitchen print preview runs first, and
                        ' its return struct becomes this function's result.
                        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DoKitchenPrintBeforeTenderEdit) = True Then
                            objKeyBoardReturn = ShowKPPreview(objTrans, objCurrentClerk)
                        End If

                        ' The store runs only while the return code is still ResultOk. A kitchen
                        ' print preview that returns anything else leaves the sale unstored,
                        ' aborts the lodging and removes a subtotal added by this call.
                        If objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultOk Then
                            ' Stores the sale with the running bill lodging process attached. The
                            ' store result decides whether the transaction is closed or the EFT
                            ' lodging is aborted.
                            Dim objTrack As New cTracking()

                            Dim objRes As cTracking.cStoreTrackResult = objTrack.StoreTrack(objJournal, objTrans, -1, True, True, True, False, False, False, True, False, True, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, _
                                                                                            gblOptions.cThisECR, m_objPosError, "EFTBillLodging_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                            ' The tracking object is disconnected straight after the store, before
                            ' its result is examined.
                            objTrack.Disconnect()

                            ' Once stored, the caller's transaction reference is cleared through
                            ' SetTransToNULL and the clerk logon state is processed. objTrans is
                            ' therefore Nothing when LogonLogoff receives it.
                            If objRes.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                '-------------------------------------------------------------------------
                                SetTransToNULL(szAppPath, objTrans, "EFTBillLodging_Function")

                                ' LogonLogoff runs after the store, with the ECR and the clerk and
                                ' display objects.
                                LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eTraining, False, False, True, _
                                           False, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, _
                                          objCCTVDevice, objCurrentClerk, objTrans, "EFTBillLodging_Function", objThisEcr, False)
                                '-------------------------------------------------------------------------
                            Else
                                ' The store failed, so the lodging started on the device is
                                ' aborted by transaction GUID, the subtotal added by this call is
                                ' removed, and the store error is reported.
                                m_objBillLodege.AbortEFT(objTrans.TransactionGUID)
                                If bHaveTakenSubTotal = True Then
                                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.Errors, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                End If
                                objKeyBoardReturn.bResetFunctionBarPage = False
                                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objKeyBoardReturn.szText = cUsrTxt.Txt("Failed To Store Transaction") & " " & objRes.m_szError
                            End If

                        Else
                            ' The kitchen preview did not return ResultOk. The lodging is aborted
                            ' and any added subtotal is removed, while the preview's own return
                            ' struct is left as the result.
                            m_objBillLodege.AbortEFT(objTrans.TransactionGUID)
                            If bHaveTakenSubTotal = True Then
                                objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.Errors, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                            End If
                        End If

                    End If

                Else
                    ' Training mode is refused. Unlike the other errors, the function bar page
                    ' reset flag is not changed here.
                    objKeyBoardReturn.szText = cUsrTxt.NotAllowedInTrainingMode
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If

            Else
                ' No qualifying items are on the sale, so there is nothing to lodge.
                objKeyBoardReturn.szText = cUsrTxt.Txt("No Items Sold")
                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else
            ' With no transaction the function bar page is kept and the standard no-transaction
            ' message is shown.
            objKeyBoardReturn.bResetFunctionBarPage = False
            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyBoardReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objKeyBoardReturn

    End Function


    '-------------------------------------------------------------------------------------------------------
    Private Function ChangeQuickServicelayout_Function(ByRef objJournal As CustomControl.CustomJournal, _
                                        ByRef objTrans As EposDatabase.cTransaction, _
                                        ByVal objRec As EposDatabase.cFunctionsRec, _
                                        ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                        ByRef objRearform As CustomControl.frmRearScreen, _
                                        ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                        ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                        ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                        ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        '-------------------------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT
        ' Both texts start empty so that a successful layout change returns no message.
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty
        ' A layout change needs an open transaction, because the journal is cleared and the
        ' keyboards are rebuilt against it.
        If objTrans Is Nothing = False Then
            Dim bDoneEditCondiment As Boolean = False
            ' A non-empty MainPluKey means a condiment entry is active for an item.
            If objTrans.ActiveCondiment.MainPluKey.Length > 0 Then

                ' The active condiment's main item is looked up on the transaction by its key.
                Dim objPLU As EposDatabase.cTransItem = objTrans.FindItem(objTrans.ActiveCondiment.MainPluKey)
                If objPLU Is Nothing = False Then
                    ' When the main item is still on the sale, this press opens the condiment
                    ' editor for it instead of changing the layout. The error at the end of the
                    ' outer If then reports that the layout was not changed.
                    EditCondiemnt(objJournal, objTrans, objPLU, objCurrentClerk, objThisEcr)
                    bDoneEditCondiment = True
                Else
                    ' The main item is gone. The error text is only set while the engine is in
                    ' condiment mode, and the layout change below still runs because
                    ' bDoneEditCondiment stays False.
                    If CurrentMode = EngineEnums.eMode.eCondmentMode Then
                        objKeyBoardReturn.bResetFunctionBarPage = False
                        objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objKeyBoardReturn.szText = cUsrTxt.Txt("Not Allowed During Condiment Mode")
                    End If
                End If

            End If
            ' The layout is only changed when no condiment edit happened on this press.
            If bDoneEditCondiment = False Then
                ' This block runs only when the ECR is in quick service mode.
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eQuickService Then
                    Dim objFlags As New cChangeQuickServiceKeyboards(objRec)

                    ' Permanent changes go both to the stored terminal record and to the in-memory
                    ' ECR. Non-permanent ones only override the in-memory quick service keyboards.
                    If objFlags.GetFlag(cChangeQuickServiceKeyboards.Flags.Permanent) = True Then
                        ' The terminal configuration is searched, and the ECR record is loaded
                        ' only if Find succeeds. The config is closed before SaveEcrRec is called.
                        Dim objTermConfig As New cTerminalConfig()
                        Dim objECR As cECRRec = Nothing
                        ' objECR stays Nothing when Find fails, and the If below then skips the
                        ' save entirely.
                        If objTermConfig.Find(String.Empty, True) = True Then
                            objTermConfig.LoadEcrRec(gblOptions.szAppPath, objECR)
                        End If
                        objTermConfig.Close()
                        ' Each keyboard number is applied only if it is above 0, so a flag of 0
                        ' keeps the current top or bottom keyboard.
                        If objECR Is Nothing = False Then
                            ' The stored record and gblOptions.cThisECR are updated together so
                            ' the running terminal matches what is saved.
                            If objFlags.m_lTopKeyboard > 0 Then
                                objECR.QuickServiceTopKeyboard = objFlags.m_lTopKeyboard
                                gblOptions.cThisECR.QuickServiceTopKeyboard = objFlags.m_lTopKeyboard
                            End If
                            If objFlags.m_lBottomKeyboard > 0 Then
                                objECR.QuickServiceBottomKeyboard = objFlags.m_lBottomKeyboard
                                gblOptions.cThisECR.QuickServiceBottomKeyboard = objFlags.m_lBottomKeyboard
                            End If
                            ' Saves the updated ECR record back through the terminal
                            ' configuration.
                            objTermConfig.SaveEcrRec(objECR)
                            objTermConfig = Nothing
                        End If

                    Else
                        ' Both keyboard numbers from the flags are passed to the override as they
                        ' are, including any that are 0.
                        gblOptions.cThisECR.OverrideQuickService(objFlags.m_lTopKeyboard, objFlags.m_lBottomKeyboard)
                    End If

                    '---------------------------------------------------------------------------
                    objTrans.ClearJournalForSale(objJournal, CurrencySymbol, objCurrentClerk, gblOptions.cThisECR, objCCTVDevice, objSalesBroadcast, objRearform)

                    ' The journal is cleared first, then the quick service keyboard and the main
                    ' keyboard are rebuilt. The main keyboard is built from the bottom keyboard
                    ' the ECR now holds.
                    SafeInitQuickServiceKeyboard()
                    SafeInitMainKeyboard(gblOptions.cThisECR.QuickServiceBottomKeyboard, True, False, False, objTrans, 1)

                Else
                    objKeyBoardReturn.bResetFunctionBarPage = False
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objKeyBoardReturn.szText = cUsrTxt.Txt("Not Allowed In QuickService Mode")
                End If
            Else
                ' Reached only after the condiment editor ran, to tell the clerk that the layout
                ' itself was not changed.
                objKeyBoardReturn.bResetFunctionBarPage = False
                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyBoardReturn.szText = cUsrTxt.Txt("Change Layout Not Allowed During Condiment Mode")
            End If
        Else
            ' With no transaction the function bar page is kept and the standard no-transaction
            ' message is shown.
            objKeyBoardReturn.bResetFunctionBarPage = False
            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyBoardReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objKeyBoardReturn

    End Function

    '-------------------------------------------------------------------------------------------------------
    Private Function ChangeDefaultKeyboard_Function(ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        '-----------------------------------------------------------------------------------------
        Dim objKeyBoardReturn As New KEYRETURN_STRUCT()
        ' Both texts start empty so that a successful keyboard change returns no message.
        objKeyBoardReturn.szText = String.Empty
        objKeyBoardReturn.szJournalText = String.Empty

        ' The checks run in order: an open transaction, no active condiment, a non-quick-service
        ' ECR, then a positive keyboard number in the flags. The first one that fails sets the
        ' error.
        If objTrans Is Nothing = False Then
            ' An empty MainPluKey means no condiment entry is active.
            If objTrans.ActiveCondiment.MainPluKey = String.Empty Then
                ' Quick service terminals change layout through the quick service handler above,
                ' so this handler refuses them.
                If gblOptions.cThisECR.PosMode <> EposDatabase.cECRRec.eNumPosMode.eQuickService Then
                    Dim objFlags As New cChangeDefaultKeyboard(objRec)
                    ' A keyboard number of 0 or less in the function key is an error, not a reset.
                    If objFlags.m_lKeyboard > 0 Then
                        ' Perm also writes the level to the stored ECR record. The in-memory level
                        ' is set first so it changes even if Find fails and nothing is saved.
                        If objFlags.GetFlag(cChangeDefaultKeyboard.Flags.Perm) = True Then
                            ' The in-memory default level is updated before the stored record.
                            gblOptions.cThisECR.DefaultKeyboardLevel = objFlags.m_lKeyboard
                            ' The ECR record is loaded only if Find succeeds, and the config is
                            ' closed before SaveEcrRec is called.
                            Dim objTermConfig As New cTerminalConfig()
                            Dim objECR As cECRRec = Nothing
                            If objTermConfig.Find(String.Empty, True) = True Then
                                objTermConfig.LoadEcrRec(gblOptions.szAppPath, objECR)
                            End If
                            objTermConfig.Close()
                            If objECR Is Nothing = False Then
                                objECR.DefaultKeyboardLevel = objFlags.m_lKeyboard
                                objTermConfig.SaveEcrRec(objECR)
                                objTermConfig = Nothing
                            End If
                        End If
                        ' The override is applied in both the permanent and the temporary case.
                        gblOptions.cThisECR.OverrideDefaultKeyboardLevel(objFlags.m_lKeyboard)

                        ' The main keyboard is rebuilt from DefaultKeyboardLevel as read after the
                        ' override.
                        SafeInitMainKeyboard(gblOptions.cThisECR.DefaultKeyboardLevel, True, False, False, objTrans, 1)

                    Else
                        ' The function key carries no keyboard number above 0.
                        objKeyBoardReturn.bResetFunctionBarPage = False
                        objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objKeyBoardReturn.szText = cUsrTxt.Txt("No Keyboard In Function Key")
                    End If
                Else
                    ' Quick service ECRs are refused here.
                    objKeyBoardReturn.bResetFunctionBarPage = False
                    objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objKeyBoardReturn.szText = cUsrTxt.Txt("Not Allowed In QuickService Mode")
                End If
            Else
                ' A condiment entry is active, so the default keyboard cannot be changed.
                objKeyBoardReturn.bResetFunctionBarPage = False
                objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyBoardReturn.szText = cUsrTxt.Txt("Not Allowed During Condiment Mode")
            End If
        Else
            ' With no transaction the function bar page is kept and the standard no-transaction
            ' message is shown.
            objKeyBoardReturn.bResetFunctionBarPage = False
            objKeyBoardReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyBoardReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objKeyBoardReturn

    End Function

End Class
