' Runs card payments and terminal reports through a local EFTConnect helper over a socket, and
' prepares the Guardian Windows service used for SagePay. PayScenseEFTRequest checks the device
' set-up and fills the shared m_objPayScenseRecord. It opens m_objPayScenceSocket and a small TCP
' print server, sends the request, then hands control to LoopPaySenseReplys. That loop reads one
' message at a time, acts on it by type (status text, receipts, reports, prompts to the operator,
' port updates, final result) and answers it, writing errors into the result object both methods
' share. InitSagePay makes sure the Guardian service exists and is running, and ReadGuardianConfig
' pulls three Payrouter values out of its config file.
Imports EposDatabase.cTransaction
Imports EposComms.cPayPal
Imports PosLink.mainModule
Imports EposDatabase.cGlobalOptions
Imports EposDatabase
Imports EposComms.cNetworker
Imports EposComms
Imports EposComms.cPayPalRet
Imports EposComms.cNetellerRet
Imports CustomControl
Imports EposWebComms
Imports System.Xml
Imports System.ServiceProcess


Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase


    ''' <summary>
    ''' Reads and answers messages from EFTConnect until one asks to stop, a transaction response
    ''' arrives, a send fails or a read fails with anything but a timeout. Errors go into
    ''' objMainRet. The caller must already have connected m_objPayScenceSocket and sent the
    ''' request.
    ''' </summary>
    Private Sub LoopPaySenseReplys(ByRef objMainRet As cPayScenseEFTRequestResult)
        Dim eResult As cSocket.eErrorCodes
        Dim szSendString As String
        Dim bExitLoop As Boolean


        Dim bCancelPressed As Boolean

        Dim bQuestionWasCancelled As Boolean

        Dim szQuestion As String
        Dim eNumber As Double
        Dim objResult As cSocket.cReadResult
        Dim bGatewayWantsCancelButton As Boolean


        Dim eReportType As cGetPayScenceResult.eReportTypes

        Dim objReportMsg As cGetPayScenceResult.cReportMsg

        Dim objAutoSubPortNo As cGetPayScenceResult.cAutoSubPortNo
        Dim objStatusMsg As cGetPayScenceResult.cStatusMsg

        Dim objReceiptMsg As cGetPayScenceResult.cReceiptMsg
        Dim objPrintDoc As cPrintDocument
        Dim objLine As cPrintDocLine
        Dim objReceiptLine As cGetPayScenceResult.cReceiptLine

        Dim objEftMessage As cGetPayScenceResult.cEFTMessage

        Dim objQuestionMsg As cGetPayScenceResult.cQuestionMsg

        Dim szEntryText As String


        Dim arrColumns() As String
        Dim dFontHeight As Single

        Dim szFont As String





        ' The reply is rebuilt for each message that arrives: it starts as Chr(6), and a question
        ' handler may overwrite it or blank it. An empty reply means nothing is sent for that
        ' message.
        szSendString = String.Empty

        bExitLoop = False

        bGatewayWantsCancelButton = False

        Do While bExitLoop = False

            ' Read is given Chr(4), the same character this code uses to end each field of its
            ' answers. A timeout does not end the loop, so it keeps waiting as long as EFTConnect
            ' stays connected.
            objResult = m_objPayScenceSocket.Read(60, 10, Chr(4))

            eResult = objResult.m_eErrorCode

            If eResult = cSocket.eErrorCodes.eSuccess Then
                'Successful Reply.

                szSendString = Chr(6)

                cLog.Log(m_szAppPath, m_eLogID, "Got Data: " & objResult.DataString)

                ' The message type comes from field 1 of the reply. If that field is missing or
                ' not numeric, the type becomes eUnknown, so the message is only acknowledged.
                eReportType = cGetPayScenceResult.eReportTypes.eUnknown
                Try
                    eReportType = objResult.IntValue(1)
                Catch ex As Exception
                    eReportType = cGetPayScenceResult.eReportTypes.eUnknown
                End Try
                Select Case eReportType

                    Case cGetPayScenceResult.eReportTypes.eGetReportReponse
                        objReportMsg = New cGetPayScenceResult.cReportMsg
                        objReportMsg.DecodeMsg(objResult.m_szData)

                        ' Whether the loop ends is decided by the report's own terminate flag, not
                        ' by whether the report was valid or had lines.
                        bExitLoop = objReportMsg.m_bTerminate

                        If objReportMsg.m_bReportValid = False Then
                            objMainRet.m_bError = True
                            ' If the request never got past RequestSent, the status text says
                            ' nothing useful, so a generic "Invalid Report" is used instead.
                            If objReportMsg.m_eStatus <> cGetPayScenceResult.cReportMsg.eRequestStatus.RequestSent Then
                                objMainRet.m_szError = objReportMsg.RequestStatusMessage
                            Else
                                objMainRet.m_szError = "Invalid Report"
                            End If

                        Else

                            If Not objReportMsg.m_arrLines Is Nothing Then

                                If objReportMsg.m_arrLines.Length > 0 Then

                                    ' A valid report is printed only when this terminal has a
                                    ' receipt printer (number above zero). The on-screen view
                                    ' below is filled either way.
                                    If gblOptions.cThisECR.ReceiptPrinter > 0 Then


                                        SafeUpdateLabel("Status", "Printing Report")
                                        objPrintDoc = New cPrintDocument
                                        objPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                                        objPrintDoc.SendLogo = False

                                        For Each objReceiptLine In objReportMsg.m_arrLines
                                            objLine = New cPrintDocLine
                                            objLine.AddLine(objReceiptLine.m_szText, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False,
                                                            cPrintDocLine.eTemplateLineType.eNone)
                                            objPrintDoc.AddLine = objLine
                                        Next
                                        ' Each report line becomes its own left-justified print
                                        ' line with no logo, and printing is handed to a separate
                                        ' thread so the read loop is not held up.
                                        objPrintDoc.PrintOnThread(m_szAppPath, gblOptions.cThisECR)
                                    End If

                                    If Not m_objReportView Is Nothing Then

                                        szFont = cGlobalOptions.GetOption.m_ReportFontName
                                        m_objReportView.ClearReport()

                                        ' The width of sixteen X characters in the view's font
                                        ' sets the column width used for every report line. The
                                        ' title line instead uses a fixed width of 400.
                                        dFontHeight = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, FontStyle.Regular)

                                        ReDim arrColumns(0)
                                        arrColumns(0) = "Payment Sense Report"

                                        ' The title row uses font size 10 in bold with a dotted
                                        ' line type, while the report lines further down use size
                                        ' 8.
                                        m_objReportView.ColInfo(1, New ReportViewCol(0, 400, StringAlignment.Near, 10, szFont))

                                        m_objReportView.AddLine(arrColumns, String.Empty, 10, FontStyle.Bold, m_objJournalFontColour, ReportViewLine.enumPrinterLineTypes.eDotted, False)

                                        For Each objReceiptLine In objReportMsg.m_arrLines

                                            ReDim arrColumns(0)
                                            arrColumns(0) = objReceiptLine.m_szText

                                            m_objReportView.ColInfo(1, New ReportViewCol(0, dFontHeight, StringAlignment.Near, 8, szFont))


                                            m_objReportView.AddLine(arrColumns, ReportViewLine.enumPrinterLineTypes.eCentre)
                                        Next

                                        ' The view is cleared and refilled above, then invalidated
                                        ' once at the end, so it repaints after all lines are in.
                                        m_objReportView.SafeInvalidate()

                                    End If

                                Else
                                    objMainRet.m_bError = True
                                    ' A valid report with an empty line array and one with no
                                    ' array at all both give the same "No Lines" error. Unless the
                                    ' terminate flag was set, the loop still keeps reading.
                                    objMainRet.m_szError = "No Lines"
                                End If

                            Else
                                objMainRet.m_bError = True
                                objMainRet.m_szError = "No Lines"
                            End If



                        End If

                    Case cGetPayScenceResult.eReportTypes.eStatusMsg
                        objStatusMsg = New cGetPayScenceResult.cStatusMsg
                        objStatusMsg.DecodeStatusMsg(objResult.m_szData)


                        ' A status message only becomes an error when it also ends the loop.
                        ' Otherwise its text just updates the Status label.
                        bExitLoop = objStatusMsg.m_bTerminate
                        SafeUpdateLabel("Status", objStatusMsg.m_szMessage)

                        If bExitLoop = True Then
                            objMainRet.m_bError = True
                            objMainRet.m_szError = objStatusMsg.m_szMessage
                        End If

                    Case cGetPayScenceResult.eReportTypes.eAutoSubPortNo
                        objAutoSubPortNo = New cGetPayScenceResult.cAutoSubPortNo
                        objAutoSubPortNo.DecodeStatusMsg(objResult.m_szData)
                        ' A port number above zero is saved as ComPort on this device's EFTDevices
                        ' row, so later sessions use the port EFTConnect found. Zero or negative
                        ' values are ignored.
                        If objAutoSubPortNo.m_lPortNo > 0 Then
                            Dim Rs As New cEFTDevices
                            If Rs.Open("Select * From EFTDevices Where EFTNo=" & m_objDevice.m_EFTNo, False) Then
                                If Not Rs.EOF Then
                                    Rs.Edit()
                                    Rs.SetFields("ComPort", objAutoSubPortNo.m_lPortNo)
                                    Rs.Update()
                                End If
                            End If


                            ' Close runs even when Open failed or no row matched the EFTNo.
                            Rs.Close()
                        End If


                    Case cGetPayScenceResult.eReportTypes.eReceiptData
                        objReceiptMsg = New cGetPayScenceResult.cReceiptMsg
                        objReceiptMsg.DecodeReceiptMsg(objResult.m_szData)

                        ' Receipt data is printed only when a receipt printer is set. The message
                        ' never ends the loop and is always acknowledged.
                        If gblOptions.cThisECR.ReceiptPrinter > 0 Then

                            If Not objReceiptMsg.m_arrLines Is Nothing Then

                                If objReceiptMsg.m_arrLines.Length > 0 Then

                                    SafeUpdateLabel("Status", "Printing Receipt")
                                    objPrintDoc = New cPrintDocument
                                    objPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                                    objPrintDoc.SendLogo = False

                                    For Each objReceiptLine In objReceiptMsg.m_arrLines
                                        objLine = New cPrintDocLine
                                        objLine.AddLine(objReceiptLine.m_szText, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False,
                                                        cPrintDocLine.eTemplateLineType.eNone)
                                        objPrintDoc.AddLine = objLine
                                    Next
                                    objPrintDoc.PrintOnThread(m_szAppPath, gblOptions.cThisECR)

                                End If
                            End If
                        End If

                    Case cGetPayScenceResult.eReportTypes.eTransactionResponse

                        ' The transaction result is decoded from the whole reply string into the
                        ' object the caller checks. The loop then always ends, but the
                        ' acknowledgement below is still sent first.
                        objMainRet.m_objTransactionResult.DecodeTransactionResponse(objResult.DataString)


                        cLog.Log(m_szAppPath, m_eLogID, "Decoded: " & "ReqStat: " & objMainRet.m_objTransactionResult.m_eRequestStatus & " TransResp:" & objMainRet.m_objTransactionResult.m_eTransactionResponse & " dAmount:" & objMainRet.m_objTransactionResult.m_dAmount & " ok:" & objMainRet.m_objTransactionResult.TransactionOk & " dTotalAmount:" & objMainRet.m_objTransactionResult.m_dTotalAmount)

                        bExitLoop = True

                    Case cGetPayScenceResult.eReportTypes.eEftStatus
                        objEftMessage = New cGetPayScenceResult.cEFTMessage
                        objEftMessage.DecodeEFTMessage(objResult.m_szData)
                        ' A terminating EFT status is an error carrying its text. Otherwise
                        ' ShowCancel decides whether the abort button is shown or the buttons are
                        ' cleared.
                        bExitLoop = objEftMessage.m_bTerminate
                        SafeUpdateLabel("Status", objEftMessage.m_szMessage)

                        If bExitLoop = True Then
                            objMainRet.m_bError = True
                            objMainRet.m_szError = objEftMessage.m_szMessage
                        Else

                            If objEftMessage.ShowCancel = True Then
                                bGatewayWantsCancelButton = True
                                ' Even when the terminal asks for a cancel button, none is shown
                                ' if the device disables cancelling.
                                If m_objDevice.DisableCancelTransaction = False Then
                                    SafeShowAbortButton()
                                End If
                            Else
                                SafeClearOciusButtons()

                            End If

                        End If

                    Case cGetPayScenceResult.eReportTypes.eQuestionForPOS

                        objQuestionMsg = New cGetPayScenceResult.cQuestionMsg
                        objQuestionMsg.DecodeQuestionMsg(objResult.m_szData)
                        ' A question never ends the loop. The answer built below replaces the
                        ' default acknowledgement.
                        bExitLoop = False
                        Select Case objQuestionMsg.m_szQuestionType

                            Case "D"
                                'Decimal
                                eNumber = 0
                                bCancelPressed = False
                                szQuestion = objQuestionMsg.m_szMessage
                                ' A decimal question opens a numeric entry form with up to 10
                                ' characters, using the number of decimal places the question asks
                                ' for.
                                Dim objEntry As New frmEntry(szQuestion, cMagCardConfig.eNumCardTypes.None, 10, False, False, String.Empty)
                                objEntry.DecimalPlaces = objQuestionMsg.m_iDP
                                objEntry.ShowDialog()
                                If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                    eNumber = objEntry.ReturnValue
                                Else
                                    bCancelPressed = True
                                End If
                                objEntry.Dispose()
                                objEntry = Nothing

                                ' The answer is the number, Chr(4), the cancel flag as
                                ' BoolToNumber renders it, and Chr(4). For example, entering 5.5
                                ' sends "5.5" followed by the separator, the not-cancelled flag
                                ' and the separator. Cancelling sends 0 with the cancelled flag.
                                szSendString = eNumber & Chr(4) & EposDatabase.cUtilities.BoolToNumber(bCancelPressed) & Chr(4)

                            Case "S"
                                'String
                                szEntryText = String.Empty
                                bQuestionWasCancelled = False
                                ' A text question opens the popup keyboard using the global
                                ' colours and this terminal's button theme. The typed text is read
                                ' from its Text property when the dialog closes with OK.
                                Dim ob As frmPopupKeyboard = New frmPopupKeyboard(Nothing, cGlobalOptions.GetOption.m_BackGround1, cGlobalOptions.GetOption.m_BackGround2, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_TextColour, gblOptions.cThisECR.ButtonTheme, gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.PrintReportImmediately), 0, False, "Enter Details", cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.eLookAndFeel)

                                ob.ShowDialog()

                                If ob.DialogResult = Windows.Forms.DialogResult.OK Then
                                    szEntryText = ob.Text
                                Else
                                    bQuestionWasCancelled = True
                                End If

                                ob.Dispose()
                                ob = Nothing

                                ' Same layout as the decimal answer: the text (empty if
                                ' cancelled), Chr(4), the cancel flag and Chr(4).
                                szSendString = szEntryText & Chr(4) & EposDatabase.cUtilities.BoolToNumber(bQuestionWasCancelled) & Chr(4)


                            Case "B"

                                'Boolean
                                SafeShowPayScenceButtons(objQuestionMsg)


                                szSendString = String.Empty

                        End Select

                    Case Else


                End Select

                ' Every non-empty reply is sent with a trailing line feed. If the send fails, the
                ' loop ends with the socket's last error.
                If szSendString.Length > 0 Then

                    If Not m_objPayScenceSocket.Send(szSendString & vbLf) Then
                        bExitLoop = True
                        objMainRet.m_bError = True
                        objMainRet.m_szError = "Send Error: " & m_objPayScenceSocket.GetLastError
                    End If
                End If


                ' The exit check comes after the send, so a message that ends the loop, such as a
                ' transaction response, is still acknowledged.
                If bExitLoop = True Then Exit Do

            Else

                ' Only a timeout keeps the loop going. Any other read error is recorded as a
                ' receive error and ends the loop at once.
                If eResult = cSocket.eErrorCodes.eTimeout Then

                    If m_objDevice.DisableCancelTransaction = False Then
                    End If
                Else
                    objMainRet.m_bError = True
                    objMainRet.m_szError = "Receive Error: " & m_objPayScenceSocket.GetLastError
                    Exit Do
                End If

            End If

        Loop

        ' Logged on every way out of the loop, so the log shows where the conversation ended.
        cLog.Log(m_szAppPath, m_eLogID, "Loop Exited")


    End Sub


    ''' <summary>
    ''' Sends one transaction or report request to EFTConnect and returns the result, with an error
    ''' flag and text on failure. For a transaction, the result also holds the transaction reference
    ''' and the decoded response. The socket is closed and the print server stopped before returning
    ''' on every path.
    ''' </summary>
    Private Function PayScenseEFTRequest(ByVal eOperation As ePayScenceEFTOperation, ByVal eReportType As cPayScenseRecord.eGetReportType) As cPayScenseEFTRequestResult
        Dim objMainRet As cPayScenseEFTRequestResult

        objMainRet = New cPayScenseEFTRequestResult

        ' Without a terminal ID nothing is attempted. The print-server cleanup at the end still
        ' runs.
        If m_objDevice.TerminalID.Length = 0 Then
            objMainRet.m_bError = True
            objMainRet.m_szError = "No TerminalID In EFT Device " & m_objDevice.Description
        Else


            Dim bAppInstalled As Boolean


            Try

                ' Only the PayScense system needs EFTConnect.exe in the application folder. Any
                ' other EFT system skips the check.
                Select Case m_objDevice.m_eEftSystem

                    Case cEFTDevices.eEFTSystem.PayScense
                        bAppInstalled = EposDatabase.cUtilities.FileExists(m_szAppPath & "EFTConnect.exe")

                    Case Else
                        'Shouldn't get here
                        bAppInstalled = True

                End Select

                If bAppInstalled = False Then
                    objMainRet.m_bError = True
                    objMainRet.m_szError = "Please Install EFTConnect"
                Else

                    ' The socket is created only if none is held, with a 10-second timeout. It is
                    ' closed and released after each request, so normally a new one is built every
                    ' call.
                    If m_objPayScenceSocket Is Nothing Then
                        m_objPayScenceSocket = New cSocket()
                        m_objPayScenceSocket.TimeOutSeconds = 10
                    End If

                    If m_objPayScencePrintServer Is Nothing Then
                        m_objPayScencePrintServer = New cSimpleTCPServer()
                    End If

                    SafeUpdateLabel("Payment Sense", "Connecting To EFTConnect")


                    If objMainRet.m_bError = False Then

                        ' The print server is started on fixed port 10001 before connecting, and
                        ' stays up until the cleanup at the end of this function.
                        m_objPayScencePrintServer.StartServer(10001, m_szAppPath, False, 10, 0, cSimpleTCPServer.eEncodingMethod.eASCII)

                        ' EFTConnect is reached at the device's IP address (or the local address
                        ' if none is set) on PAYSCENCE_PORT.
                        If m_objPayScenceSocket.Connect(m_objDevice.IPAddressLocalIfNone, PAYSCENCE_PORT) = True Then

                            Select Case eOperation

                                Case ePayScenceEFTOperation.eSendTransaction

                                    Dim dCashBackValue As Double = 0
                                    Dim bCancelPressed As Boolean

                                    Dim dAbsolute As Double

                                    dAbsolute = m_dAmountToProcess

                                    ' Cash back is asked for only on a sale (a positive amount)
                                    ' and only when the device is set to prompt. Refunds always
                                    ' send zero cash back.
                                    If m_dAmountToProcess > 0 Then
                                        If m_objDevice.PromptForCashBack = True Then
                                            dCashBackValue = GetCashBackAmount(bCancelPressed, 0, 0)
                                        End If
                                    End If

                                    ' The terminal is always sent a positive value, and the
                                    ' direction goes in TransType. For example, -12.50 becomes
                                    ' 12.50 with TransType refund.
                                    If dAbsolute < 0 Then dAbsolute = (m_dAmountToProcess * -1)

                                    ' The transaction reference is taken from this terminal's
                                    ' sequence and stored both in the result and in the outgoing
                                    ' record, so the reply can be matched to the sale.
                                    objMainRet.m_lTransRef = m_objTransaction.GenerateIntMediaSeqNo(m_iThisEcrNo, True)


                                    m_objPayScenseRecord.CashBackValue = dCashBackValue
                                    m_objPayScenseRecord.TransRef = objMainRet.m_lTransRef
                                    m_objPayScenseRecord.CustomerNotPresent = m_bCNP
                                    m_objPayScenseRecord.PromptForCashBack = m_objDevice.PromptForCashBack
                                    m_objPayScenseRecord.PromptForGratuity = m_objDevice.m_bPromptForGratuityOnPOS

                                    m_objPayScenseRecord.ReportType = cPayScenseRecord.eNumReportType.eTransaction

                                    m_objPayScenseRecord.PwcbValue = 0
                                    m_objPayScenseRecord.TerminalID = m_objDevice.TerminalID
                                    m_objPayScenseRecord.TerminalType = m_objDevice.PaySenseTerminalType

                                    m_objPayScenseRecord.PrintEnabled = True


                                    m_objPayScenseRecord.CommsType = m_objDevice.CommsType

                                    Select Case m_objDevice.CommsType
                                        ' For IP comms, a set port number is used as is. Otherwise
                                        ' the port is 20019 plus the EFT number, so EFTNo 3 gives
                                        ' port 20022.
                                        Case cEFTDevices.eCommsType.eIDIP

                                            If m_objDevice.PortNo > 0 Then
                                                m_objPayScenseRecord.PortName = m_objDevice.PortNo
                                            Else
                                                m_objPayScenseRecord.PortName = (20019 + m_objDevice.m_EFTNo)
                                            End If
                                        Case Else
                                            ' For other comms types, a COM port above zero becomes
                                            ' a name such as "COM2". Otherwise the port name is
                                            ' left empty.
                                            If m_objDevice.m_iComPort > 0 Then
                                                m_objPayScenseRecord.PortName = "COM" & m_objDevice.m_iComPort
                                            Else
                                                m_objPayScenseRecord.PortName = String.Empty
                                            End If
                                    End Select

                                    ' An amount of exactly zero is not positive, so it is sent as
                                    ' a refund.
                                    If m_dAmountToProcess > 0 Then
                                        m_objPayScenseRecord.TransType = cPayScenseRecord.eTransType.Sale
                                    Else
                                        m_objPayScenseRecord.TransType = cPayScenseRecord.eTransType.refund
                                    End If

                                    m_objPayScenseRecord.TransValue = dAbsolute


                                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Starting Transaction"))

                                    ' The reply loop runs only if the request was sent. It fills
                                    ' objMainRet with the outcome.
                                    If m_objPayScenceSocket.Send(m_objPayScenseRecord.SendString) = True Then
                                        LoopPaySenseReplys(objMainRet)
                                    Else
                                        objMainRet.m_bError = True
                                        objMainRet.m_szError = "Failed To Send Data"
                                    End If


                                Case ePayScenceEFTOperation.GetReport
                                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Retrieving Report"))

                                    ' The report request sets only the report and connection
                                    ' fields. Any other field of the shared record keeps whatever
                                    ' it last held.
                                    m_objPayScenseRecord.ReportType = cPayScenseRecord.eNumReportType.eGetReport
                                    m_objPayScenseRecord.GetReportType = eReportType
                                    m_objPayScenseRecord.TerminalID = m_objDevice.TerminalID
                                    m_objPayScenseRecord.TerminalType = m_objDevice.PaySenseTerminalType


                                    m_objPayScenseRecord.CommsType = m_objDevice.CommsType

                                    ' Port naming follows the same rules as for a transaction.
                                    Select Case m_objDevice.CommsType
                                        Case cEFTDevices.eCommsType.eIDIP

                                            If m_objDevice.PortNo > 0 Then
                                                m_objPayScenseRecord.PortName = m_objDevice.PortNo
                                            Else
                                                m_objPayScenseRecord.PortName = (20019 + m_objDevice.m_EFTNo)
                                            End If
                                        Case Else
                                            If m_objDevice.m_iComPort > 0 Then
                                                m_objPayScenseRecord.PortName = "COM" & m_objDevice.m_iComPort
                                            Else
                                                m_objPayScenseRecord.PortName = String.Empty
                                            End If
                                    End Select

                                    If m_objPayScenceSocket.Send(m_objPayScenseRecord.SendString) = True Then
                                        LoopPaySenseReplys(objMainRet)
                                    Else
                                        objMainRet.m_bError = True
                                        objMainRet.m_szError = "Failed To Send Data"
                                    End If


                                Case Else

                                    objMainRet.m_bError = True
                                    objMainRet.m_szError = "Operation Not Supported"
                            End Select
                        Else
                            objMainRet.m_bError = True
                            objMainRet.m_szError = "Cannot Connect To EFTConnect"
                        End If

                        ' The socket is closed whether the operation worked, failed to send or was
                        ' not supported, so each call leaves no connection open.
                        m_objPayScenceSocket.Close()
                        m_objPayScenceSocket = Nothing
                    End If
                End If

            Catch ex As Exception
                objMainRet.m_bError = True
                objMainRet.m_szError = "UpdateClubbyEFTConnectApp " & ex.Message
                If Not m_objPayScenceSocket Is Nothing Then
                    m_objPayScenceSocket.Close()
                    m_objPayScenceSocket = Nothing
                End If
            End Try

        End If

        ' Runs on every path, including the missing terminal ID and the exception, so the print
        ' server never outlives the request.
        If Not m_objPayScencePrintServer Is Nothing Then
            m_objPayScencePrintServer.StopServer()
            m_objPayScencePrintServer = Nothing

        End If


        Return objMainRet

    End Function

    ''' <summary>
    ''' Makes sure the GuardianService Windows service is installed and running. If it cannot, it
    ''' records an error result, shows an OK button and calls CloseThreads.
    ''' </summary>
    Private Sub InitSagePay()

        Dim objService As cWindowsService
        Dim eState As System.ServiceProcess.ServiceControllerStatus

        objService = New cWindowsService("GuardianService", String.Empty, String.Empty, String.Empty)

        If objService.ServiceExists = False Then
            ' Installation is offered only when not in unattended mode. In unattended mode a
            ' missing service goes straight to the error below.
            If Not m_bUnattendedMode Then
                InstallEFT(frmInstallSoftware.eInstallType.eGuardianService, False)
            End If
        End If

        ' The service is checked again after the install attempt, so an install that succeeded
        ' lets processing go on.
        If objService.ServiceExists = False Then
            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Guardian Service Not Installed"))

            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = cUsrTxt.Txt("Guardian Service Not Installed")

            SafeShowOKButton(20)
            CloseThreads()
        Else
            eState = objService.ServiceState

            ' A service that is already running is left alone. Only a service in any other state
            ' is started.
            If eState <> ServiceProcess.ServiceControllerStatus.Running Then
                ' If the start fails, the same error path is used as for a missing service, with a
                ' different message.
                If objService.StartService(True) = False Then
                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Failed To Start Guardian Service"))

                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start Guardian Service")

                    SafeShowOKButton(20)
                    CloseThreads()
                End If
            End If
        End If

        objService = Nothing

    End Sub

    ''' <summary>
    ''' Fills the three ByRef values from the Guardian config file at a fixed path. Any tag not
    ''' found leaves the caller's value unchanged, and a missing or empty file changes nothing.
    ''' </summary>
    Private Sub ReadGuardianConfig(ByRef szMerchantID As String, ByRef szClientID As String, ByRef szPassword As String)

        Dim arr As System.Collections.ArrayList
        Dim szLine As String

        arr = EposDatabase.cUtilities.ReadFileLines("C:\SagePay\guardian\config\guardianconfig.xml")

        If Not arr Is Nothing Then
            If arr.Count > 0 Then


                ' The file is scanned line by line, not parsed as XML. A value is found only when
                ' its opening tag starts a line after trimming, and the last matching line wins.
                For Each szLine In arr

                    szLine = Trim(szLine)

                    If szLine.StartsWith("<PayrouterMerchantID>") Then
                        szMerchantID = EposDatabase.cUtilities.GetXMLValueString(szLine, "PayrouterMerchantID")
                    End If

                    If szLine.StartsWith("<PayrouterClientID>") Then
                        szClientID = EposDatabase.cUtilities.GetXMLValueString(szLine, "PayrouterClientID")
                    End If

                    If szLine.StartsWith("<PayrouterPassword>") Then
                        szPassword = EposDatabase.cUtilities.GetXMLValueString(szLine, "PayrouterPassword")
                    End If

                Next
            End If
        End If

    End Sub

End Class
