' Turns Ocius status replies into a prompt and a row of keypad buttons on this popup, first moving
' the work onto the UI thread when needed. SafeShowOciusButtons keeps a clone of the reply in
' m_objButtonReplyStatus, then chooses label text and buttons for the status. In kiosk mode many
' statuses instead record a button number, which is passed to HandleOnButton after a one-second
' pause, as if it had been pressed. ButtonText and AddButton build the keypad, and adding button
' position 1 resets it, so callers add positions from 1 upward. FormatVal, CurrencySymbol and
' IsRefundType supply amount text and the refund test.
Imports System.Xml
Imports System.IO
Imports EposDatabase
Imports System.Threading
Imports Newtonsoft
Imports Newtonsoft.Json
Imports CustomControl

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

    ''' <summary>
    ''' Builds the prompt and buttons for one Ocius status. It can be called from any thread; when
    ''' called off the UI thread it re-enters itself through Invoke with the same reply and trace
    ''' message, so all control updates happen on the thread that owns the form.
    ''' </summary>
    Private Sub SafeShowOciusButtons(objReply As cOciusStatusRec, szTraceMsg As String)
        If Me.InvokeRequired Then
            Dim objDelegate As New DelegateShowOciusButtons(AddressOf SafeShowOciusButtons)
            Try
                ' Invoke waits until the UI thread has run the call. Any exception it raises is
                ' logged and not rethrown, so the calling thread carries on as if the buttons had
                ' been shown.
                Me.Invoke(objDelegate, New Object() {objReply, szTraceMsg})
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOciusButtons EX: " & ex.Message, cLog.SeverityLevel.Error)
            End Try
        Else
            cLog.Log(m_szAppPath, m_eLogID, "In SafeShowOciusButtons For Status ID: " & CStr(CInt(objReply.StatusID)))
            ' A clone is stored rather than the caller's object. The cases below read parameters
            ' and printer status from this stored copy.
            m_objButtonReplyStatus = CType(objReply.Clone(), cOciusStatusRec)
            ' Zero means no automatic press. A nonzero value is the button number handed to
            ' HandleOnButton after the Select, and only in kiosk mode. Cases that never set it,
            ' such as eUnexpectedLogin or ePEDUnavailable, show their buttons even in kiosk mode.
            Dim iKioskButton As Integer = 0
            Select Case m_objButtonReplyStatus.StatusID
                Case cOciusStatusRec.eStatusIDs.eLicenceConfirm
                    Dim szMerchant As String = objReply.GetParameterByName("MERCHANT NAME")
                    ' The #1 marker in the text key is filled from the array, here with the
                    ' MERCHANT NAME parameter of the reply.
                    SafeUpdateLabel(cUsrTxt.Txt("Verify Found GUID"), cUsrTxt.Txt("Use The Following Licence ? #1", New String() {szMerchant}))
                    If Not m_bKioskMode Then
                        ' The first argument is the button's position on the keypad and the last
                        ' is the button number stored on the key. Position 1 also clears any
                        ' buttons left from the previous status.
                        ButtonText(1, "Yes", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "No", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    Else
                        ' In kiosk mode the licence is accepted automatically by pressing button 1
                        ' (Yes) without showing the keypad.
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eRegisterForAccountOnFileDecision
                    If Not m_bKioskMode Then
                        SafeUpdateLabel(cUsrTxt.Txt("Account On File"), cUsrTxt.Txt("Register For Account On File ?"))
                        ButtonText(1, "Yes", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "No", eEnumButtonAction.eStandard, 2)
                        ' The Cancel Transaction button is left off when the device disables
                        ' cancelling. Yes and No keep positions 1 and 2 either way, so nothing
                        ' else moves.
                        If Not m_objDevice.DisableCancelTransaction Then
                            ButtonText(3, "Cancel Transaction", eEnumButtonAction.eStandard, 3)
                        End If
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 2
                    End If

                Case cOciusStatusRec.eStatusIDs.eMerchantReferenceRequired
                    ' This guard is repeated for every transaction-time status. If no transaction
                    ' has been sent, it shows SERVICE NOT ALLOWED with an OK button, marks the
                    ' result as an error and closes the threads. The Return also skips the kiosk
                    ' auto-press at the end.
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Merchant Reference Required"))
                    ' The keypad button handler is called directly with no sender or event args,
                    ' so this status puts up no buttons of its own.
                    KeyPadControl1_OnButton(Nothing, Nothing)

                Case cOciusStatusRec.eStatusIDs.eKeyInCardDetails
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    ' Only Sentinel devices change the label here, adding the TOTAL AMOUNT
                    ' parameter to the heading. Other devices keep whatever prompt is already
                    ' shown and get no buttons.
                    If m_objDevice.IsSentinel Then
                        Dim szTotal As String = objReply.GetParameterByName("TOTAL AMOUNT")
                        SafeUpdateLabel(cUsrTxt.Txt("Processing") & " " & szTotal, cUsrTxt.Txt("Please Key In Card Number..."))
                    End If

                Case cOciusStatusRec.eStatusIDs.eRetryDownload
                    SafeUpdateLabel(cUsrTxt.Txt("Download"), cUsrTxt.Txt("Retry Failed Config Download?"))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Retry", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "Cancel", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eRestartAfterSoftwareUpdate
                    SafeUpdateLabel(cUsrTxt.Txt("Restart Required"), cUsrTxt.Txt("Ocius for PC has received updated files, but must be restarted"))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Continue", eEnumButtonAction.eStandard, 1)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eUnexpectedLogin
                    ' The logon record is flagged invalid before any choice is made, so the flag
                    ' is set whether the user picks Replace Account or Cancel Login.
                    m_objOciusLRecord.InvalidAccount = True
                    SafeUpdateLabel(cUsrTxt.Txt("Logon"), cUsrTxt.Txt("Unexpected Login - Invalid User ID Or PIN"))
                    ButtonText(1, "Replace Account", eEnumButtonAction.eStandard, 1)
                    ButtonText(2, "Cancel Login", eEnumButtonAction.eStandard, 2)
                    SafeSetKeyPadVisible(True)

                Case cOciusStatusRec.eStatusIDs.ePEDUnavailable
                    SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("PED Unavailable"))
                    ' Restart uses the reboot action instead of eStandard. Abort is a standard
                    ' button with number 2.
                    ButtonText(1, cUsrTxt.Txt("Restart"), eEnumButtonAction.eRebootButton, 1)
                    ButtonText(2, cUsrTxt.Txt("Abort"), eEnumButtonAction.eStandard, 2)
                    SafeSetKeyPadVisible(True)

                Case cOciusStatusRec.eStatusIDs.eWaitingForCashback
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    If Not m_bKioskMode Then
                        SafeUpdateLabel(cUsrTxt.Txt("CashBack"), cUsrTxt.Txt("Add Cashback ?"))
                        ButtonText(1, "Yes", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "No", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 2
                    End If

                Case cOciusStatusRec.eStatusIDs.ePinEntry
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Please Check For PIN Entry"))
                    ' PIN bypass is offered only when all three hold: not kiosk, bypass enabled on
                    ' the device, and not Sentinel. Otherwise the label changes but no buttons are
                    ' shown.
                    If Not m_bKioskMode AndAlso m_objDevice.m_bEnablePinByPass AndAlso Not m_objDevice.IsSentinel Then
                        ButtonText(1, "ByPass Pin", eEnumButtonAction.eStandard, 1)
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.eServerConnectionFailed
                    SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Failed To Connect To Verifone Server"))
                    ButtonText(1, "Retry", eEnumButtonAction.eStandard, 1)
                    ButtonText(2, "Go OffLine", eEnumButtonAction.eStandard, 2)
                    SafeSetKeyPadVisible(True)

                Case cOciusStatusRec.eStatusIDs.eConfirmAuthCode
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    ' The message shown is the first reply parameter. When that is missing or
                    ' empty, the transaction record's error text is used instead. Both null checks
                    ' ensure the label never receives Nothing. For example, parameter 0 = Nothing
                    ' and TransactionError = Nothing gives an empty message.
                    Dim szAuthMsg As String = m_objButtonReplyStatus.GetParameter(0)
                    If szAuthMsg Is Nothing Then
                        szAuthMsg = String.Empty
                    End If
                    If szAuthMsg.Length = 0 Then
                        szAuthMsg = m_objOciusTRecord.TransactionError
                    End If
                    If szAuthMsg Is Nothing Then
                        szAuthMsg = String.Empty
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Confirm Auth Code"), szAuthMsg)
                    If m_bKioskMode Then
                        iKioskButton = 1
                    Else
                        ButtonText(1, "Confirm", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "Decline", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.eSwipeCard
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Please Swipe Card"))
                    ' Positions are packed, but button numbers are fixed. If cancelling is
                    ' disabled and keyed entry is enabled, Keyed Transaction sits at position 1
                    ' yet still reports button number 2. This keeps the handler's meaning the same
                    ' whichever buttons appear.
                    Dim iButtonCount As Integer = 0
                    If Not m_objDevice.DisableCancelTransaction Then
                        iButtonCount = iButtonCount + 1
                        ButtonText(iButtonCount, "Cancel Transaction", eEnumButtonAction.eStandard, 1)
                    End If
                    If Not m_bKioskMode AndAlso Not m_objDevice.IsSentinel AndAlso m_objDevice.EnableKeyedTransaction Then
                        iButtonCount = iButtonCount + 1
                        ButtonText(iButtonCount, "Keyed Transaction", eEnumButtonAction.eStandard, 2)
                    End If
                    ' When neither button qualifies, the keypad is not made visible and only the
                    ' swipe prompt shows.
                    If iButtonCount > 0 Then
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.ePresentCard
                    Dim dAbsAmount As Double
                    Dim iButton As Integer
                    ' Gives TransactionSent up to three more chances, sleeping 500 ms after each
                    ' false result, for at most 1.5 seconds. Once it returns true, the later
                    ' passes make no further wait. This branch runs on the UI thread, so the form
                    ' does not repaint during the wait.
                    For iRetry As Integer = 1 To 3
                        If Not TransactionSent() Then
                            Thread.Sleep(500)
                        End If
                    Next
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    ' The sign is dropped so refunds and sales use the same threshold. For
                    ' example, -15.00 becomes 15 and gets the Present, Insert Or Swipe wording. An
                    ' amount of 20 exactly also gets it, while 25 gets Insert Or Swipe only.
                    dAbsAmount = m_dAmountToProcess
                    If dAbsAmount < 0 Then
                        dAbsAmount *= -1
                    End If
                    If dAbsAmount <= 20 Then
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Please Present, Insert Or Swipe Card"))
                    Else
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Please Insert Or Swipe Card"))
                    End If
                    ' Same packing as the swipe case: positions are filled from 1 in order, and
                    ' Cancel and Keyed keep button numbers 1 and 2.
                    iButton = 0
                    If Not m_objDevice.DisableCancelTransaction Then
                        iButton = iButton + 1
                        ButtonText(iButton, cUsrTxt.Txt("Cancel Transaction"), eEnumButtonAction.eStandard, 1)
                    End If
                    If Not m_bKioskMode AndAlso Not m_objDevice.IsSentinel AndAlso m_objDevice.EnableKeyedTransaction Then
                        iButton = iButton + 1
                        ButtonText(iButton, cUsrTxt.Txt("Keyed Transaction"), eEnumButtonAction.eStandard, 2)
                    End If
                    If iButton > 0 Then
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.eCustomerReceiptRequired
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Receipt"), cUsrTxt.Txt("Customer Receipt Required"))
                    If m_bKioskMode Then
                        iKioskButton = 2
                    Else
                        ButtonText(1, "Yes", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "No", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.eSignatureConfirmationRequired
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Authorised"), cUsrTxt.Txt("Confirm Signature"))
                    If m_bKioskMode Then
                        iKioskButton = 2
                    Else
                        ' Re-Print is hidden only for a Verifone Engage device that prints on the
                        ' PED. In that layout Confirm and Decline move to positions 1 and 2 but
                        ' keep button numbers 2 and 3, so they mean the same to the handler in
                        ' both layouts.
                        Dim bShowReprint As Boolean = True
                        If m_objDevice.IsVerifoneEngage AndAlso m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.ePrintOnPED Then
                            bShowReprint = False
                        End If
                        If bShowReprint Then
                            ButtonText(1, "Re-Print", eEnumButtonAction.eStandard, 1)
                            ButtonText(2, "Yes - Confirm", eEnumButtonAction.eStandard, 2)
                            ButtonText(3, "No - Decline", eEnumButtonAction.eStandard, 3)
                        Else
                            ButtonText(1, "Yes - Confirm", eEnumButtonAction.eStandard, 2)
                            ButtonText(2, "No - Decline", eEnumButtonAction.eStandard, 3)
                        End If
                        SafeSetKeyPadVisible(True)
                    End If

                Case cOciusStatusRec.eStatusIDs.eVoiceReferral
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    Dim szParam As String
                    Dim iParam As Integer
                    Dim szReferral As String = String.Empty
                    ' Sentinel replies with exactly one parameter get the telephone number,
                    ' merchant number and terminal number from the transaction record placed
                    ' before the parameter text.
                    If m_objDevice.IsSentinel AndAlso m_objButtonReplyStatus.Parameters.Length = 1 Then
                        szReferral = szReferral & "Tel: " & m_objOciusTRecord.m_szAuthTelNo & vbCrLf
                        szReferral = szReferral & "MID: " & m_objOciusTRecord.m_szMerchantNumber & vbCrLf
                        szReferral = szReferral & "TID: " & m_objOciusTRecord.m_szTerminalNumber & vbCrLf
                    End If
                    ' Each non-empty parameter is added on its own line, followed by the amount
                    ' with two decimals. For example, parameters {"Ref 123", ""} and an amount of
                    ' 12.5 give "Ref 123", a line break, then "Value=12.50".
                    For iParam = 0 To m_objButtonReplyStatus.Parameters.Length - 1
                        szParam = m_objButtonReplyStatus.GetParameter(iParam)
                        If szParam IsNot Nothing AndAlso szParam.Length > 0 Then
                            szReferral &= szParam
                            szReferral &= vbCrLf
                        End If
                    Next
                    szReferral = szReferral & "Value=" & Format(m_dAmountToProcess, "#0.00")
                    SafeUpdateLabel(cUsrTxt.Txt("Voice Referral"), cUsrTxt.Txt("Call Auth Centre") & vbCrLf & szReferral)
                    If Not m_bKioskMode Then
                        ButtonText(1, "Authorise", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "Abort", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eCustomerNotPresentOptionSelectionRequired
                    SafeUpdateLabel(cUsrTxt.Txt("CNP"), cUsrTxt.Txt("Transaction Type"))
                    ButtonText(1, "Mail Order", eEnumButtonAction.eStandard, 1)
                    ButtonText(2, "Telephone Order", eEnumButtonAction.eStandard, 2)
                    SafeSetKeyPadVisible(True)

                Case cOciusStatusRec.eStatusIDs.eCustomerPresentNotPresentSelectionRequired
                    ' The heading is left blank here. In kiosk mode button 1 (Yes, customer
                    ' present) is chosen automatically.
                    SafeUpdateLabel("", cUsrTxt.Txt("Customer Present ?"))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Yes", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "No", eEnumButtonAction.eStandard, 2)
                        If Not m_objDevice.DisableCancelTransaction Then
                            ButtonText(3, "Cancel Transaction", eEnumButtonAction.eStandard, 3)
                        End If
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eUnsafeDownload
                    ' The heading shows the transaction record's error text, with the warning as
                    ' the body.
                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Only accept this downLoad if you know that it has been provided by commidea"))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Accept Download", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "Reject Download", eEnumButtonAction.eStandard, 2)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eContinueRequired
                    cLog.Log(m_szAppPath, m_eLogID, "SafeShowOciusButtons For eContinueRequired")
                    If Not TransactionSent() Then
                        cLog.Log(m_szAppPath, m_eLogID, "eContinueRequired Showing Service Not Allowed")
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    Dim szReceiptType As String = String.Empty
                    ' The receipt name comes from the stored reply's printer status. Any status
                    ' other than merchant or customer printing leaves it empty, so the #1 marker
                    ' in the prompt is filled with nothing.
                    Select Case m_objButtonReplyStatus.CurrentPrinterStatus
                        Case cOciusStatusRec.eStatusIDs.ePrintingMerchantReceipt
                            szReceiptType = cUsrTxt.Txt("Merchant")
                        Case cOciusStatusRec.eStatusIDs.ePrintingCustomerReceipt
                            szReceiptType = cUsrTxt.Txt("Customer")
                        Case Else
                            szReceiptType = String.Empty
                    End Select
                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Please Tear #1 Receipt", New String() {szReceiptType}))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Continue", eEnumButtonAction.eStandard, 1)
                        ButtonText(2, "Re-Print", eEnumButtonAction.eStandard, 2)
                        KeyPadControl1.TimeoutButton(1, 1, 30)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eOutOfPaperConfirmationRequired
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    ' In kiosk mode the out-of-paper notice is passed straight through by pressing
                    ' button 1 (Continue).
                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Out Of Paper"))
                    If Not m_bKioskMode Then
                        ButtonText(1, "Continue", eEnumButtonAction.eStandard, 1)
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 1
                    End If

                Case cOciusStatusRec.eStatusIDs.eGratuitySelectionRequired
                    If Not TransactionSent() Then
                        Prompt = "SERVICE NOT ALLOWED"
                        SafeShowOKButton(10)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("SERVICE NOT ALLOWED")
                        CloseThreads()
                        Return
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Gratuity"), cUsrTxt.Txt("Add Gratuity"))
                    If Not m_bKioskMode Then
                        ' Yes and No always take positions 1 and 2. Cancel and Prompt On PED move
                        ' up when earlier optional buttons are absent, but keep button numbers 3
                        ' and 4. For example, with cancelling disabled and PED prompting on,
                        ' Prompt On PED sits at position 3 with number 4.
                        Dim iGratuityButton As Integer = 0
                        iGratuityButton = iGratuityButton + 1
                        ButtonText(iGratuityButton, "Yes", eEnumButtonAction.eStandard, 1)
                        iGratuityButton = iGratuityButton + 1
                        ButtonText(iGratuityButton, "No", eEnumButtonAction.eStandard, 2)
                        If Not m_objDevice.DisableCancelTransaction Then
                            iGratuityButton = iGratuityButton + 1
                            ButtonText(iGratuityButton, "Cancel Transaction", eEnumButtonAction.eStandard, 3)
                        End If
                        If m_objDevice.m_bPromptForGratuityOnPED Then
                            iGratuityButton = iGratuityButton + 1
                            ButtonText(iGratuityButton, "Prompt On PED", eEnumButtonAction.eStandard, 4)
                        End If
                        SafeSetKeyPadVisible(True)
                    Else
                        iKioskButton = 2
                    End If
            End Select

            ' Kiosk mode presses the chosen button itself after a one-second sleep on the UI
            ' thread, passing the trace message on to HandleOnButton.
            If m_bKioskMode AndAlso iKioskButton > 0 Then
                Thread.Sleep(1000)
                HandleOnButton(iKioskButton, Nothing, szTraceMsg, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds or replaces one key in a single-row keypad and returns the key created by InitKey.
    ''' Position 1 resets the keypad to one column and one row and turns on SizeToFit, so each new
    ''' button set must start at position 1. iButtonNo is the value stored on the key and defaults
    ''' to 0 when omitted.
    ''' </summary>
    Private Function ButtonText(iButton As Long, szCaption As String, eButtonAction As eEnumButtonAction, Optional iButtonNo As Integer = 0) As Keypad.Keypadkey
        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.Rows = 1
            KeyPadControl1.ResetButtons()
            KeyPadControl1.SizeToFit = True
        End If
        ' The column count only grows, so it always matches the highest position added since the
        ' last reset. For example, adding positions 1, 2 and then 3 ends with three columns.
        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = CInt(iButton)
        End If
        Return KeyPadControl1.InitKey(CInt(iButton), 1, Me.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Standard,
                                                              szCaption, Nothing, CustomControl.Theme.ImagePosition.Middle, False, 1, String.Empty, eButtonAction, iButtonNo)

    End Function
    ''' <summary>
    ''' Like ButtonText but used with item data. Position 1 resets only the columns and buttons,
    ''' leaving Rows and SizeToFit as they were. The key's button number is its position, and
    ''' objItemData2 is attached to the new key.
    ''' </summary>
    Private Sub AddButton(iButton As Long, szCaption As String, eButtonAction As eEnumButtonAction, objItemData2 As Object)
        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If

        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = CInt(iButton)
        End If

        With KeyPadControl1.InitKey(CInt(iButton), 1, Me.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Standard,
                                                              szCaption, Nothing, CustomControl.Theme.ImagePosition.Middle, False, 1, String.Empty, eButtonAction, CInt(iButton))
            .m_objItemData2 = objItemData2
        End With
    End Sub

    ''' <summary>
    ''' Converts a missing currency symbol to an empty string, so FormatVal can test Length without
    ''' a null check.
    ''' </summary>
    Public ReadOnly Property CurrencySymbol As String
        Get
            If m_szCurrencySymbol Is Nothing Then
                Return String.Empty
            Else
                Return m_szCurrencySymbol
            End If
        End Get

    End Property

    ''' <summary>
    ''' Formats an amount with two decimals after the currency symbol. With a symbol, a negative
    ''' value is rebuilt with the minus sign first. For example, a symbol of "$" and -5 first gives
    ''' "$-5.00", which is then replaced by "-$5.00". Without a symbol, Format's own sign gives
    ''' "-5.00".
    ''' </summary>
    Private Function FormatVal(dValue As Double) As String
        Dim str As String
        str = (Me.CurrencySymbol & Format(dValue, "#0.00"))
        If Me.CurrencySymbol.Length > 0 Then
            If (dValue < 0) Then
                dValue = (dValue * -1)
                str = ("-" & Me.CurrencySymbol & Format(dValue, "#0.00"))
            End If
        End If

        Return (str)
    End Function


    ''' <summary>
    ''' True when the refund flag is set, or when a transaction is attached and marked as paid out.
    ''' With no transaction and no refund flag the result is False.
    ''' </summary>
    Private ReadOnly Property IsRefundType As Boolean
        Get
            If m_bIsRefund Then
                Return True
            Else
                'If this transaction is coming off of the tills page, it is possible
                'that we are processing a card payment, but the tills amount owed is negative
                If m_objTransaction IsNot Nothing AndAlso
                    m_objTransaction.IsPaidOut Then
                    Return True
                Else
                    Return False
                End If
            End If

        End Get
    End Property

End Class
