' Routes button presses on the card payment popup to whichever terminal connection is active, with
' one handler per terminal type. Each handler casts the button's first item data to an
' eEnumButtonAction and, where needed, uses the button number to pick the choice. The handlers
' share the form's per-terminal request or session objects and m_objResult, which carries the
' outcome back to the caller. Closing paths set m_objResult first, then call CloseThreads, then
' CloseForm(DialogResult.OK), so the dialog result is OK even on failure and the real outcome is
' read from m_objResult. AbortPayScenceTransaction opens a second socket to the terminal to send a
' cancel record.
#Region " Imports "

Imports EposDatabase
Imports EposComms

Imports PosLink.cAdyenRequests

#End Region

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase


    ''' <summary>
    ''' Handles buttons for the m_objPaySenseConnectRequest connection; iButton is the button number
    ''' and objItemData1 carries the button's action.
    ''' </summary>
    Private Sub HandleOnPSConnectButton(ByVal iButton As Integer, ByVal objItemData1 As Object, ByVal objItemData2 As Object)
        Dim eButtonAction As eEnumButtonAction
        If objItemData1 IsNot Nothing Then
            ' A value that cannot be converted to the enum falls back to eStandard, which no case
            ' here handles, so the press is ignored. When objItemData1 is Nothing the variable
            ' keeps the enum's default value.
            Try : eButtonAction = objItemData1 : Catch ex As Exception : eButtonAction = eEnumButtonAction.eStandard : End Try
        End If
        Select Case eButtonAction
            Case eEnumButtonAction.eAbortTransaction
                If m_objPaySenseConnectRequest IsNot Nothing Then
                    SafeClearOciusButtons()
                    ' The cancel result is checked only for an error, which is shown on the label;
                    ' the form stays open either way.
                    Dim objCancelResult As cPaymentSenseRequests.cCancelTransactionResult = m_objPaySenseConnectRequest.CancelTransaction()
                    If objCancelResult.m_bError Then SafeUpdateLabel("Cancel Error", objCancelResult.m_szError)
                End If
            Case eEnumButtonAction.eUserMessageOK
                If m_objPaySenseConnectRequest IsNot Nothing Then
                    SafeClearOciusButtons()
                    m_objPaySenseConnectRequest.UserMessageOK()
                End If
            Case eEnumButtonAction.eCheckFailed
                Select Case iButton
                    Case 1  'Accept usr input
                        ' Button 1 accepts the transaction as though the terminal had approved it:
                        ' the full m_dAmountToProcess is recorded as the authorised value, with no
                        ' error code, and a journal line notes that it was accepted.
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                        m_objResult.m_dAuthedValue = m_dAmountToProcess
                        m_objResult.LogJournalMessage = "TimeOut Value Accepted"
                        CloseThreads()
                        CloseForm(DialogResult.OK)

                    Case 2  'Cancel Error
                        ' Button 2 records an error and closes, so the caller sees a failed
                        ' payment even though the dialog result is OK.
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        CloseThreads()
                        CloseForm(DialogResult.OK)

                    Case 3  'Do Query
                        If m_objPaySenseConnectRequest IsNot Nothing Then
                            ' Button 3 asks the terminal for the transaction again. Only a result
                            ' without an error is passed on to HandlePSConnectResult; on error
                            ' nothing changes on the form and the buttons stay as they were.
                            Dim objQueryResult As cPaymentSenseRequests.cDoTransactionResult = m_objPaySenseConnectRequest.DuplicateTransaction()
                            If objQueryResult.m_bError = False Then HandlePSConnectResult(objQueryResult)
                        End If
                End Select
            Case eEnumButtonAction.eConfirmSignature
                If m_objPaySenseConnectRequest IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Did Sign
                            ' The signature answer is passed to the request object as True for
                            ' button 1 and False for button 2; any other button number sends
                            ' nothing, although the buttons have already been cleared.
                            m_objPaySenseConnectRequest.ConfirmSignature(True)
                        Case 2  'Didn't Sign
                            m_objPaySenseConnectRequest.ConfirmSignature(False)
                    End Select
                End If
            Case eEnumButtonAction.eOKButton
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            ' eCancel and eRebootButton take no action for this terminal type.
            Case eEnumButtonAction.eCancel
            Case eEnumButtonAction.eRebootButton
        End Select
    End Sub

    ''' <summary>
    ''' Handles buttons for the m_objVerifonePoint connection. A second object,
    ''' m_objVerifonePointSecond, receives cancel requests and has its polling stopped.
    ''' </summary>
    Private Sub HandleOnVerifonePointButton(ByVal iButton As Integer, ByVal objItemData1 As Object, ByVal objItemData2 As Object)
        Dim eButtonAction As eEnumButtonAction
        If objItemData1 IsNot Nothing Then
            Try : eButtonAction = objItemData1 : Catch ex As Exception : eButtonAction = eEnumButtonAction.eStandard : End Try
        End If
        Select Case eButtonAction
            Case eEnumButtonAction.eAbortTransaction
                If m_objVerifonePoint IsNot Nothing Then
                    ' Abort goes to the main connection, while eCancelTransaction goes to the
                    ' second object.
                    m_objVerifonePoint.CancelTransaction()
                End If
            Case eEnumButtonAction.eCancelTransaction
                If m_objVerifonePointSecond IsNot Nothing Then
                    m_objVerifonePointSecond.CancelTransaction()

                Else
                    ' Without a second object the form closes directly; unlike eCancel, this path
                    ' leaves m_objResult.m_eErrorCode unchanged.
                    CloseThreads()
                    CloseForm(DialogResult.OK)
                End If
            Case eEnumButtonAction.ePrintCustomerReceipt
                ' The stage data holds the receipt for the stage the terminal is waiting on. When
                ' it is Nothing the buttons stay on screen and nothing prints.
                Dim objStageData As cVerifonePoint.StageEventArgs = m_objVerifonePoint.GetStageData()
                If objStageData IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Print customer receipt
                            PrintVerifonePointReceipt(objStageData.m_objReceipt, "Printing Customer Receipt")
                        Case 2  'Dont
                    End Select
                End If
                ' ProgressNextStage runs whatever the button or stage data, so the terminal moves
                ' on whether or not the customer receipt was printed.
                m_objVerifonePoint.ProgressNextStage()
            Case eEnumButtonAction.ePrintMerchantReceipt
                Dim objStageData As cVerifonePoint.StageEventArgs = m_objVerifonePoint.GetStageData()
                If objStageData IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Print Merchant Receipt
                            PrintVerifonePointReceipt(objStageData.m_objReceipt, "Printing Merchant Receipt")
                        Case 2  'Dont
                    End Select
                End If
                ' As with the customer receipt, the terminal is advanced even when printing was
                ' declined.
                m_objVerifonePoint.ProgressNextStage()
            Case eEnumButtonAction.eCallAuthCentre
                If m_objVerifonePoint IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Auth transaction
                            Dim szAuthCode As String = String.Empty
                            ' An on-screen keyboard collects the auth code, limited to 9
                            ' characters and kept above other windows because it is shown modally
                            ' from this popup.
                            Dim objKeyboard As frmAlphaEntry = New frmAlphaEntry("Enter Auth Code", cMagCardConfig.eNumCardTypes.eSwipe, eKeyBoardTextType.eUpperAlpha, False, False, True, False)
                            With objKeyboard
                                .TopMost = True
                                .MaxEntryLength = 9
                                .BringToFront()
                                .ShowDialog()
                                If .DialogResult = Windows.Forms.DialogResult.OK Then
                                    ' ReturnString is read before Dispose so the entered code
                                    ' survives disposal of the keyboard form.
                                    szAuthCode = .ReturnString
                                Else
                                    szAuthCode = String.Empty
                                End If
                                .Dispose()
                                objKeyboard = Nothing
                            End With

                            ' An empty code, whether typed empty or from a cancelled keyboard,
                            ' skips authorisation and only advances the stage, just like button 2.
                            If szAuthCode.Length > 0 Then
                                m_objVerifonePoint.DoTransactionAuth(szAuthCode)
                            Else
                                m_objVerifonePoint.ProgressNextStage()
                            End If
                        Case 2  'Cancel
                            m_objVerifonePoint.ProgressNextStage()
                    End Select
                End If
            Case eEnumButtonAction.eForceTransaction
                If m_objVerifonePoint IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Force transaction
                            ' Button 1 forces the transaction; button 2 declines and simply lets
                            ' the terminal move to its next stage.
                            m_objVerifonePoint.ForceTransaction()
                        Case 2  'Cancel
                            m_objVerifonePoint.ProgressNextStage()
                    End Select
                End If
            Case eEnumButtonAction.eConfirmSignature
                If m_objVerifonePoint IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1
                            ' Button 1 accepts the signature and advances. Button 2 reverses the
                            ' transaction, then stops the second object's polling if it exists.
                            m_objVerifonePoint.ProgressNextStage()
                        Case 2
                            m_objVerifonePoint.ReverseTransaction()
                            If m_objVerifonePointSecond IsNot Nothing Then m_objVerifonePointSecond.Polling = False
                    End Select
                End If
            Case eEnumButtonAction.eOKButton
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            ' eOKButton and eCancel end the same way: an error is recorded and the form closes
            ' with OK.
            Case eEnumButtonAction.eCancel
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            ' These actions are accepted but do nothing for this terminal type.
            Case eEnumButtonAction.eRebootButton, eEnumButtonAction.eDuplicateTransacrion
        End Select
    End Sub

    ''' <summary>
    ''' Prints a Verifone Point receipt on this till's receipt printer, saying so on the form.
    ''' </summary>
    Private Sub PrintVerifonePointReceipt(ByVal objReceipt As cEFTReceipt, ByVal szMessage As String)
        ' The message is shown before the Nothing check, so the label changes even when no receipt
        ' exists.
        SafeUpdateLabel("Verifone Point", cUsrTxt.Txt(szMessage))
        If objReceipt Is Nothing Then Exit Sub
        Dim objDoc As New cPrintDocument
        ' Printing happens only when a print document could be built for this till's configured
        ' receipt printer.
        If objDoc.CreateVerifoneReceipt(objReceipt, gblOptions.cThisECR.ReceiptPrinter) Then
            objDoc.Print(m_szAppPath, gblOptions.cThisECR)
        End If
    End Sub

    ''' <summary>
    ''' Handles buttons for the m_objGlobalPaySession connection, where every action either cancels
    ''' through the session or closes the form with an error.
    ''' </summary>
    Private Sub HandleOnGlobalPayButton(ByVal iButton As Integer, ByVal objItemData1 As Object, ByVal objItemData2 As Object)
        Dim eButtonAction As eEnumButtonAction
        If objItemData1 IsNot Nothing Then
            Try : eButtonAction = objItemData1 : Catch ex As Exception : eButtonAction = eEnumButtonAction.eStandard : End Try
        End If
        Select Case eButtonAction
            Case eEnumButtonAction.eOKButton
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            Case eEnumButtonAction.eCancel
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            Case eEnumButtonAction.eCancelTransaction
                If m_objGlobalPaySession IsNot Nothing Then
                    ' eCancelTransaction and eAbortTransaction behave the same: with a live
                    ' session the cancel goes to the terminal and the form stays open; with no
                    ' session the form closes with an error.
                    m_objGlobalPaySession.CancelTransaction()
                Else
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    CloseThreads()
                    CloseForm(DialogResult.OK)
                End If
            Case eEnumButtonAction.eAbortTransaction
                If m_objGlobalPaySession IsNot Nothing Then
                    m_objGlobalPaySession.CancelTransaction()
                Else
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    CloseThreads()
                    CloseForm(DialogResult.OK)
                End If
            ' These actions are accepted but do nothing for this terminal type.
            Case eEnumButtonAction.eRebootButton, eEnumButtonAction.eConfirmSignature, eEnumButtonAction.eDuplicateTransacrion
        End Select
    End Sub

    ''' <summary>
    ''' Handles buttons for the m_objAdyenRequest connection, using the stored response
    ''' m_AdyenObjResp for receipt choices.
    ''' </summary>
    Private Sub HandleOnAdyenButton(ByVal iButton As Integer, ByVal objItemData1 As Object, ByVal objItemData2 As Object)
        Dim eButtonAction As eEnumButtonAction
        If objItemData1 IsNot Nothing Then
            Try : eButtonAction = objItemData1 : Catch ex As Exception : eButtonAction = eEnumButtonAction.eStandard : End Try
        End If
        Select Case eButtonAction
            Case eEnumButtonAction.eAbortTransaction
                If m_objAdyenRequest IsNot Nothing Then
                    ' Abort cancels only when a request exists; with none the press does nothing.
                    ' eCancelTransaction instead closes the form in that case.
                    m_objAdyenRequest.CancelTransaction()
                End If
            Case eEnumButtonAction.eCancelTransaction
                If m_objAdyenRequest IsNot Nothing Then
                    m_objAdyenRequest.CancelTransaction()
                Else
                    CloseThreads()
                    CloseForm(DialogResult.OK)
                End If
            Case eEnumButtonAction.ePrintCustomerReceipt
                If m_AdyenObjResp IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Print customer receipt
                            ' Both choices call PrintAdyenConnectData with the same response and
                            ' stage; only the last argument differs, eCustomer when printing and
                            ' enon when declining.
                            PrintAdyenConnectData(m_AdyenObjResp, enumReceiptType.eTransactionResult, enumReceiptType.eCustomer)
                        Case 2  'Dont
                            PrintAdyenConnectData(m_AdyenObjResp, enumReceiptType.eTransactionResult, enumReceiptType.enon)
                    End Select
                End If
            Case eEnumButtonAction.ePrintMerchantReceipt
                If m_AdyenObjResp IsNot Nothing Then
                    SafeClearOciusButtons()
                    Select Case iButton
                        Case 1  'Print Merchant Receipt
                            ' For the merchant receipt the second argument is eCustomer instead of
                            ' eTransactionResult, and again only the last argument reflects the
                            ' button pressed.
                            PrintAdyenConnectData(m_AdyenObjResp, enumReceiptType.eCustomer, enumReceiptType.eMerchant)
                        Case 2  'Dont
                            PrintAdyenConnectData(m_AdyenObjResp, enumReceiptType.eCustomer, enumReceiptType.enon)
                    End Select
                End If
            Case eEnumButtonAction.eOKButton
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            Case eEnumButtonAction.eCancel
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                CloseThreads()
                CloseForm(DialogResult.OK)
            ' These actions are accepted but do nothing for this terminal type.
            Case eEnumButtonAction.eRebootButton, eEnumButtonAction.eConfirmSignature, eEnumButtonAction.eDuplicateTransacrion
        End Select
    End Sub

    ''' <summary>
    ''' Handles buttons for the m_objPayScenceSocket connection, where the terminal's own questions
    ''' arrive as eStandard buttons.
    ''' </summary>
    Private Sub HandleOnPayScenceButton(ByVal iButton As Integer, ByVal objItemData1 As Object, ByVal objItemData2 As Object)
        Dim eButtonAction As eEnumButtonAction
        If objItemData1 IsNot Nothing Then
            Try : eButtonAction = objItemData1 : Catch ex As Exception : eButtonAction = eEnumButtonAction.eStandard : End Try
        End If

        Select Case eButtonAction
            Case eEnumButtonAction.eAbortTransaction
                ' Abort runs the cancel exchange on a separate socket instead of the open one.
                AbortPayScenceTransaction()
            Case eEnumButtonAction.eOKButton
                ' m_bCancelPressed is set before the threads stop and the form closes, and it is
                ' also set by eCancel.
                m_bCancelPressed = True
                cLog.Log(m_szAppPath, m_eLogID, "HandleOnPayScenceButton - eOKButton")
                CloseThreads()
                CloseForm(DialogResult.OK)
            Case eEnumButtonAction.eCancel
                ' eCancel only raises the flag and leaves the form open.
                m_bCancelPressed = True

            Case eEnumButtonAction.eRebootButton
            Case eEnumButtonAction.eStandard

                If m_objPayScenceSocket IsNot Nothing Then
                    'A button has been pressed
                    Dim objQuestion As cGetPayScenceResult.cQuestionMsg.cQuestion = CType(objItemData2, cGetPayScenceResult.cQuestionMsg.cQuestion)
                    m_objPayScenceSocket.Send(objQuestion.m_szItemData & vbLf)
                    SafeClearOciusButtons()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Cancels the current transaction by connecting to the terminal again, sending a cancel record
    ''' that names the current terminal and transaction, and replying to the terminal's answers. The
    ''' socket is closed at the end on every path.
    ''' </summary>
    Private Sub AbortPayScenceTransaction()
        'Need to connect to it again in order to abort the transaction 
        Dim objPayScenceSocket As cSocket = New cSocket
        Dim objCancelResult As cGetPayScenceResult
        ' Each socket operation on this connection gives up after 10 seconds.
        objPayScenceSocket.TimeOutSeconds = 10

        If objPayScenceSocket.Connect(m_objDevice.IPAddressLocalIfNone, PAYSCENCE_PORT) Then
            'We are now connected for a second time and can send our data
            Dim m_objPayScenseRecord As cPayScenseRecord = New cPayScenseRecord
            m_objPayScenseRecord.ReportType = cPayScenseRecord.eNumReportType.eCancelTransaction
            m_objPayScenseRecord.TerminalID = Me.m_objPayScenseRecord.TerminalID
            m_objPayScenseRecord.TransRef = Me.m_objPayScenseRecord.TransRef
            objCancelResult = New cGetPayScenceResult
            Dim szLineFeed As String = Microsoft.VisualBasic.vbLf
            Dim szCancelReply As String = Chr(6) & szLineFeed
            Dim objReadResult As cSocket.cReadResult
            Dim szEndSequence As String = szLineFeed
            Dim iEndSequence As Integer = 0
            ' The current prompt is saved before the label is overwritten with "Cancelling
            ' Transaction", so it can be put back later.
            Dim szLastPrompt As String = Prompt

            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Cancelling Transaction"))
            SafeClearOciusButtons()

            If objPayScenceSocket.Send(m_objPayScenseRecord.SendString()) = True Then
                'We have made contact
                'Gather our first 20 bytes back
                objReadResult = objPayScenceSocket.Read(20, 10, ",")

                ' The reply is sent only when the first read reports no error. On a read error the
                ' socket is just closed and the form is left as it is.
                If objReadResult.m_eErrorCode = cSocket.eErrorCodes.eNone Then
                    If objPayScenceSocket.Send(szCancelReply) = True Then
                        'Gather the first 10 bytes (which should be a 1 or a zero followed by the 4 bytes end sequence
                        objReadResult = objPayScenceSocket.Read(10, 10, ",")
                        If objReadResult.DataString.Length > 0 Then
                            ' The reply is split on Chr(4) and the second part is parsed as a
                            ' number. A missing part or a non-numeric value throws and is caught,
                            ' leaving 0.
                            Dim arrReply() As String = objReadResult.DataString.Split(Chr(4))
                            Try
                                iEndSequence = CInt(arrReply(1))
                            Catch ex As Exception
                                iEndSequence = 0
                            End Try
                        End If
                        ' Any value other than 1000, including the 0 fallback, puts the saved
                        ' prompt back on the label, provided one was saved.
                        If iEndSequence <> 1000 Then
                            If szLastPrompt.Length > 0 Then
                                SafeUpdateLabel(String.Empty, szLastPrompt)
                            End If
                        End If

                        ' The same reply string is sent a second time; whether the send succeeds
                        ' is not checked.
                        If objPayScenceSocket.Send(szCancelReply) = True Then
                        End If
                    Else
                    End If
                Else

                End If
            Else
                ' Reached when the cancel record could not be sent. The error is stored in
                ' m_objResult and the threads stop, but the form is not closed here and only the
                ' OK button is shown.
                objCancelResult.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eSpecificError
                m_objResult.ErrorText = "Transaction Aborted"
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)
                SafeShowOKButton(20)
                cLog.Log(m_szAppPath, m_eLogID, "AbortPayScenceTransaction 1")
                CloseThreads()
            End If
        Else
            'No point trying to cancel what could not start in the first place
            m_objResult.ErrorText = "Transaction Aborted"
            ' When the terminal cannot be reached at all, the same error path runs: the result is
            ' marked as an error, the threads stop, and the form stays open with the OK button.
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)
            cLog.Log(m_szAppPath, m_eLogID, "AbortPayScenceTransaction 2")
            CloseThreads()
        End If
        ' Closing here covers every path, including failed connects and sends.
        objPayScenceSocket.Close()
        objPayScenceSocket = Nothing
    End Sub

End Class
