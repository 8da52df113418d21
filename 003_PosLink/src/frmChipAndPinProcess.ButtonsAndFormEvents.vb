' Runs the chip-and-pin payment form's buttons and its open and close events, turning each press
' into an answer for the card terminal or into an end of the payment. KeyPadControl1_OnButton
' sends each key press to the handler for the device's EFT system. The default handler,
' HandleOnButton, reads the status the terminal last asked about and builds a continue-transaction
' record from the button, which HandleButtonComms then sends over the logon connection or the
' transaction connection. Every path that ends the payment writes an error code and text into
' m_objResult, sets m_bCancelPressed, calls CloseThreads and then CloseForm. The form's Load event
' starts HandleEFT on a background thread, and the form's buttons run on the form's own thread.
Imports CustomControl
Imports EposComms
Imports EposDatabase
Imports EposWebComms
Imports System.Threading
Imports Newtonsoft.Json
Imports SoapApis

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Class Variables"

#End Region

#Region "Inherited Methods From Base Form"

    ''' <summary>
    ''' Works in two modes. While m_objButtonReplyStatus holds a status, the button number is read
    ''' against that status ID and becomes a continue record to send. Otherwise objItemData is read
    ''' as an eEnumButtonAction that acts on the form itself, such as abort, OK, reboot or an
    ''' eService key.
    ''' </summary>
    Private Sub HandleOnButton(iButton As Integer, objItemData As Object, szTraceMsg As String, e As Keypad.KeypadEventArgs)
        ' A status object here means the terminal is waiting for the operator's choice, so the
        ' button number only means something next to that status.
        If m_objButtonReplyStatus IsNot Nothing Then
            Dim objContinueData As cOciusContinueTransactionRecord
            objContinueData = New cOciusContinueTransactionRecord
            Dim szDataItem As String = String.Empty
            Dim bSkipClearButtons As Boolean = False
            ' The status ID is read once, so every check below and the log line further down all
            ' see the same value.
            Dim eStatusID As cOciusStatusRec.eStatusIDs = m_objButtonReplyStatus.StatusID
            ' The action starts as eNONE. A button number that no case below matches, or a status
            ' that is not listed, leaves it there.
            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eNONE

            Select Case eStatusID
                Case cOciusStatusRec.eStatusIDs.eLicenceConfirm
                    Select Case iButton
                        Case 1 ' Accept Licence Key
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAcceptLicenceKey
                        Case 2 'Reject Licence Key
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRejectLicenceKey
                        Case 3 'Cancel Licence Key
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelLicenceKeyVerification
                    End Select

                Case cOciusStatusRec.eStatusIDs.eMerchantReferenceRequired
                    Dim objFrm3 As frmOciusEntry
                    ' The merchant reference may be up to 9 characters long. An empty entry or a
                    ' closed dialog both cancel the transaction instead of sending a blank
                    ' reference.
                    objFrm3 = New frmOciusEntry("Enter Merchant Reference", True)
                    objFrm3.TopMost = True
                    objFrm3.MaxEntryLength = 9
                    objFrm3.BringToFront()
                    objFrm3.ShowDialog()
                    If objFrm3.DialogResult = DialogResult.OK Then
                        szDataItem = objFrm3.ReturnString
                    Else
                        szDataItem = String.Empty
                    End If
                    objFrm3.Dispose()
                    objFrm3 = Nothing
                    ' For example, typing 123 gives szDataItem "123", which is sent as
                    ' eMerchantRefEntered together with eMerchantReferenceEntered. A cancelled
                    ' dialog gives "" and leads to eCancelTransaction.
                    If szDataItem.Length > 0 Then
                        objContinueData.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eMerchantRefEntered, szDataItem)
                        objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eMerchantReferenceEntered
                    Else
                        objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                    End If

                Case cOciusStatusRec.eStatusIDs.eRetryDownload
                    ' Retry Download
                    Select Case iButton
                        Case 1 ' Download Retry
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRetryDownload
                        Case 2 ' Download Cancel
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelDownload
                    End Select

                Case cOciusStatusRec.eStatusIDs.eUnexpectedLogin
                    '2.User needs to be prompted with a Confirm/Cancel button on the POS screen..
                    '2 a.If confirmed, then user needs to be logged into the eService server as a TillAdmin to do the Account replace..
                    '2 b.If cancelled, then we send an “Account Replace” command with the enAccountReplaceAction = Cancel option.
                    Select Case iButton
                        ' Confirming must log on as TillAdmin with a manager PIN. A PIN stored on
                        ' the device is used without a prompt; when none is stored, the operator
                        ' types up to 5 digits.
                        Case 1 ' Confirm To Logon As TillAdmin
                            ' Manager PIN
                            Dim szPin As String = String.Empty
                            ' This reads as (m_objDevice Is Nothing) = False, so MgrPin is only
                            ' read when a device is set.
                            If m_objDevice Is Nothing = False Then
                                If m_objDevice.MgrPin.Length > 0 Then
                                    szPin = m_objDevice.MgrPin
                                End If
                            End If

                            If szPin.Length > 0 Then
                                szDataItem = szPin
                            Else
                                Dim objFrm3 As frmOciusEntry
                                objFrm3 = New frmOciusEntry("Enter Manager Pin", False)
                                objFrm3.TopMost = True
                                objFrm3.MaxEntryLength = 5
                                objFrm3.BringToFront()
                                objFrm3.ShowDialog()
                                If objFrm3.DialogResult = DialogResult.OK Then
                                    szDataItem = objFrm3.ReturnString
                                Else
                                    szDataItem = String.Empty
                                End If
                                objFrm3.Dispose()
                                objFrm3 = Nothing
                            End If
                            ' Whether the PIN came from the device or the prompt, an empty result
                            ' turns the confirm into eCancelReplaceAccount, so the account is
                            ' never replaced without a PIN.
                            If szDataItem.Length > 0 Then
                                objContinueData.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eMGRPIN, szDataItem)
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReplaceAccount
                            Else
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelReplaceAccount
                            End If

                        Case 2 ' Cancel To Logon As TillAdmin
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelReplaceAccount
                    End Select

                ' This status ignores the button number: any press answers with eRestart.
                Case cOciusStatusRec.eStatusIDs.eRestartAfterSoftwareUpdate
                    objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRestart

                ' For an unavailable PED nothing is sent to the terminal. Both buttons end the
                ' payment here on the till, and Restart also kills the EFT application before the
                ' form closes.
                Case cOciusStatusRec.eStatusIDs.ePEDUnavailable
                    Select Case iButton
                        Case 1 ' Restart
                            m_bCancelPressed = True
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eRestartApp
                            m_objResult.ErrorText = cUsrTxt.Txt("Ocius Restart")
                            cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton - Restart")
                            CloseThreads()
                            KILLApp(m_objDevice.m_eEftSystem)
                            CloseForm(DialogResult.OK)
                        Case 2 ' Abort
                            m_bCancelPressed = True
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Abort Ocius")
                            cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton - ABORT")
                            CloseThreads()
                            CloseForm(DialogResult.OK)
                    End Select

                ' Present Card and Swipe Card offer the same two choices. Cancel updates the label
                ' first so the operator sees the cancel is under way while the record is sent.
                Case cOciusStatusRec.eStatusIDs.ePresentCard
                    Select Case iButton
                        Case 1 ' Cancel
                            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                        Case 2 ' Keyed Entry
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                    End Select

                Case cOciusStatusRec.eStatusIDs.eSwipeCard
                    Select Case iButton
                        Case 1 ' Cancel
                            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                        Case 2 ' Keyed Entry
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                    End Select

                Case cOciusStatusRec.eStatusIDs.eWaitingForCashback
                    Select Case iButton
                        Case 1 ' Get Cashback
                            Dim bConfirm As Boolean = False
                            Dim bEnetered As Boolean
                            Dim dValue As Double = 0
                            Dim eResult As frmPopupBase.eButtonSelected
                            ' This loop runs until a choice is settled. An amount above zero that
                            ' the operator declines at the confirm prompt brings the amount entry
                            ' back, while an amount of zero or less ends the loop as cashback not
                            ' required.
                            While bConfirm = False
                                dValue = 0
                                dValue = GetCashBackAmount(bEnetered, 0, 0)
                                If dValue > 0 Then
                                    ' When the device does not ask for confirmation, eResult is
                                    ' set as if the first button was chosen, so the amount is
                                    ' accepted at once.
                                    If m_objDevice.ConfirmCashBack Then
                                        Dim objMess As frmMsgBox
                                        objMess = New frmMsgBox("Confirm CashBack", cUsrTxt.Txt("Confirm #1 CashBack ?", FormatVal(dValue)))
                                        objMess.initOKCancel()
                                        objMess.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                        objMess.ShowDialog()
                                        eResult = objMess.ButtonSelected
                                        objMess.Dispose()
                                    Else
                                        eResult = eButtonSelected.eButton1
                                    End If
                                    ' For example, an amount of 10 that is confirmed is formatted
                                    ' by cUtilities.FormatValAsString and sent as the eCASHBACK
                                    ' parameter with eCashbackRequired, and bConfirm ends the
                                    ' loop.
                                    If eResult = eButtonSelected.eButton1 Then
                                        szDataItem = cUtilities.FormatValAsString(dValue)
                                        objContinueData.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eCASHBACK, szDataItem)
                                        objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCashbackRequired
                                        bConfirm = True
                                    End If
                                Else
                                    szDataItem = String.Empty
                                    objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCashbackNotRequired
                                    bConfirm = True
                                End If
                            End While
                        Case 2 ' No Cashback
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCashbackNotRequired
                    End Select

                ' During PIN entry only button 1 (bypass) sends anything; any other button number
                ' leaves the action at eNONE.
                Case cOciusStatusRec.eStatusIDs.ePinEntry
                    Select Case iButton
                        Case 1 ' Bypass PIN
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eBypassPIN
                    End Select

                Case cOciusStatusRec.eStatusIDs.eRegisterForAccountOnFileDecision
                    Select Case iButton
                        Case 1 ' Register Partial Card Details
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAccountOnFileRegistrationRequired
                            SafeUpdateLabel(String.Empty, "Processing")
                        Case 2 ' Do Not Register Partial Card Details
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAccountOnFileRegistrationNotRequired
                            SafeUpdateLabel(String.Empty, "Processing")
                        Case 3 ' Cancel
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                    End Select

                Case cOciusStatusRec.eStatusIDs.eConfirmAuthCode
                    Select Case iButton
                        Case 1 ' Confirm Auth Code
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eConfirmAuthCode
                            SafeUpdateLabel(String.Empty, "Confirming Transaction")
                        Case 2 ' Reject Auth Code
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRejectAuthCode
                    End Select

                Case cOciusStatusRec.eStatusIDs.eServerConnectionFailed ' Reconnect to server Y/N
                    Select Case iButton
                        Case 1 ' Reconnect To Server
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReconnecttoServer
                        Case 2 'Cancel Reconnect To Server
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAbortReconnecttoServer
                    End Select


                Case cOciusStatusRec.eStatusIDs.eCustomerReceiptRequired
                    Select Case iButton
                        Case 1 ' AcceptCustomerReceipt
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAcceptCustomerReceipt
                        Case 2 ' RejectCustomerReceipt
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRejectCustomerReceipt
                    End Select

                Case cOciusStatusRec.eStatusIDs.eSignatureConfirmationRequired
                    Select Case iButton
                        ' Engage devices send eReprintReceipt and keep the signature buttons on
                        ' screen. Other devices print Receipt1.PRN from the printer pickup folder
                        ' when the file exists, and set the action back to eNONE.
                        Case 1 ' Reprint Receipt For Engage
                            If m_objDevice.IsVerifoneEngage Then
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReprintReceipt
                                bSkipClearButtons = True
                            Else
                                Dim szFileName As String = m_objDevice.PrinterPickupFolder & "Receipt1.PRN"
                                If cUtilities.FileExists(szFileName) Then PrintDoc(m_objDevice.PrinterPickupFolder & "Receipt1.PRN")
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eNONE
                            End If
                        Case 2 ' Confirm Signature
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eConfirmSignature
                            SafeUpdateLabel(String.Empty, "Signature OK")
                        Case 3 ' Reject Signature
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRejectSignature
                            SafeUpdateLabel(String.Empty, "Signature Rejected")
                    End Select

                Case cOciusStatusRec.eStatusIDs.eVoiceReferral
                    ' Voice Referral
                    Select Case iButton
                        ' The auth code is typed in an alpha entry of at most 9 characters. An
                        ' empty or cancelled entry is sent as a rejected referral, not as
                        ' authorised.
                        Case 1 ' Enter Authorisation Code
                            Dim objFrmVR As frmAlphaEntry
                            objFrmVR = New frmAlphaEntry("Enter Auth Code", 0, 9, False, False, True, False)
                            objFrmVR.TopMost = True
                            objFrmVR.MaxEntryLength = 9
                            objFrmVR.BringToFront()
                            objFrmVR.ShowDialog()
                            If objFrmVR.DialogResult = DialogResult.OK Then
                                szDataItem = objFrmVR.ReturnString
                            Else
                                szDataItem = String.Empty
                            End If
                            objFrmVR.Dispose()
                            objFrmVR = Nothing
                            If szDataItem.Length > 0 Then
                                objContinueData.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eAUTHCODE, szDataItem)
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eVoiceReferralAuthorised
                            Else
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eVoiceReferralRejected
                            End If
                        Case 2 ' Abort
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eVoiceReferralRejected
                    End Select

                Case cOciusStatusRec.eStatusIDs.eCustomerNotPresentOptionSelectionRequired
                    Select Case iButton
                        Case 1 ' Select Mail Order
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eMailOrderRequired
                        Case 2 ' Select Telephone Order
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eTelephoneOrderRequired
                    End Select

                Case cOciusStatusRec.eStatusIDs.eCustomerPresentNotPresentSelectionRequired
                    Select Case iButton
                        Case 1 ' Customer Present
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCustomerPresentRequired
                        Case 2 ' Customer Not Present
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCustomerNotPresentRequired
                        Case 3 ' Cancel
                            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                    End Select

                ' Rejecting an unsafe download keeps the current buttons shown, because
                ' bSkipClearButtons skips the clear further down.
                Case cOciusStatusRec.eStatusIDs.eUnsafeDownload
                    Select Case iButton
                        Case 1 ' Accept Unsafe Download
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eAcceptUnsafeDownload ' OK To Continue
                        Case 2 ' Reject Unsafe Download
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eRejectUnsafeDownload ' Cancel Download
                            bSkipClearButtons = True
                    End Select

                Case cOciusStatusRec.eStatusIDs.eContinueRequired
                    Select Case iButton
                        Case 1 ' Continue
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eContinueTxn
                        ' A reprint keeps the Continue and Reprint buttons on screen, so the
                        ' operator can still continue after the receipt prints.
                        Case 2 ' Reprint Receipt
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReprintReceipt
                            bSkipClearButtons = True
                    End Select

                Case cOciusStatusRec.eStatusIDs.eOutOfPaperConfirmationRequired
                    Select Case iButton
                        Case 1
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReprintReceipt
                            bSkipClearButtons = True
                    End Select
                ' On this status only Sentinel devices react, and only to button 1 (cancel). On
                ' other devices the action stays at eNONE.
                Case cOciusStatusRec.eStatusIDs.eKeyInCardDetails
                    If m_objDevice.IsSentinel Then
                        Select Case iButton
                            Case 1 ' Cancel
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                        End Select
                    End If
                Case cOciusStatusRec.eStatusIDs.eGratuitySelectionRequired
                    Select Case iButton
                        Case 1
                            ' Show Keypad
                            Dim objFrmTip As frmOciusEntry
                            ' The gratuity is typed with 2 decimal places. An empty or cancelled
                            ' entry cancels the whole transaction, not just the gratuity; button 2
                            ' is the way to decline a gratuity.
                            objFrmTip = New frmOciusEntry("Enter Gratuity", False)
                            objFrmTip.TopMost = True
                            objFrmTip.BringToFront()
                            objFrmTip.DecimalPlaces = 2
                            objFrmTip.ShowDialog()

                            If objFrmTip.DialogResult = DialogResult.OK Then
                                szDataItem = objFrmTip.ReturnString
                            Else
                                szDataItem = String.Empty
                            End If
                            objFrmTip.Dispose()
                            objFrmTip = Nothing
                            If szDataItem.Length > 0 Then
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eGratuityRequired
                                objContinueData.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eGRATUITY, szDataItem)
                            Else
                                SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                                objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If
                        Case 2
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eGratuityNotRequired
                        Case 3 ' Cancel
                            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                        Case 4 ' Gratuity On PED
                            objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eGratuityOnPED
                    End Select

            End Select

            ' The action is tested as a number, so any nonzero action goes on to be sent, and an
            ' action whose value is zero sends nothing.
            If objContinueData.ActionID Then
                ' The reply buttons are cleared before sending, so a second press cannot answer
                ' the same status twice. Reprint and reject-download keep them for another choice.
                If bSkipClearButtons = False Then
                    SafeClearOciusButtons()
                End If
                Dim iMaxTrys As Integer = 1
                ' Only eContinueTxn gets a second try. For example, iMaxTrys becomes 2, so
                ' HandleButtonComms's retry loop may send twice, 500 ms apart, on systems other
                ' than Tower and Sentinel.
                If objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eContinueTxn Then iMaxTrys += 1
                cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton Action: " & objContinueData.ActionID & " Cmd: " & eStatusID)
                Dim bDone As Boolean = False
                ' On Engage devices, a cancel and a reprint are handled here on the till where
                ' they can be.
                If m_objDevice.IsVerifoneEngage Then
                    ' Reprint receipt directly from here as no commands can be sent to server while in process transaction
                    If objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction Then
                        If m_objOciusTransaction IsNot Nothing Then
                            If m_objOciusTransaction.TransactionSent Then
                                If m_objOciusTransaction.ConnectedWithPoll() = False Then
                                    Prompt = cUsrTxt.Txt("TRANSACTION CANCELLED")
                                    SafeShowOKButton(10)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("TRANSACTION CANCELLED")
                                    CloseThreads()
                                    Exit Sub
                                End If
                            Else
                                Prompt = cUsrTxt.Txt("TRANSACTION CANCELLED")
                                SafeShowOKButton(10)
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("TRANSACTION CANCELLED")
                                CloseThreads()
                                Exit Sub
                            End If
                        Else
                            Prompt = cUsrTxt.Txt("TRANSACTION CANCELLED")
                            SafeShowOKButton(10)
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("TRANSACTION CANCELLED")
                            CloseThreads()
                            Exit Sub
                        End If
                    End If
                    ' A reprint is built from the last receipt XML and marked as a duplicate. When
                    ' no XML was kept, bDone stays False and the reprint request is sent to the
                    ' terminal instead.
                    If objContinueData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eReprintReceipt Then
                        If m_szLastReceiptXML.Length > 0 Then
                            bDone = True
                            Dim objReceipt As cEFTReceipt
                            objReceipt = New cEFTReceipt
                            objReceipt.DecodeXML(m_szLastReceiptXML, m_eLogID, m_szAppPath)
                            objReceipt.m_bDuplicate = True
                            Dim objt As cPrintDocument
                            objt = New cPrintDocument
                            ' Printing only happens when CreateVerifoneReceipt succeeds on this
                            ' till's receipt printer; otherwise the reprint is dropped quietly,
                            ' but bDone is still True.
                            If objt.CreateVerifoneReceipt(objReceipt, gblOptions.cThisECR.ReceiptPrinter) Then
                                objt.Print(m_szAppPath, gblOptions.cThisECR)
                            End If
                        End If
                    End If
                End If
                If bDone = False Then HandleButtonComms(objContinueData, iMaxTrys)
            End If
        Else
            ' When objItemData is Nothing, this variable keeps its default of zero and the Select
            ' below runs with that value.
            Dim enumButtonToBePressed As eEnumButtonAction
            If objItemData Is Nothing = False Then
                Try
                    ' A value that cannot be cast to eEnumButtonAction falls back to eStandard. No
                    ' case below handles eStandard, so such a press is only logged.
                    enumButtonToBePressed = CType(objItemData, eEnumButtonAction)
                Catch ex As Exception
                    enumButtonToBePressed = eEnumButtonAction.eStandard
                End Try
            End If
            cLog.Log(m_szAppPath, m_eLogID, "In HandleOnButton For eButtonAction: " & enumButtonToBePressed)
            Select Case enumButtonToBePressed
                ' The cancel record is sent without waiting for a reply (False). The form then
                ' closes as aborted whatever the send returned, and nothing is sent when there is
                ' no transaction connection.
                Case eEnumButtonAction.eAbortTransaction
                    m_bCancelPressed = True
                    Dim objCancelData As cOciusContinueTransactionRecord
                    objCancelData = New cOciusContinueTransactionRecord
                    objCancelData.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                    If m_objOciusTransaction IsNot Nothing Then
                        SafeUpdateLabel(String.Empty, "Cancelling Transaction")
                        m_objOciusTransaction.SendTCPData(objCancelData.SendString(m_objDevice), False, m_eLogID)
                    End If
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("Transaction Manually Aborted")
                    cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton - AbortTransaction")
                    CloseThreads()
                    CloseForm(DialogResult.OK)

                Case eEnumButtonAction.eOKButton
                    m_bCancelPressed = True
                    cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton - CancelPressed: " & szTraceMsg)
                    CloseThreads()
                    CloseForm(DialogResult.OK)

                ' eCancel only raises the cancel flag; the form stays open for whatever code
                ' watches m_bCancelPressed.
                Case eEnumButtonAction.eCancel
                    m_bCancelPressed = True
                Case eEnumButtonAction.eRebootButton
                    m_bCancelPressed = True
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eRestartApp
                    m_objResult.ErrorText = cUsrTxt.Txt("Ocius Restart")
                    cLog.Log(m_szAppPath, m_eLogID, "HandleOnButton - Ocius Restart")
                    CloseThreads()
                    KILLApp(m_objDevice.m_eEftSystem)
                    CloseForm(DialogResult.OK)

                ' The WorldPay cancel is only requested. The form stays open and no result is
                ' written here.
                Case eEnumButtonAction.eAbortWPTransaction
                    If m_objWorldPayHost IsNot Nothing Then
                        m_objWorldPayHost.CancelTransaction()
                    End If

                ' For eService keys, the button number itself is cast to the eService button type,
                ' and a number that cannot be cast becomes eNONE.
                Case eEnumButtonAction.eeServiceButton
                    Dim iNum As ceServiceEFT.eNumButtonType
                    Try
                        iNum = CType(iButton, ceServiceEFT.eNumButtonType)
                    Catch ex As Exception
                        iNum = ceServiceEFT.eNumButtonType.eNONE
                    End Try
                    If e IsNot Nothing Then
                        ' Scan keys are ignored unless their event has raised a cancel, so a scan
                        ' press alone does not act on the eService transaction.
                        If e.KeyType = Keypad.Keypadkey.enumButtonType.eScan AndAlso e.CancelEventRaised = False Then
                            Exit Sub
                        End If
                    End If
                    ' The eService transaction takes the button along with the keypad and list
                    ' view, after the current buttons are cleared. Without a transaction the
                    ' payment ends as an error.
                    If m_objeServiceTransaction IsNot Nothing Then
                        SafeClearOciusButtons()
                        m_objeServiceTransaction.ActionButton(iNum, KeyPadControl1, RoundedListview1)
                    Else
                        m_bCancelPressed = True
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("No Transaction")
                        cLog.Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)
                        CloseThreads()
                        CloseForm(DialogResult.OK)
                    End If
            End Select
            ' eCancelTransaction is not one of the cases above, so it is handled here, and only
            ' for Adyen. A failed cancel shows its error text, and the form stays open either way.
            If enumButtonToBePressed = eEnumButtonAction.eCancelTransaction Then
                If m_eEFTType = cEFTDevices.eEFTSystem.eAdyen Then
                    Dim reply As cAdyenRequests.cCancelTransactionResult
                    reply = m_objAdyenRequest.CancelTransaction()
                    If reply.m_bError Then
                        SafeUpdateLabel("Cancel Error", reply.m_szError)
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Polls m_bGotComms every 100 ms for up to 10 seconds. When the time runs out, it records "Not
    ''' Ready" as the error and shows the OK button so the operator can close the form.
    ''' </summary>
    Private Sub WaitForFirstComms()
        Dim TimeOutTime As DateTime
        TimeOutTime = Date.Now.AddSeconds(10)
        While Not m_bGotComms
            ' Once the deadline passes, the error is set only once, because Exit While leaves the
            ' loop straight after.
            If Date.Now > TimeOutTime Then
                SafeUpdateLabel(String.Empty, "Not Ready")
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = "Not Ready"

                SafeShowOKButton(20)

                Thread.Sleep(0)
                Exit While
            Else
                Thread.Sleep(100)
            End If
        End While
        Thread.Sleep(0)
    End Sub

    ''' <summary>
    ''' Runs the wait on a new thread, so the caller returns at once and the wait does not hold up
    ''' the form's own thread.
    ''' </summary>
    Private Sub WaitForComms()
        Dim objThread As Thread
        objThread = New Thread(New ThreadStart(AddressOf WaitForFirstComms))
        objThread.Start()
    End Sub

    ''' <summary>
    ''' The keypad's starting place is kept (the button layouts put it back), and the request for
    ''' the device and mode runs on a thread of its own, so the form stays live for its buttons.
    ''' </summary>
    Private Sub frmChipAndPinProcess_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_objInitKeypadSize = KeyPadControl1.Size
        m_objInitKeypadLocation = KeyPadControl1.Location
        If m_objDevice IsNot Nothing Then Title = m_objDevice.Description
        Dim objThread As New Thread(AddressOf HandleEFT)
        objThread.Name = "ChipAndPin HandleEFT"
        ' Being a background thread, HandleEFT does not keep the process running after the form
        ' and its foreground threads have gone.
        objThread.IsBackground = True
        objThread.Start()
    End Sub

    Private Sub frmChipAndPinProcess_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The button paths above already call CloseThreads before CloseForm, so on those paths it
        ' runs a second time here. This call covers closes that do not go through a button.
        CloseThreads()
    End Sub

    ''' <summary>
    ''' The corner cancel shown when the terminal stops answering: once pressed as often as the
    ''' time-out asked for, the payment ends as cancelled.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_iCancelClickTimes += 1
        ' For example, with m_iNumClicksToCancel at 3, the first two clicks only count up and the
        ' third ends the payment. A value of 1 or less ends it on the first click.
        If m_iCancelClickTimes >= m_iNumClicksToCancel Then
            m_bCancelPressed = True
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = cUsrTxt.Txt("Transaction Cancelled")
            cLog.Log(m_szAppPath, m_eLogID, "btnCancel - Transaction Cancelled")
            CloseThreads()
            CloseForm(DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' A keypad button goes to the button handling of the device's EFT system, with the number it
    ''' reports and the data it carries. While a keypad entry is being typed, only its Enter and
    ''' Cancel count.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' While a keypad entry is open, m_objKeyPadResult is set, so a press on the main keypad is
        ' dropped whole.
        If m_objKeyPadResult IsNot Nothing Then Exit Sub
        Dim iButton As Integer = 0
        Dim objItemData As Object = Nothing
        Dim objItemData2 As Object = Nothing
        Dim szText As String = String.Empty
        If e IsNot Nothing Then
            iButton = e.ButtonNo
            objItemData = e.ItemData
            szText = e.Text
            ' Keys are looked up by a "col,row" string. The key's second item data is passed only
            ' to the system handlers below, not to HandleOnButton.
            Dim objKey As Keypad.Keypadkey = CType(KeyPadControl1.GetKeys()(e.Col & "," & e.Row), Keypad.Keypadkey)
            If objKey IsNot Nothing Then objItemData2 = objKey.m_objItemData2
        End If
        ' Five EFT systems have their own button handlers, which also get the second item data.
        ' Every other system goes to HandleOnButton, which also takes the key text and the event
        ' arguments.
        Select Case m_eEFTType
            Case cEFTDevices.eEFTSystem.ePaySenceConnect
                HandleOnPSConnectButton(iButton, objItemData, objItemData2)
            Case cEFTDevices.eEFTSystem.eVerifonePoint
                HandleOnVerifonePointButton(iButton, objItemData, objItemData2)
            Case cEFTDevices.eEFTSystem.eGlobalPay
                HandleOnGlobalPayButton(iButton, objItemData, objItemData2)
            Case cEFTDevices.eEFTSystem.eAdyenCloud
                HandleOnAdyenButton(iButton, objItemData, objItemData2)
            Case cEFTDevices.eEFTSystem.ePayScence
                HandleOnPayScenceButton(iButton, objItemData, objItemData2)
            Case Else
                HandleOnButton(iButton, objItemData, szText, e)
        End Select
    End Sub

    ''' <summary>
    ''' Prints a receipt file the terminal left (a .PRN) on this till's receipt printer, as it is.
    ''' </summary>
    Private Sub PrintDoc(ByVal szFileName As String)
        Dim objDoc As New cPrintDocument
        objDoc.DocDesc = "EFT Receipt"
        objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
        objDoc.SendLogo = False
        ' Nothing is printed when the lines cannot be read from the file. The file is read with
        ' Encoding.Default and printed without a logo.
        If objDoc.AddLinesFromFile(szFileName, System.Text.Encoding.Default) Then
            objDoc.Print(m_szAppPath, gblOptions.cThisECR)
        End If
    End Sub

    ''' <summary>
    ''' Installs the software an EFT system needs (on the form's thread); True when the install
    ''' ended OK.
    ''' </summary>
    Private Function InstallEFT(ByVal eInstallType As frmInstallSoftware.eInstallType, ByVal bReboot As Boolean) As Boolean
        ' When called from another thread, the call is passed to the form's thread through Invoke
        ' and its result returned from there. An exception is logged and gives False.
        If Me.InvokeRequired Then
            Dim bRet As Boolean = False
            Try
                bRet = CBool(Me.Invoke(New DelegateInstallEFT(AddressOf InstallEFT), eInstallType, bReboot))
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In InstallEFT EX: " & ex.Message, cLog.SeverityLevel.eDebug)
            End Try
            Return bRet
        End If
        Dim frmInstall As New frmInstallSoftware(eInstallType, bReboot, False)
        frmInstall.ShowDialog(Me)
        ' Only an OK result counts as installed, and the install form is disposed before the
        ' result is returned.
        Dim bInstalled As Boolean = frmInstall.DialogResult = DialogResult.OK
        frmInstall.Dispose()
        Return bInstalled
    End Function

#End Region

#Region "Handle Select Mode  For Buttons"

    ''' <summary>
    ''' Sends a continue record over the connection that is up. The logon connection is used first
    ''' when it is connected; otherwise the transaction connection is used, reconnecting it first if
    ''' it has dropped. Every failure writes an error into m_objResult and shows the OK button, but
    ''' the form does not close here.
    ''' </summary>
    Private Sub HandleButtonComms(objStatReply As cOciusContinueTransactionRecord, iMaxTrys As Integer)
        ' iMaxTrys must be >= 1
        If iMaxTrys < 1 Then iMaxTrys = 1
        Dim bConnected As Boolean = False
        If m_objOciusLogon Is Nothing = False Then
            bConnected = m_objOciusLogon.IsConnected
        End If
        If bConnected Then
            cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - m_objOciusLogon.IsConnected EFT System: " & m_objDevice.m_eEftSystem)
            ' On the logon connection the send waits for a reply (True) and is tried once;
            ' iMaxTrys is not used on this path.
            If m_objOciusLogon.SendTCPData(objStatReply.SendString(m_objDevice), True, m_eLogID) = False Then
                cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - m_objOciusLogon.IsConnected - Failed To Get Response From Ocius")
                SafeUpdateLabel("Error", "Failed To Get Response From Ocius")
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = cUsrTxt.Txt("Failed To Get Response From Ocius")
                SafeShowOKButton(20)
            End If
        Else
            Dim bReconnected As Boolean = False
            If m_objOciusTransaction Is Nothing = False Then
                ' Reconnect is called without checking its result. bReconnected later makes the
                ' code read a waiting reply after the send.
                If m_objOciusTransaction.IsConnected = False Then
                    cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - Not m_objOciusTransaction.IsConnected")
                    m_objOciusTransaction.Reconnect()
                    bReconnected = True
                End If

                ' Connected
                Dim bDone As Boolean = False
                Select Case m_objDevice.m_eEftSystem
                    ' Tower sends without waiting for a reply. A cancel that was sent is flagged
                    ' on the transaction object so later code there can tell the transaction was
                    ' cancelled.
                    Case cEFTDevices.eEFTSystem.eTower
                        bDone = m_objOciusTransaction.SendTCPData(objStatReply.SendString(m_objDevice), False, m_eLogID)
                        If bDone Then
                            If objStatReply.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction Then
                                m_objOciusTransaction.TransactionCancelled = True
                            End If
                        End If
                    Case cEFTDevices.eEFTSystem.eSentinel
                        ' Sentinel also sends without waiting. A sent cancel ends the payment
                        ' here: threads are closed and the error is shown.
                        bDone = m_objOciusTransaction.SendTCPData(objStatReply.SendString(m_objDevice), False, m_eLogID)
                        If bDone Then
                            If m_objDevice.m_eEftSystem = cEFTDevices.eEFTSystem.eSentinel Then
                                If objStatReply.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction Then
                                    CloseThreads()
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Transaction Cancelled")
                                    SafeUpdateLabel("Error", m_objResult.ErrorText)
                                    SafeShowOKButton(20)
                                End If
                            End If
                        End If
                    Case Else
                        ' Other systems wait for a reply on each try and stop at the first
                        ' success. For example, with iMaxTrys at 2 a failed first send waits 500
                        ' ms and tries once more.
                        For i As Integer = 1 To iMaxTrys
                            bDone = m_objOciusTransaction.SendTCPData(objStatReply.SendString(m_objDevice), True, m_eLogID)
                            If bDone Then Exit For
                            Thread.Sleep(500)
                        Next
                End Select
                If bDone = False Then
                    cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - Failed To Get Response From Ocius")
                    SafeUpdateLabel("Error", cUsrTxt.Txt("Failed To Get Response From Ocius"))
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("Failed To Get Response From Ocius")
                    SafeShowOKButton(20)
                Else
                    ' After a reconnect, a reply already waiting on the connection is read at
                    ' once, with 20 passed to GetReply. A negative error code is shown as an
                    ' error; any other code is only logged.
                    If bReconnected Then
                        cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - bReconnected")
                        If m_objOciusTransaction.Available > 0 Then
                            Thread.Sleep(0)
                            Dim objReply As TCP_REPLY_STRUCT
                            objReply = m_objOciusTransaction.GetReply(20)

                            Thread.Sleep(0)
                            If objReply.ErrorNumberCode < 0 Then
                                cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - bReconnected Err@ " & objReply.ErrorNumberCode & " Err; " & objReply.ErrorText)
                                SafeUpdateLabel("Error", objReply.ErrorText)
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = objReply.ErrorText
                                SafeShowOKButton(20)
                            Else
                                cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms -objReply.ErrorNumberCode > 0  Err; " & objReply.ErrorText)
                            End If
                        Else
                            cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - m_objOciusTransaction.Available = 0")
                        End If
                    End If
                End If
            Else
                ' no transaction object
                cLog.Log(m_szAppPath, m_eLogID, "HandleButtonComms - No Transaction Object")
                ' Without a transaction connection, and with the logon connection not connected,
                ' the record cannot be sent at all, so the payment is marked as an error.
                SafeUpdateLabel("Error", cUsrTxt.Txt("No Transaction Object"))
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = cUsrTxt.Txt("No Transaction Object")
                SafeShowOKButton(20)
            End If
        End If
    End Sub

#End Region

End Class
