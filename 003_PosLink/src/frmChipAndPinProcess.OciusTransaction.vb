' Drives the terminal side of the chip-and-pin popup over the m_objOciusTransaction connection: it
' asks for a keyed card number, sends the command that fits m_eMainMode when the terminal reports
' it is ready, and prints XML receipts. All three methods work on the same form fields:
' m_objOciusTransaction (the connection), m_objOciusTRecord (the transaction record), m_objDevice
' (device settings) and m_eLogID (logging). HandleTransactionReadyStatus can run more than once
' for one job. On the first run a "sent" flag on the connection is false, so it sends the command.
' Once that flag is set, later runs only read any waiting reply and show the OK or Abort button.
' EnterCardDetails and HandleXMLPrinting answer the terminal by sending a
' cOciusContinueTransactionRecord over the same connection.
Imports EposDatabase
Imports EposDatabase.FunctionFlags

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Private Variables"

    'Ocius Variables

#End Region

#Region "Private Routines"

#Region "cOciusTCPTransaction Event Handlers and Private Routines"

    ''' <summary>
    ''' Asks the operator for a card number in a modal entry form, then answers the terminal with
    ''' one continue-transaction record. A non-empty entry becomes a keyed-entry action carrying the
    ''' number as the eCARDNUMBER parameter. An empty entry becomes a cancel action. If
    ''' m_objOciusTransaction is Nothing, nothing is sent, but the "Cancelling Transaction" label is
    ''' still shown for an empty entry.
    ''' </summary>
    Private Sub EnterCardDetails()
        'Display data entry box
        Dim frmE As frmOciusEntry = Nothing
        Dim objCommand As New cOciusContinueTransactionRecord
        Dim szCardNumber As String = String.Empty

        frmE = New frmOciusEntry("Enter Card Number", False)
        ' TopMost and BringToFront keep the entry form above the popup. ShowDialog blocks here
        ' until the operator closes it.
        frmE.TopMost = True
        frmE.MinEntryLength = 8
        frmE.BringToFront()
        frmE.ShowDialog()
        ' Any result other than OK, such as Cancel or closing the form, leaves the number empty
        ' and leads to the cancel branch below.
        If frmE.DialogResult = Windows.Forms.DialogResult.OK Then
            szCardNumber = frmE.ReturnString
        Else
            szCardNumber = String.Empty
        End If

        ' ReturnString has already been copied into szCardNumber, so the form can be disposed
        ' before the number is used.
        frmE.Dispose()
        frmE = Nothing
        If szCardNumber.Length > 0 Then
            objCommand.ActionID = cOciusContinueTransactionRecord.eActionIDs.eKeyedEntryRequired
            objCommand.AddParameter(cOciusContinueTransactionRecord.cParam.eNumParams.eCARDNUMBER, szCardNumber)
        Else
            SafeUpdateLabel(String.Empty, "Cancelling Transaction")
            objCommand.ActionID = cOciusContinueTransactionRecord.eActionIDs.eCancelTransaction
        End If
        ' The record is built in both branches, but SendString renders it for m_objDevice and it
        ' is sent only when a connection object exists.
        If m_objOciusTransaction IsNot Nothing Then
            m_objOciusTransaction.SendTCPData(objCommand.SendString(m_objDevice), False, m_eLogID)
        End If

    End Sub

    ''' <summary>
    ''' Sends whatever command the current m_eMainMode needs and returns the reply from that send.
    ''' Every branch checks a flag on m_objOciusTransaction first (TransactionSent,
    ''' IntegrationCommandsSent, ReportCommandSent, LogoutCommandSent or OffLineCommandSent), so a
    ''' command is sent once and later calls switch to reading replies. If a branch sends nothing,
    ''' the initial objReply is returned. An unlisted mode returns eSpecificError, so callers should
    ''' check eErrorCode rather than assume success.
    ''' </summary>
    Private Function HandleTransactionReadyStatus() As TCP_REPLY_STRUCT

        Dim objReply As New TCP_REPLY_STRUCT
        ' objReply starts as Nothing, so every path that sends nothing returns this default value.
        objReply = Nothing
        Dim bPrompt As Boolean = True
        ' bPrompt is false for devices where IsVerifoneEngage is true. It is passed only to the
        ' integration, report and offline commands, never to the transaction sends or to logout.
        If m_objDevice.IsVerifoneEngage Then bPrompt = False
        Select Case m_eMainMode
            ' Token check without a sale. The record is set to account verification, and the
            ' modifier depends on the amount. For example, m_dAmountToProcess = 0 gives
            ' eNoSpecialHandling, and 12.50 gives eAuthoriseOnlyPreAuth. eRegister is used in both
            ' cases.
            Case cChipAndPin.enumChipPinMode.eGetTokenVerificationOnly
                'Ok to send a PRESENT CARD
                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.TransactionSent = False Then
                        SafeUpdateLabel("Token", "Sending Transaction")
                        ' Reconnect is called only when the link is down, so a live connection is
                        ' reused rather than reopened.
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        m_objOciusTRecord.SetTransType(cOciusTRecord.eTransactionType.eAccountVerification)
                        If m_dAmountToProcess = 0 Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister
                        Else
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eAuthoriseOnlyPreAuth
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister
                        End If
                        ' The two False arguments sit where the eTransaction branch passes
                        ' PromptForCashBack and m_bPromptForGratuityOnPOS. Token modes therefore
                        ' never pass those prompts on. The sequence number is regenerated on each
                        ' send from the business date, location and ECR number.
                        objReply = m_objOciusTransaction.SendTransactionDirectLink(m_dAmountToProcess, m_objTransaction.GenerateVerifoneSeqNo(m_dtBusDate, m_szLocation, m_iThisEcrNo), m_objOciusTRecord, m_objDevice, m_bCNP, m_objGotCardDetails, False, False, m_bSuppressEFTGratuity, m_bSuppressEFTCharitableDonation, m_objDevice.m_bPromptForGratuityOnPED)
                        ' There are three outcomes. An error shows the reply data with an Abort
                        ' button. A record marked IsTerminate is disconnected. Only a clean,
                        ' non-terminating send starts the event watcher.
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        ElseIf m_objOciusTRecord.IsTerminate = True Then
                            m_objOciusTransaction.Disconnect()
                        Else
                            m_objOciusTransaction.StartEventWatcher()
                        End If
                    End If
                End If
            ' Same flow as the verification branch, with two differences. SetTransType is not
            ' called, so the record keeps whatever transaction type it already carries. A zero
            ' amount registers with eRegisterOnly instead of eRegister. For example, 0 gives
            ' eNoSpecialHandling with eRegisterOnly, while 5.00 gives eAuthoriseOnlyPreAuth with
            ' eRegister.
            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue
                'Ok to send a PRESENT CARD
                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.TransactionSent = False Then
                        SafeUpdateLabel("Token", "Sending Transaction")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        If m_dAmountToProcess = 0 Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegisterOnly
                        Else
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eAuthoriseOnlyPreAuth
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister
                        End If
                        objReply = m_objOciusTransaction.SendTransactionDirectLink(m_dAmountToProcess, m_objTransaction.GenerateVerifoneSeqNo(m_dtBusDate, m_szLocation, m_iThisEcrNo), m_objOciusTRecord, m_objDevice, m_bCNP, m_objGotCardDetails, False, False, m_bSuppressEFTGratuity, m_bSuppressEFTCharitableDonation, m_objDevice.m_bPromptForGratuityOnPED)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        ElseIf m_objOciusTRecord.IsTerminate = True Then
                            m_objOciusTransaction.Disconnect()
                        Else
                            m_objOciusTransaction.StartEventWatcher()
                        End If
                    End If
                End If
            ' Sale mode. Unlike the token branches, it shows no "Sending" label and passes the
            ' device's cashback and POS gratuity prompt settings through.
            Case cChipAndPin.enumChipPinMode.eTransaction
                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.TransactionSent = False Then
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendTransactionDirectLink(m_dAmountToProcess, m_objTransaction.GenerateVerifoneSeqNo(m_dtBusDate, m_szLocation, m_iThisEcrNo), m_objOciusTRecord, m_objDevice, m_bCNP, m_objGotCardDetails, m_objDevice.PromptForCashBack, m_objDevice.m_bPromptForGratuityOnPOS, m_bSuppressEFTGratuity, m_bSuppressEFTCharitableDonation, m_objDevice.m_bPromptForGratuityOnPED)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        Else
                            If m_objOciusTransaction IsNot Nothing Then
                                If m_objOciusTRecord.IsTerminate = True Then
                                    m_objOciusTransaction.Disconnect()
                                Else
                                    m_objOciusTransaction.StartEventWatcher()
                                End If
                            End If
                        End If
                    Else
                        'show abort button if cancel has not been pressed.
                        If m_eLastStatus = cOciusStatusRec.eStatusIDs.ePresentCard Then
                            ' Reached only when the transaction was already sent and the last
                            ' status was ePresentCard; any other status leaves the screen
                            ' unchanged. A missing record, or one that already has its final
                            ' result, also leaves the screen as it is.
                            If m_objOciusTRecord Is Nothing Then
                            ElseIf m_objOciusTRecord.GotFinalResult Then
                                'Do not show anything else
                            Else
                                If m_objOciusTransaction IsNot Nothing Then
                                    If m_objOciusTransaction.TransactionCancelled Then
                                        ' A cancelled transaction is written into m_objResult as
                                        ' an error with the translated text before the label is
                                        ' shown. The caller therefore sees the cancel in the
                                        ' result as well as on screen.
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = cUsrTxt.Txt("Transaction Cancelled")
                                        SafeUpdateLabel("Error", m_objResult.ErrorText)
                                        SafeShowOKButton(20)
                                    Else
                                        SafeShowAbortButton()
                                    End If
                                Else
                                    SafeShowAbortButton()
                                End If
                            End If
                        End If
                    End If
                End If

            ' Offline mode. The first call sends the "OLS," integration command. Once
            ' IntegrationCommandsSent is true, later calls take the reply path. This flag is
            ' shared with eOciusCheckForUpdate.
            Case cChipAndPin.enumChipPinMode.eSendOffLineTransactions
                'send OFFLINE report

                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.IntegrationCommandsSent = False Then
                        SafeUpdateLabel("Transaction", "Sending OffLine Command")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendIntegrationCommand("OLS,", bPrompt)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        End If
                    Else
                        ' GetReply is called only when data is waiting. A negative ErrorNumberCode
                        ' shows "Error"; zero or above shows the completion label, with ErrorText
                        ' in both cases. The OK button appears whether or not a reply was read or
                        ' parsed cleanly.
                        If m_objOciusTransaction.Available > 0 Then
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Report Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If
            ' Same send-then-read pattern as the offline branch, but it sends the "UPDAPP,"
            ' command and reports "Command Complete".
            Case cChipAndPin.enumChipPinMode.eOciusCheckForUpdate
                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.IntegrationCommandsSent = False Then
                        SafeUpdateLabel("Transaction", "Sending Check For Update")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendIntegrationCommand("UPDAPP,", bPrompt)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        End If
                    Else
                        If m_objOciusTransaction.Available > 0 Then
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Command Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If

            ' Reprint mode, gated by ReportCommandSent. On a clean send, the keypad is hidden and
            ' "Printing...." is shown. The refresh before Sleep makes the label appear before the
            ' calling thread blocks for one second.
            Case cChipAndPin.enumChipPinMode.eReprintEFTReceipt
                'send REPRINT Command

                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.ReportCommandSent = False Then
                        SafeUpdateLabel("Transaction", "Sending RePrint Command")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendReportCommand(m_eReportNo, bPrompt)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        Else
                            SafeSetKeyPadVisible(False)
                            SafeUpdateLabel("Status", "Printing....")
                            SafeRefresh()
                            System.Threading.Thread.Sleep(1000)
                        End If
                    Else
                        If m_objOciusTransaction.Available > 0 Then
                            ' This branch waits with GetReply(5); the other reply reads in this
                            ' method pass 20.
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(5)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Report Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If

            ' Report mode. It runs the same steps as reprint, with a "Processing...." label, and
            ' reads its reply with GetReply(20).
            Case cChipAndPin.enumChipPinMode.eEFTReport
                'Ok to send REPORT command

                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.ReportCommandSent = False Then
                        SafeUpdateLabel("Transaction", "Sending Report Command")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendReportCommand(m_eReportNo, bPrompt)

                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        Else
                            SafeSetKeyPadVisible(False)
                            SafeUpdateLabel("Status", "Processing....")
                            SafeRefresh()
                            System.Threading.Thread.Sleep(1000)
                        End If
                    Else
                        If m_objOciusTransaction.Available > 0 Then
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Report Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If

            ' Logout does not wait for a second call. After a clean send it checks for a reply at
            ' once and shows the OK button in the same call. SendLogoutCommand takes no prompt
            ' flag.
            Case cChipAndPin.enumChipPinMode.eLogout

                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.LogoutCommandSent = False Then
                        SafeUpdateLabel("Transaction", "Sending Logout")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        objReply = m_objOciusTransaction.SendLogoutCommand()
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        Else
                            ' If the reply has not arrived by this point, nothing is read. The OK
                            ' button is still shown, and the else branch reads any reply on a
                            ' later call.
                            If m_objOciusTransaction.Available > 0 Then
                                Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                                If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                    If objR1.ErrorNumberCode < 0 Then
                                        SafeUpdateLabel("Error", objR1.ErrorText)
                                    Else
                                        SafeUpdateLabel("Command Complete", objR1.ErrorText)
                                    End If
                                End If
                            End If
                            SafeShowOKButton(20)
                        End If
                    Else
                        If m_objOciusTransaction.Available > 0 Then
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Command Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If

            ' Offline-mode setting. It follows the same send-and-read-at-once pattern as logout,
            ' but is gated by OffLineCommandSent.
            Case cChipAndPin.enumChipPinMode.eOciusSetOffLineMode

                If m_objOciusTransaction IsNot Nothing Then
                    If m_objOciusTransaction.OffLineCommandSent = False Then
                        SafeUpdateLabel("Transaction", "Sending Set OffLine")
                        If m_objOciusTransaction.IsConnected = False Then
                            m_objOciusTransaction.Reconnect()
                        End If
                        ' CInt rounds the amount to the nearest whole number, with halves going to
                        ' the even value. For example, 2.5 becomes 2, 3.5 becomes 4, and 7.2
                        ' becomes 7.
                        objReply = m_objOciusTransaction.SendOffLineCommand(CInt(m_dAmountToProcess), bPrompt)
                        If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                            SafeUpdateLabel("Error", objReply.Data)
                            SafeShowAbortButton()
                        Else
                            If m_objOciusTransaction.Available > 0 Then
                                Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                                If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                    If objR1.ErrorNumberCode < 0 Then
                                        SafeUpdateLabel("Error", objR1.ErrorText)
                                    Else
                                        SafeUpdateLabel("Command Complete", objR1.ErrorText)
                                    End If
                                End If
                            End If
                            SafeShowOKButton(20)
                        End If
                    Else
                        If m_objOciusTransaction.Available > 0 Then
                            Dim objR1 As TCP_REPLY_STRUCT = m_objOciusTransaction.GetReply(20)
                            If objR1.eErrorCode = eTCPErrorCodes.eNoError Then
                                If objR1.ErrorNumberCode < 0 Then
                                    SafeUpdateLabel("Error", objR1.ErrorText)
                                Else
                                    SafeUpdateLabel("Command Complete", objR1.ErrorText)
                                End If
                            End If
                        End If
                        SafeShowOKButton(20)
                    End If
                End If

            ' An unlisted mode sends nothing and flags eSpecificError on the returned reply.
            Case Else
                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
        End Select

        ' In handled modes where the flag was already set, this is still the initial default. Only
        ' send calls replace objReply.
        Return objReply

    End Function
    ''' <summary>
    ''' Prints a receipt from a terminal message of the form "XML=&lt;payload&gt;"; messages without
    ''' that prefix, or with an empty payload, are ignored. The payload is kept in
    ''' m_szLastReceiptXML and decoded into a cEFTReceipt. It is then printed on the ECR receipt
    ''' printer only if CreateVerifoneReceipt returns True. When bSendContine is set and the receipt
    ''' needs a signature, a continue action is sent back to the terminal.
    ''' </summary>
    Private Sub HandleXMLPrinting(ByVal szXMLString As String, ByVal szMessage As String, ByVal bSendContine As Boolean)
        Dim szX As String = szXMLString
        'Turn the XML commands into a receipt & print it
        If szX.ToUpper.StartsWith("XML=") = True Then
            ' Mid is 1-based, so starting at 5 drops the four-character prefix. For example,
            ' "XML=<R/>" becomes "<R/>". It reads from the original string, which the uppercase
            ' check did not change.
            szX = Mid(szXMLString, 5)
            If szX.Length > 0 Then 'String has something in it
                ' The raw payload is stored before decoding or printing, so it is kept even if the
                ' print step below is skipped.
                m_szLastReceiptXML = szX
                SafeUpdateLabel(cUsrTxt.Txt("Card Processing"), szMessage)
                'New cEFTReceipt version
                Dim objNewReceipt As New cEFTReceipt
                objNewReceipt.DecodeXML(szX, m_eLogID, m_szAppPath)
                Dim objAbstractPrinter As New cPrintDocument
                If objAbstractPrinter.CreateVerifoneReceipt(objNewReceipt, gblOptions.cThisECR.ReceiptPrinter) = True Then
                    objAbstractPrinter.Print(m_szAppPath, gblOptions.cThisECR)
                End If
                ' The continue action needs both conditions: the caller's bSendContine flag and a
                ' signature requirement found in the decoded receipt. In every other case no reply
                ' is sent from here.
                If bSendContine AndAlso objNewReceipt.SignatureRequired Then
                    Dim objS As New cOciusContinueTransactionRecord
                    objS.ActionID = cOciusContinueTransactionRecord.eActionIDs.eContinueTxn
                    If m_objOciusTransaction IsNot Nothing Then
                        m_objOciusTransaction.SendTCPData(objS.SendString(m_objDevice), False, m_eLogID)
                    End If
                End If
            End If
        End If

    End Sub

#End Region
#End Region


End Class
