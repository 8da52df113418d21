' Reacts to status lines pushed over the Ocius status connection while the chip-and-pin popup is
' open. Each packet is split on carriage returns and each line is logged; TIMEOUT lines become a
' timeout button and the rest are decoded into a status record. A handled status updates the
' screen through the Safe label and button helpers, answers a keyed-entry prompt by sending a
' continue-transaction record on the transaction connection, or runs a logon on the logon
' connection. Form fields carry state between lines and packets: m_eLastStatus and
' m_bGotPastPinStage shape later branches, m_bLogonSent makes a Ready status wait for login, and
' the consecutive-login counter stops the handler on the fourth login-required line in a row.
Imports EposDatabase

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase




    '*************************************************************************
    ' DESCRIPTION:- Ocius Status has been updated to a new Status
    ' We'll update our screen for any messages that come throught
    ' 
    ' RETURNS:- Nothing
    '*************************************************************************
    Private Sub m_objOciusStatus_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objOciusStatus.onStatusDataRecieved
        ' One packet can hold several status lines separated by carriage returns. They are handled
        ' one after another in arrival order, so a later line sees any field changes made while
        ' handling an earlier one.
        Dim szRawSplit() As String = e.Data.Split(CChar(vbCr))
        Dim szRaw As String = String.Empty, szResult As String = String.Empty
        ' A single status record serves every line in the packet and is decoded into again for
        ' each one, so values read from it belong only to the current line.
        Dim objOciusStatusRec As New cOciusStatusRec()
        Dim szData As String = String.Empty

        ' Holds the reply from the logon send. It starts as no-error with empty data, so it is
        ' well defined even when the logon branch exits before anything is sent.
        Dim stReply As New TCP_REPLY_STRUCT
        stReply.eErrorCode = eTCPErrorCodes.eNOERROR
        stReply.Data = String.Empty
        If szRawSplit Is Nothing = True Then
            Exit Sub
        End If

        For Each szRaw In szRawSplit

            ' Empty pieces are skipped without logging or decoding. Example: "A" & vbCr & "B" &
            ' vbCr splits into "A", "B" and "", and only the first two are processed.
            If szRaw Is Nothing = True Then szRaw = String.Empty
            If szRaw.Length < 1 Then
                Continue For
            End If

            ' Every non-empty line is logged raw before it is interpreted, timeouts included, so
            ' the log shows exactly what arrived.
            cLog.Log(m_szAppPath, m_eLogID, "STAT: " & szRaw)

            ' TIMEOUT is matched case-insensitively through ToUpper. It is never decoded and
            ' leaves m_szLastStatusPacket and the logon counter untouched.
            If szRaw.ToUpper = "TIMEOUT" Then
                ' The timeout button is offered only while no transaction message has been
                ' received. Its second argument is 0 if this connection has not yet counted a
                ' packet (PacketCount zero) and 3 otherwise.
                If m_bGotTransMessage = False Then
                    If e.PacketCount = 0 Then
                        SafeShowTimeOutButton(True, 0)
                    Else
                        SafeShowTimeOutButton(True, 3)
                    End If
                End If
                Continue For
            End If

            ' Fills the record that the rest of the loop reads through StatusID, HandleMessage,
            ' Status, ParameterString and GetParameterByName.
            objOciusStatusRec.DecodeReply(szRaw)

            ' This check runs before the HandleMessage test, so it also applies to lines that are
            ' ignored later. It stops running once a result has been received.
            If m_bResultRecieved = False Then
                ' m_eLastStatus still holds the previous status here because it is updated further
                ' down. Example: CustomerReceiptRequired followed by PrintingCustomerReceipt on an
                ' Ocius system means the receipt prompt was answered, so its buttons are cleared
                ' and the receipt is marked printed.
                If m_objDevice.m_eEftSystem = cEFTDevices.eEFTSystem.eOCIUS AndAlso _
                   objOciusStatusRec.StatusID = cOciusStatusRec.eStatusIDs.ePrintingCustomerReceipt AndAlso _
                   m_eLastStatus = cOciusStatusRec.eStatusIDs.eCustomerReceiptRequired Then

                    Me.SafeClearOciusButtons()

                    m_bCustomerReceiptPrinted = True
                    SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Printing Customer Receipt"))

                End If
            End If


            ' Saved for every decoded line, whether handled or ignored. Empty lines and TIMEOUT
            ' lines never overwrite it.
            m_szLastStatusPacket = szRaw


            ' Counts login-required lines in a row across packets, and any other status resets it
            ' to zero, ignored ones included. Example: three in a row leave it at 3 and processing
            ' goes on; the fourth makes it 4 and trips the limit below.
            If objOciusStatusRec.StatusID = cOciusStatusRec.eStatusIDs.eLoginRequired Then
                m_iConsecuitiveLogonAttepts += 1
            Else
                m_iConsecuitiveLogonAttepts = 0
            End If

            ' At the limit the result is marked as an error and the whole handler returns, so any
            ' lines still left in this packet are never processed.
            If m_iConsecuitiveLogonAttepts > 3 Then
                SafeUpdateLabel("Error", "Max Logon Attempts Exceeded")
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = cUsrTxt.Txt("Max Logon Attempts Exceeded")
                SafeShowOKButton(20)
                Exit Sub
            End If

            ' When HandleMessage is False the line is only logged in the Else branch, and none of
            ' the state below (comms flag, counters, last status, last message) changes.
            If objOciusStatusRec.HandleMessage = True Then
                ' Buttons left from an earlier prompt are cleared before the new status is shown.
                ' If that prompt was for PED unavailable, they stay on screen.
                If m_objButtonReplyStatus IsNot Nothing Then
                    Select Case m_objButtonReplyStatus.StatusID
                        Case cOciusStatusRec.eStatusIDs.ePEDUnavailable
                            System.Threading.Thread.Sleep(0)
                        Case Else
                            SafeClearOciusButtons()
                    End Select
                End If
                ' Any handled status hides the timeout button, so it stays visible only while the
                ' status connection is silent or sending TIMEOUT.
                SafeShowTimeOutButton(False, 3)

                m_bGotComms = True
                ' m_iStatusCount counts handled lines only. The InitialisingPED branch reads it to
                ' limit how long its label is shown.
                m_iStatusCount += 1
                ' Ready is left out so that m_eLastStatus keeps the status seen before it. The
                ' customer-receipt check at the top of the loop compares against this value.
                If objOciusStatusRec.StatusID <> cOciusStatusRec.eStatusIDs.eReady Then
                    m_eLastStatus = objOciusStatusRec.StatusID
                End If
                ' Statuses fall into three groups. Prompt statuses hand the decoded record to
                ' SafeShowOciusButtons, informational ones only change the label, and the rest
                ' need local input or a logon. An Exit Select in any branch still reaches the
                ' m_eLastMessage update after this block.
                Select Case objOciusStatusRec.StatusID
                    Case cOciusStatusRec.eStatusIDs.eLicenceConfirm
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eSubmittingOfflineTxns
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Submitting OfflineTxns"))

                    Case cOciusStatusRec.eStatusIDs.eCardSchemeDoesNotAllowedKeyedTransaction
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("CardScheme Does Not Allowed Keyed Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eWaitingForDonation
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Waiting For Cardholder To Make Charitable Donation Decision"))

                    Case cOciusStatusRec.eStatusIDs.eReady
                        ' After a logon has been sent, Ready waits for the login record to report
                        ' LoggedIn. It polls up to 1500 times with a 1 ms sleep between polls, and
                        ' if login never completes the loop ends and Ready is handled anyway.
                        If m_bLogonSent Then
                            For ii As Integer = 1 To 1500
                                If m_objOciusLRecord.LoggedIn = True Then
                                    Exit For
                                End If
                                Threading.Thread.Sleep(1)
                            Next
                        End If

                        HandleTransactionReadyStatus()

                    Case cOciusStatusRec.eStatusIDs.eGratuitySelectionRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eConfirmAuthCode
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eLoginRequired
                        ' A logon is attempted only outside logout mode. In logout mode the Else
                        ' branch reports the logout instead.
                        If m_eMainMode <> cChipAndPin.enumChipPinMode.eLogout Then
                            ' With no login record, an account flagged invalid, or no logon
                            ' connection object, nothing is sent and the status only updates the
                            ' counters above.
                            If m_objOciusLRecord Is Nothing = True OrElse _
                                m_objOciusLRecord.InvalidAccount = True OrElse _
                                m_objOciusLogon Is Nothing = True Then
                                Exit Select
                            End If

                            ' The transaction connection is closed and the handler waits 1 second
                            ' before the logon connection is checked and reconnected. If the
                            ' reconnect still leaves it disconnected, the logon is abandoned for
                            ' this line.
                            If m_objOciusTransaction IsNot Nothing Then
                                If m_objOciusTransaction.IsConnected Then
                                    m_objOciusTransaction.Disconnect()
                                    System.Threading.Thread.Sleep(1000)
                                End If
                            End If
                            If m_objOciusLogon.IsConnected = False Then
                                m_objOciusLogon.Reconnect()
                            End If
                            If m_objOciusLogon.IsConnected = False Then
                                Exit Select
                            End If

                            ' Credentials set on the device take precedence. An empty user ID or
                            ' PIN falls back to the global ECR options, and each value is chosen
                            ' separately.
                            If m_objDevice.UserID.Length > 0 Then
                                m_objOciusLRecord.m_szUserID = m_objDevice.UserID
                            Else
                                m_objOciusLRecord.m_szUserID = gblOptions.cThisECR.OciusUserID
                            End If
                            If m_objDevice.PIN.Length > 0 Then
                                m_objOciusLRecord.m_szPIN = m_objDevice.PIN
                            Else
                                m_objOciusLRecord.m_szPIN = gblOptions.cThisECR.OciusUserPin
                            End If

                            ' New Transaction is added to the login record's main menu only when
                            ' the device allows new transactions. Select Bill and Logoff are added
                            ' on every logon attempt.
                            If m_objDevice.DisableNewTransaction = False Then
                                m_objOciusLRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eNewTransaction)
                            End If

                            m_objOciusLRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eSelectBill)
                            m_objOciusLRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eLogoff)

                            ' The counter already includes this line, so the first login-required
                            ' line in a run sees 1 and shows "Logging On". Further attempts keep
                            ' the existing label.
                            If m_iConsecuitiveLogonAttepts <= 1 Then
                                SafeUpdateLabel("", "Logging On")
                            End If

                            If m_objOciusLogon Is Nothing Then
                                Exit Select
                            End If
                            ' If the send fails, the label shows the reply data and the abort
                            ' button is offered. m_bLogonSent stays unchanged, so a following
                            ' Ready waits for login only if an earlier logon succeeded in sending.
                            stReply = m_objOciusLogon.SendLogon(m_objOciusLRecord, m_objDevice)
                            If stReply.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                'Error the abort which will deal with reprints and the like
                                SafeUpdateLabel("Error", stReply.Data)
                                SafeShowAbortButton()
                                Exit Select
                            Else
                                ' This flag makes the Ready branch wait for LoggedIn before
                                ' calling HandleTransactionReadyStatus.
                                m_bLogonSent = True
                            End If


                            If m_objOciusLogon.IsConnected = False Then
                                Exit Select
                            End If
                            ' After a successful login, the user ID and PIN that were used go to
                            ' SetUserPass on a new cEFTDevices for this device's EFT number. They
                            ' are also stored on m_objDevice as the last logged-in user.
                            If m_objOciusLRecord.LoggedIn = True Then

                                Dim objTmpDevice As New cEFTDevices


                                objTmpDevice.SetUserPass(m_objDevice.m_EFTNo, m_objOciusLRecord.m_szUserID, m_objOciusLRecord.m_szPIN)
                                m_objDevice.LastLoggedInUser = m_objOciusLRecord.m_szUserID
                                m_objDevice.LastLoggedInPass = m_objOciusLRecord.m_szPIN
                            End If
                            If m_objOciusLRecord.IsTerminate = True Then
                                ' Ocius no longer accepting connections so we'll terminate this connection
                                If m_objOciusLogon Is Nothing = False Then
                                    m_objOciusLogon.Disconnect()
                                End If
                                ' Of the terminate cases, only the "INVALID RECORD" logon error is
                                ' shown to the operator with an abort button. Any other terminate
                                ' just disconnects.
                                If m_objOciusLRecord.LogonError = "INVALID RECORD" Then
                                    SafeUpdateLabel("Error", m_objOciusLRecord.LogonError)
                                    SafeShowAbortButton()
                                End If

                            Else
                                ' When the login record is not terminating, the logon connection's
                                ' event watcher is started.
                                If m_objOciusLogon Is Nothing = False Then
                                    m_objOciusLogon.StartEventWatcher()
                                End If

                            End If
                            ' This 1.5 second pause runs on the handler's thread, so any remaining
                            ' lines in the packet wait behind it.
                            System.Threading.Thread.Sleep(1500)
                        Else
                            ' In logout mode a login-required status reports Logged Out and offers
                            ' the OK button, with no connection work.
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Logged Out"))
                            SafeShowOKButton(10)
                        End If


                    Case cOciusStatusRec.eStatusIDs.eStartingTransaction
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Processing Transaction"))
                        If m_objOciusStatus Is Nothing = False Then
                            ' Once a transaction starts, the status connection's TimeOutSeconds is
                            ' set to 120. The null check lets this branch run without a status
                            ' connection.
                            m_objOciusStatus.TimeOutSeconds = 120
                        End If
                    Case cOciusStatusRec.eStatusIDs.eMustInsertCard
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Must Insert Card"))

                    Case cOciusStatusRec.eStatusIDs.eDownloadingFile
                        ' Progress arrives as text such as "45%". The percent sign is stripped and
                        ' the rest converted, and anything that fails to convert counts as 0.
                        Dim szFileName As String = objOciusStatusRec.GetParameterByName("FILENAME")
                        Dim szPercent As String = objOciusStatusRec.GetParameterByName("Progress")
                        Dim lPercent As Long = 0
                        Dim szPer As String = szPercent.Replace("%", String.Empty)
                        Try
                            lPercent = CLng(szPer)
                        Catch ex As Exception
                            lPercent = 0
                        End Try
                        ' A repeated progress value skips the label update. m_lLastPerc changes
                        ' only after a new value has been shown, so "45%" twice redraws once.
                        If m_lLastPerc = lPercent Then
                            Exit Select
                        End If
                        ' A value below 1, such as the 0% at the start of a file, also clears any
                        ' buttons still on screen.
                        If lPercent < 1 Then SafeClearOciusButtons()
                        SafeUpdateLabel("Download", "Downloading File " & szFileName & " " & szPercent)
                        ' The raw text is compared with "100%", not the parsed number, so
                        ' "Download Complete" replaces the progress label only for that exact
                        ' text.
                        If szPercent = "100%" Then
                            SafeUpdateLabel("Wait", "Download Complete")
                        End If
                        m_lLastPerc = lPercent

                    Case cOciusStatusRec.eStatusIDs.eDownloadComplete
                        SafeUpdateLabel("Download", "Download Complete")

                    Case cOciusStatusRec.eStatusIDs.eRestartAfterSoftwareUpdate
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.ePerformingDownload
                        SafeUpdateLabel("Download", "Performing Download")


                    Case cOciusStatusRec.eStatusIDs.eCardInserted
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Card Inserted"))

                    Case cOciusStatusRec.eStatusIDs.ePresentCard
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eConfirmingTxn
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Confirming Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eFinalResultReceived
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Please Wait"))


                    Case cOciusStatusRec.eStatusIDs.eCardProcessing
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Card Processing"))


                    Case cOciusStatusRec.eStatusIDs.ePinEntry
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eProcessingTxn
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Processing Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eTransactionCancelled
                        ' Verifone Engage devices just show the status text and keep waiting.
                        ' Other devices set the result to an error with "Transaction Cancelled"
                        ' and offer the OK button.
                        If m_objDevice.IsVerifoneEngage = True Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), objOciusStatusRec.Status)
                        Else
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Transaction Cancelled")
                            SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                            SafeShowOKButton(20)
                        End If

                    Case cOciusStatusRec.eStatusIDs.eRiskManagementComplete
                        ' m_bGotPastPinStage is set here and on AuthorisingTxn. The CardRemoved
                        ' branch reads it to choose its message.
                        m_bGotPastPinStage = True
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Pin Has Been Entered"))

                    Case cOciusStatusRec.eStatusIDs.eRejectingTxn
                        ' Sets the transaction record's error to "VOID" before the rejection is
                        ' shown.
                        m_objOciusTRecord.TransactionError = "VOID"
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Rejecting Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eAuthorisingTxn
                        m_bGotPastPinStage = True
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Authorising Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eRemoveCard
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Please Remove Card"))

                    Case cOciusStatusRec.eStatusIDs.eWaitingForResult
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Waiting For Authorisation"))

                    Case cOciusStatusRec.eStatusIDs.eAuthResultReceived
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Authorisation Result Received"))

                    Case cOciusStatusRec.eStatusIDs.eCardRemoved
                        ' Sentinel devices show "Card Removed" every time. Other devices ask for
                        ' the card to be inserted until a pin-stage status has arrived, so a
                        ' removal early in the transaction reads as a request for the card.
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Card Removed"))
                        Else
                            If m_bGotPastPinStage = False Then
                                SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Insert Card"))
                            Else
                                SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Card Removed"))
                            End If
                        End If

                    Case cOciusStatusRec.eStatusIDs.ePrintingMerchantReceipt
                        m_bMerchantReceiptPrinted = True
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Printing Merchant Receipt"))

                    Case cOciusStatusRec.eStatusIDs.ePrintingCustomerReceipt
                        ' Sets the same flag as the receipt check at the top of the loop, so the
                        ' flag ends up set whichever path sees this status.
                        m_bCustomerReceiptPrinted = True
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Printing Customer Receipt"))

                    Case cOciusStatusRec.eStatusIDs.eKeyInCardDetails
                        ' Sentinel devices show the keyed-entry prompt as buttons. Other devices
                        ' go to EnterCardDetails.
                        If m_objDevice.IsSentinel Then
                            SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")
                        Else
                            EnterCardDetails()
                        End If


                    Case cOciusStatusRec.eStatusIDs.eCustomerPresentNotPresentSelectionRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")


                    Case cOciusStatusRec.eStatusIDs.eExpiryDateRequired
                        ' Sentinel devices take the value on the PED and only the label changes.
                        ' Other devices open a modal entry form on this thread, which holds up the
                        ' remaining lines until it closes.
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter Expiry Date On PED"))
                        Else
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim objEntry As frmOciusEntry = Nothing
                            objEntry = New frmOciusEntry("Enter Expiry Date", False)
                            objEntry.TopMost = True
                            ' Setting both the maximum and minimum length to 4 asks for exactly
                            ' four characters.
                            objEntry.MaxEntryLength = 4
                            objEntry.MinEntryLength = 4
                            objEntry.BringToFront()
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szResult = objEntry.ReturnString
                            Else
                                szResult = String.Empty
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            ' An empty result, which is what a cancelled dialog leaves, sends a
                            ' cancel record. After a cancel, EnterCardDetails is called to begin
                            ' card entry again.
                            If szResult.Length > 0 Then
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eEXPIRYDATE, szResult)
                            Else
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If

                            If m_objOciusTransaction IsNot Nothing Then
                                ' The answer goes out on the transaction connection as a
                                ' continue-transaction record built for this device. With no
                                ' transaction connection, nothing is sent.
                                m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                            End If
                            If objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction Then
                                EnterCardDetails()
                            End If
                        End If


                    Case cOciusStatusRec.eStatusIDs.eContinueRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eOutOfPaperConfirmationRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eUnsafeDownload
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eUnexpectedLogin
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")
                    Case cOciusStatusRec.eStatusIDs.eServerConnectionFailed
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eInvalidCard
                        SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Invalid Card"))

                    Case cOciusStatusRec.eStatusIDs.eCustomerNotPresentOptionSelectionRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eAVSHouseNumberRequired
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter House Number On PED"))
                        Else
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim bCancel As Boolean = False
                            Dim objEntry As frmOciusEntry = Nothing
                            objEntry = New frmOciusEntry("Enter House Number", False)
                            objEntry.TopMost = True
                            ' Up to six characters are accepted, with no minimum length set.
                            objEntry.MaxEntryLength = 6
                            objEntry.BringToFront()
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szResult = objEntry.ReturnString
                            Else
                                szResult = String.Empty
                                bCancel = True
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            ' Unlike the expiry date, a cancel here is decided only by the dialog
                            ' result. An OK with an empty entry sends keyed entry with an empty
                            ' house number.
                            If bCancel = False Then
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eAVSHOUSE, szResult)
                            Else
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If

                            If m_objOciusTransaction Is Nothing = False Then
                                m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                            End If

                        End If

                    Case cOciusStatusRec.eStatusIDs.eSwipeCard
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eAVSPostCodeRequired
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter Numeric Digits Of Their Post Code"))
                        Else
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim bCancel As Boolean = False
                            Dim objEntry As frmOciusEntry = Nothing
                            ' This prompt alone passes True as the second constructor argument,
                            ' and it accepts up to seven characters.
                            objEntry = New frmOciusEntry("Enter Postcode", True)
                            objEntry.TopMost = True
                            objEntry.MaxEntryLength = 7
                            objEntry.BringToFront()
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szResult = objEntry.ReturnString
                            Else
                                szResult = String.Empty
                                bCancel = True
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            If bCancel = False Then
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eAVSPOSTCODE, szResult)
                            Else
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If
                            If m_objOciusTransaction Is Nothing = False Then
                                m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                            End If

                        End If


                    Case cOciusStatusRec.eStatusIDs.eCSCRequired
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter CV2/CSC On PED"))
                        Else
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim bAsk As Boolean = True
                            Dim objEntry As frmOciusEntry
                            ' The CSC prompt sends its answer record once the operator confirms
                            ' it. Cancel sends a cancel record and closes the prompt.
                            Do While bAsk = True
                                ' OK sets bAsk to False, which ends the Do While after one pass,
                                ' and cancel sets it to True and leaves through Exit Do. Either
                                ' way the body runs once and sends exactly one record.
                                objEntry = Nothing

                                objEntry = New frmOciusEntry("Enter CV2/CSC", False)
                                objEntry.TopMost = True
                                ' Up to three characters are accepted, with no minimum length set.
                                objEntry.MaxEntryLength = 3
                                objEntry.BringToFront()
                                objEntry.ShowDialog()
                                If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                    szResult = objEntry.ReturnString
                                    bAsk = False
                                Else
                                    szResult = String.Empty
                                    bAsk = True
                                End If
                                objEntry.Dispose()
                                objEntry = Nothing
                                If bAsk = False Then
                                    objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                    objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eCSC, szResult)
                                Else
                                    objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                                End If
                                If m_objOciusTransaction Is Nothing = False Then
                                    m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                                End If
                                If bAsk = True Then Exit Do
                            Loop
                        End If

                    Case cOciusStatusRec.eStatusIDs.eVoiceReferral
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")


                    Case cOciusStatusRec.eStatusIDs.eWaitingForGratuity
                        SafeClearOciusButtons()
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Waiting For Gratuity On PED"))

                    Case cOciusStatusRec.eStatusIDs.eInitialisingPED
                        ' Once a result has been received this status changes nothing on screen.
                        If m_bResultRecieved = True Then Exit Select
                        ' m_iStatusCount already includes this line, so the label appears only for
                        ' the first nine handled lines. Example: on the tenth the count is 10 and
                        ' the label is left alone.
                        If m_iStatusCount < 10 Then
                            SafeUpdateLabel(cUsrTxt.Txt("Wait"), cUsrTxt.Txt("Initializing PED"))
                        End If

                    Case cOciusStatusRec.eStatusIDs.eSignatureConfirmationRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eWaitingForCashback
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eGratuityBeingEntered
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Gratuity Being Entered"))


                    Case cOciusStatusRec.eStatusIDs.eUpdatingPED
                        Dim szFileName As String = objOciusStatusRec.GetParameterByName("FILENAME")
                        Dim szPercent As String = objOciusStatusRec.GetParameterByName("Progress")
                        ' Unlike DownloadingFile, every update clears the buttons and redraws with
                        ' no check for a repeated percentage. The file name and percent fill the
                        ' #1 and #2 markers of the translated text.
                        SafeClearOciusButtons()
                        SafeUpdateLabel(cUsrTxt.Txt("Wait"), cUsrTxt.Txt("Updating PED #1 #2", szFileName, szPercent))
                        ' The exact text "100%" swaps the progress label for the reboot message.
                        If szPercent = "100%" Then
                            SafeUpdateLabel(cUsrTxt.Txt("Wait"), cUsrTxt.Txt("Waiting For PinPad To Reboot"))
                        End If

                    Case cOciusStatusRec.eStatusIDs.eStartDateRequired
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter Start Date On PED"))
                        Else
                            ' Works like the expiry prompt, taking exactly four characters, but a
                            ' cancel sends the cancel record without calling EnterCardDetails.
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim objEntry As frmOciusEntry = Nothing
                            objEntry = New frmOciusEntry("Start Date", False)
                            objEntry.TopMost = True
                            objEntry.MaxEntryLength = 4
                            objEntry.MinEntryLength = 4
                            objEntry.BringToFront()
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szResult = objEntry.ReturnString
                            Else
                                szResult = String.Empty
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            If szResult.Length > 0 Then
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eSTARTDATE, szResult)
                            Else
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If

                            If m_objOciusTransaction IsNot Nothing Then
                                m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                            End If
                        End If

                    Case cOciusStatusRec.eStatusIDs.eRequestingReport
                        ' Maps the report requested by this form to a display name. A report
                        ' number not listed here leaves the name empty in the "Requesting Report"
                        ' message.
                        Dim szTmpRpTyp As String = String.Empty
                        Select Case m_eReportNo
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eZREPORT
                                szTmpRpTyp = "Z Report"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eXREPORT
                                szTmpRpTyp = "X Report"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eTRANSREPORT
                                szTmpRpTyp = "Transaction Report"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eQREPORT
                                szTmpRpTyp = "Q Report"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eLAST_PRINTED_REPORT
                                szTmpRpTyp = "Last Printed Report"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eCUST_RECEIPT_REPRINT
                                szTmpRpTyp = "Customer Receipt Reprint"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eOFFLINE_TRANS
                                szTmpRpTyp = "OffLine Transactions"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.ePRODUCT_LIST
                                szTmpRpTyp = "Product List"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSYSTEM_INFO
                                szTmpRpTyp = "System Info"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eLIVE_STORE_REPORT
                                szTmpRpTyp = "Live Store"
                            Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSESSION_REPORT
                                szTmpRpTyp = "Session Report"
                        End Select
                        SafeUpdateLabel(cUsrTxt.Txt("Report"), cUsrTxt.Txt("Requesting Report #1", szTmpRpTyp))

                    Case cOciusStatusRec.eStatusIDs.ePEDUnavailable
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eContactTxnRequired
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Insert Card"))

                    Case cOciusStatusRec.eStatusIDs.eRetryDownload
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eChangeCard
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Waiting For Customer To Decide") & vbCrLf & cUsrTxt.Txt("Whether To Use A Different Card"))

                    Case cOciusStatusRec.eStatusIDs.ePINEntered
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Pin Entered"))

                    Case cOciusStatusRec.eStatusIDs.eCardDataRetrieval
                        Threading.Thread.Sleep(0)

                    Case cOciusStatusRec.eStatusIDs.eMerchantReceipt
                        ' With buffered printing, the receipt's parameter string and status text
                        ' go to HandleXMLPrinting. Otherwise only the status text is shown; the
                        ' customer receipt below is handled the same way.
                        If m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.eBuffered Then
                            HandleXMLPrinting(objOciusStatusRec.ParameterString, objOciusStatusRec.Status, True)
                        Else
                            SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), objOciusStatusRec.Status)
                        End If

                    Case cOciusStatusRec.eStatusIDs.eCustomerReceipt
                        If m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.eBuffered Then
                            HandleXMLPrinting(objOciusStatusRec.ParameterString, objOciusStatusRec.Status, True)
                        Else
                            SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), objOciusStatusRec.Status)
                        End If

                    Case cOciusStatusRec.eStatusIDs.eCardPresented
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Card Presented"))

                    Case cOciusStatusRec.eStatusIDs.eCardSwiped
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Card Swiped"))

                    Case cOciusStatusRec.eStatusIDs.ePinBlocked
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Pin Blocked"))

                    Case cOciusStatusRec.eStatusIDs.eCancellingTransaction
                        SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), cUsrTxt.Txt("Cancelling Transaction"))

                    Case cOciusStatusRec.eStatusIDs.eInvalidAmount
                        SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Invalid Amount"))
                    Case cOciusStatusRec.eStatusIDs.eMerchantReferenceRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eTransactionTypeNotAllowed
                        SafeUpdateLabel(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Transaction Type Not Allowed"))


                    Case cOciusStatusRec.eStatusIDs.eRegisterForAccountOnFileDecision
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.eCustomerReceiptRequired
                        SafeShowOciusButtons(objOciusStatusRec, "onStatusDataRecieved")

                    Case cOciusStatusRec.eStatusIDs.ePrintingReport
                        SafeUpdateLabel(cUsrTxt.Txt("Report"), cUsrTxt.Txt("Printing Report"))

                    Case cOciusStatusRec.eStatusIDs.eXMLReportData

                        ' With buffered printing this status does nothing here. Other printing
                        ' modes show the status text.
                        If m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.eBuffered Then
                        Else
                            SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), objOciusStatusRec.Status)
                        End If

                    Case cOciusStatusRec.eStatusIDs.eIssueNumberRequired
                        If m_objDevice.IsSentinel Then
                            SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Enter Issue Number On PED"))
                        Else
                            Dim objAns As New cOciusContinueTransactionRecord
                            Dim objEntry As frmOciusEntry = Nothing
                            ' The issue number accepts one to three characters. An empty result
                            ' from a cancelled dialog sends a cancel record.
                            objEntry = New frmOciusEntry("Issue Number", False)
                            objEntry.TopMost = True
                            objEntry.MaxEntryLength = 3
                            objEntry.MinEntryLength = 1
                            objEntry.BringToFront()
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szResult = objEntry.ReturnString
                            Else
                                szResult = String.Empty
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            If szResult.Length > 0 Then
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
                                objAns.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eISSUENUMBER, szResult)
                            Else
                                objAns.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
                            End If

                            If m_objOciusTransaction Is Nothing = False Then
                                m_objOciusTransaction.SendTCPData(objAns.SendString(m_objDevice), False, m_eLogID)
                            End If
                        End If

                    Case cOciusStatusRec.eStatusIDs.eCardAppSelection
                        SafeUpdateLabel(cUsrTxt.Txt("Processing"), cUsrTxt.Txt("Select Card Type On PED"))

                    ' A status with no branch changes nothing on screen but still updates
                    ' m_eLastMessage below.
                    Case Else
                        'Status Which App Doesn't know how to handle
                End Select

                ' m_eLastMessage records every handled status, Ready included, unlike
                ' m_eLastStatus.
                m_eLastMessage = objOciusStatusRec.StatusID
            Else
                ' Ignored lines leave no trace except this log entry with their status ID and
                ' text.
                cLog.Log(m_szAppPath, m_eLogID, "OnStatusDataRecieved Ignore Message: " & objOciusStatusRec.StatusID & " - " & objOciusStatusRec.Status)
            End If
        Next
    End Sub

End Class
