' Event handlers on the chip-and-pin popup form. They turn messages from several card-terminal
' links into screen text, prompt buttons, printed receipts and reports, and the payment outcome
' stored in m_objResult. Each link raises events on its own object, and each handler decodes that
' payload. The handlers read m_objDevice settings, such as cancel and receipt-prompt flags, to
' choose what to show, then either close the form with a dialog result or leave an OK, Abort or
' Retry button for the operator. The JSON status-server handler also builds a reply returned on
' the same packet through e.ReplyData. Most receipts are built as cPrintDocument lines and sent to
' the till's receipt printer with PrintOnThread.
Imports System.Threading
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposComms
Imports PosLink.cPaymentSenseRequests
Imports CustomControl
Imports Newtonsoft.Json
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase
#Region "Variables"
#End Region
#Region "Controls"
#End Region
#Region "EFTConnect V3 Transaction Status"
    ''' <summary>
    ''' Handles one JSON packet from the transaction status server. The Message field picks the
    ''' instruction, and the remaining fields are read up front whether or not that instruction uses
    ''' them. The reply built in szJSON is handed back through e.ReplyData for this packet.
    ''' Instructions that finish or fail the payment record it in m_objResult, then either close the
    ''' form or leave a button for the operator.
    ''' </summary>
    Private Sub m_objEFTConnectv3TransactionStatus_OnPacketsRecieved(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs) Handles m_objEFTConnectv3TransactionStatus.OnPacketsRecieved
        ' Sleep(0) only gives up the rest of the thread's time slice; it does not change any
        ' decoded data.
        System.Threading.Thread.Sleep(0)
        Dim objDecoder As New cSimpleJSONRead(e.Message)
        ' Message is read as an integer and cast straight to eInstructionType; a value that
        ' matches no named case falls to Case Else.
        Dim eInstType As eInstructionType = CType(objDecoder.GetInteger("Message"), eInstructionType)
        ' szJSON collects the reply body; each case adds at most its own status field between the
        ' braces added before and after the Select.
        Dim szJSON As String = String.Empty


        ' Every field is read here, before the Select, so the Case Else handler can be passed the
        ' complete set.
        Dim szCmdData As String = objDecoder.GetString("ResponseMessage")
        Dim szItemData As String = objDecoder.GetString("ItemData")
        Dim szMessage1 As String = objDecoder.GetString("Message1")
        Dim szMessage2 As String = objDecoder.GetString("Message2")
        Dim szMessage3 As String = objDecoder.GetString("Message3")
        Dim szMessage4 As String = objDecoder.GetString("Message4")
        ' clearbuttons lets the sender remove any shown buttons before the instruction itself is
        ' acted on, whatever its type.
        Dim bClearButtons As Boolean = objDecoder.GetBool("clearbuttons")
        Dim eGetValueType As eSagePayGetValueType = CType(objDecoder.GetInteger("ValueType"), eSagePayGetValueType)
        Dim szMessage As String = objDecoder.GetString("CustomerReceiptData")
        Dim iMaxValueLength As Integer = objDecoder.GetInteger("MaxValueLength")
        Dim iMinValueLength As Integer = objDecoder.GetInteger("MinValueLength")
        Dim szPrintData As String = objDecoder.GetString("PrintData")
        Dim szTerminalIP As String = objDecoder.GetString("TerminalIp")
        Dim iEftNo As Integer = objDecoder.GetInteger("EftNo")

        If bClearButtons Then
            SafeClearOciusButtons()
        End If

        If String.IsNullOrEmpty(szTerminalIP) = True Then
            System.Threading.Thread.Sleep(0)
        End If

        ' Cases that append no field, which are ReceiptData, ReportResult and TransactionResult,
        ' reply with an empty object {}.
        szJSON &= "{"

        Select Case eInstType
            ' TransactionSent: while cancelling is allowed, the Cancel Transaction button is
            ' offered and the label changes only if Message1 has text. With cancelling disabled,
            ' the label is always updated and the buttons are removed.
            Case eInstructionType.TransactionSent
                If Not m_objDevice.DisableCancelTransaction Then
                    If szMessage1.Length > 0 Then
                        Me.SafeUpdateLabel(szCmdData, szMessage1)
                    End If
                    Me.SafeShowButton("Cancel Transaction", eEnumButtonAction.eCancelTransaction)
                Else
                    Me.SafeUpdateLabel(szCmdData, szMessage1)
                    Me.SafeClearOciusButtons()
                End If

                szJSON &= (cUtilities.AddJSONField("status", "OK", True, False))
            Case eInstructionType.CardPresented
                Me.SafeUpdateLabel(szCmdData, szMessage1)
                Me.SafeClearOciusButtons()
                szJSON &= (cUtilities.AddJSONField("status", "OK", True, False))
            ' PrintData: the receipt text arrives in PrintData and is split on carriage returns.
            ' v2 lines carry their own layout, and PromptForType says whether the receipt type
            ' comes in the type field or must be found in the text.
            Case eInstructionType.PrintData
                Dim szType As String = objDecoder.GetString("type")

                Dim bIsV2Message As Boolean = objDecoder.GetBool("v2")
                Dim bPromptForType As Boolean = objDecoder.GetBool("PromptForType")
                Dim szDocArray As String() = szPrintData.Split(vbCr)
                If szDocArray.Length > 0 Then
                    Dim bIsMerchant As Boolean = False
                    Dim bPrint As Boolean = True
                    ' Typed receipts: when the till does the printing (eUsePosPrinter), the
                    ' operator may be asked per type, and answering No (the second button) cancels
                    ' printing. When the device does not print on the till, typed receipts are not
                    ' printed here at all. A type other than customer or merchant prints without
                    ' asking.
                    If bPromptForType Then
                        If m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.eUsePosPrinter Then
                            ' type arrives as text and is converted to an integer before the cast
                            ' to ReceiptType.
                            Dim eType As ReceiptType = CType(cUtilities.StringToInt(szType), ReceiptType)
                            Select Case eType
                                Case ReceiptType.CUSTOMER
                                    ' AndAlso means no prompt is shown when the device's prompt
                                    ' flag is off, and the receipt then prints.
                                    If m_objDevice.PromptForEFTCustomerReceipt AndAlso Me.ShowButtonPrompt("Card Receipt", "Print Customer Receipt ?", 30, frmPopupBase.eButtonSelected.eButton2, "Yes", "No") = frmPopupBase.eButtonSelected.eButton2 Then
                                        bPrint = False
                                    End If
                                Case ReceiptType.MERCHANT
                                    If m_objDevice.PromptForEFTMerchantReceipt AndAlso Me.ShowButtonPrompt("Card Receipt", "Print Merchant Receipt ?", 30, frmPopupBase.eButtonSelected.eButton2, "Yes", "No") = frmPopupBase.eButtonSelected.eButton2 Then
                                        bPrint = False
                                    End If
                            End Select
                        Else
                            bPrint = False
                        End If
                    End If
                    ' Untyped receipts: the text is scanned for MERCHANT COPY to decide which
                    ' prompt applies. A single line containing it marks the whole receipt as the
                    ' merchant copy, and the scan stops there.
                    If bPromptForType = False Then
                        For Each szLine In szDocArray
                            If szLine IsNot Nothing Then
                                If szLine.IndexOf("MERCHANT COPY") > -1 Then
                                    bIsMerchant = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' Which prompt flag is checked depends on the scan result; with that flag
                        ' off, the receipt prints without asking.
                        If bIsMerchant Then
                            If m_objDevice.PromptForEFTMerchantReceipt Then
                                ' Here any answer other than Yes (the first button) stops
                                ' printing, unlike the typed path above, which stops only on the
                                ' second button.
                                If SafeShowMsgBox("Merchant EFT Receipt", "Print Merchant EFT Receipt", 30, "Yes", "No", "", "", frmPopupBase.eButtonSelected.eButton1) <> eButtonSelected.eButton1 Then
                                    bPrint = False
                                End If
                            End If
                        Else
                            If m_objDevice.PromptForEFTCustomerReceipt Then
                                If SafeShowMsgBox("Customer EFT Receipt", "Print Customer EFT Receipt", 30, "Yes", "No", "", "", frmPopupBase.eButtonSelected.eButton1) <> eButtonSelected.eButton1 Then
                                    bPrint = False
                                End If
                            End If
                        End If
                    End If
                    If bPrint Then
                        ' objPrint is created on the first non-null line, so a receipt with no
                        ' usable lines leaves it Nothing and nothing is printed.
                        Dim objPrint As cPrintDocument = Nothing
                        If bIsV2Message Then
                            ' v2 lines: each line is decoded into a ReceiptDataRec, and its text,
                            ' justification and bold flag shape the printed line.
                            For Each szLine In szDocArray
                                If szLine IsNot Nothing Then
                                    Dim rec As New ReceiptDataRec
                                    rec.Decode(szLine)
                                    If objPrint Is Nothing Then
                                        objPrint = New cPrintDocument
                                        ' Every receipt goes to this till's configured receipt
                                        ' printer, without the logo.
                                        objPrint.PrinterNo = mainModule.gblOptions.cThisECR.ReceiptPrinter
                                        objPrint.SendLogo = False
                                        objPrint.DocDesc = "EftConnectV3Print"
                                    End If
                                    Dim objDocLine As New cPrintDocLine
                                    ' The record's justification value is cast directly to the
                                    ' print line's enumJustify, so the two enums must share
                                    ' numbering.
                                    objDocLine.AddLine(rec.m_szText, CType(rec.m_eJustification, cPrintDocLine.enumJustify), False, False, rec.m_bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                    objPrint.AddLine = objDocLine
                                End If
                            Next
                        Else
                            For Each szLine In szDocArray
                                If szLine IsNot Nothing Then
                                    ' Splitting on CR leaves the LF of each CRLF at the start of
                                    ' the next line, and removing it keeps stray line feeds out of
                                    ' the printout. For example, "A\r\nB" splits into "A" and
                                    ' "\nB" and prints as A and B.
                                    szLine = szLine.Replace(vbLf, "")
                                    If objPrint Is Nothing Then
                                        objPrint = New cPrintDocument
                                        objPrint.PrinterNo = mainModule.gblOptions.cThisECR.ReceiptPrinter
                                        objPrint.SendLogo = False
                                        objPrint.DocDesc = "SageEFT"
                                    End If
                                    Dim objDocLine As New cPrintDocLine
                                    objDocLine.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                    objPrint.AddLine = objDocLine
                                End If
                            Next
                        End If
                        If Not objPrint Is Nothing Then
                            objPrint.PrintOnThread(Me.m_szAppPath, gblOptions.cThisECR)
                        End If
                    End If
                End If
                ' PrintData always replies status OK, whether the receipt was printed, refused or
                ' skipped.
                szJSON &= (cUtilities.AddJSONField("status", "OK", True, False))
            ' DisplayMessage: non-empty Message1 to Message4 are joined with CRLF and empty ones
            ' are skipped. So Message1 "INSERT CARD", an empty Message2 and Message3 "PIN" show as
            ' two lines.
            Case eInstructionType.DisplayMessage
                Dim szDisplay As String = String.Empty
                If szMessage1.Length > 0 Then
                    If szDisplay.Length > 0 Then
                        szDisplay &= vbCrLf
                    End If
                    szDisplay &= szMessage1
                End If
                If szMessage2.Length > 0 Then
                    If szDisplay.Length > 0 Then
                        szDisplay &= vbCrLf
                    End If
                    szDisplay &= szMessage2
                End If
                If szMessage3.Length > 0 Then
                    If szDisplay.Length > 0 Then
                        szDisplay &= vbCrLf
                    End If
                    szDisplay &= szMessage3
                End If

                If szMessage4.Length > 0 Then
                    If szDisplay.Length > 0 Then
                        szDisplay &= vbCrLf
                    End If
                    szDisplay &= szMessage4
                End If
                Me.SafeUpdateLabel("Message", szDisplay)

                szJSON &= (cUtilities.AddJSONField("status", "OK", True, False))
            ' ReceiptData: the receipt text is read from ReportData. The same per-type prompts as
            ' typed PrintData apply, but without the printer-mode check, and no status field is
            ' added to the reply.
            Case eInstructionType.ReceiptData
                Dim szType As String = objDecoder.GetString("type")

                Dim bPromptForType As Boolean = objDecoder.GetBool("PromptForType")
                Dim szData As String = objDecoder.GetString("ReportData")
                ' Empty ReportData skips prompting and printing entirely.
                If szData.Length > 0 Then
                    Dim bPrint As Boolean = True
                    If bPromptForType Then
                        Dim eType As ReceiptType = CType(cUtilities.StringToInt(szType), ReceiptType)
                        Select Case eType
                            Case ReceiptType.CUSTOMER
                                If m_objDevice.PromptForEFTCustomerReceipt AndAlso Me.ShowButtonPrompt("Card Receipt", "Print Customer Receipt ?", 30, frmPopupBase.eButtonSelected.eButton2, "Yes", "No") = frmPopupBase.eButtonSelected.eButton2 Then
                                    bPrint = False
                                End If
                            Case ReceiptType.MERCHANT
                                If m_objDevice.PromptForEFTMerchantReceipt AndAlso Me.ShowButtonPrompt("Card Receipt", "Print Merchant Receipt ?", 30, frmPopupBase.eButtonSelected.eButton2, "Yes", "No") = frmPopupBase.eButtonSelected.eButton2 Then
                                    bPrint = False
                                End If
                        End Select
                    End If
                    If bPrint Then
                        Dim szDocArray As String() = szData.Split(vbCr)
                        If szDocArray.Length > 0 Then
                            Dim objPrint As cPrintDocument = Nothing
                            For Each szLine In szDocArray
                                If szLine IsNot Nothing Then
                                    ' As in PrintData, the LF left over from splitting on CR is
                                    ' removed from each line.
                                    szLine = szLine.Replace(vbLf, "")
                                    If objPrint Is Nothing Then
                                        objPrint = New cPrintDocument
                                        objPrint.PrinterNo = mainModule.gblOptions.cThisECR.ReceiptPrinter
                                        objPrint.SendLogo = False
                                        objPrint.DocDesc = "SageEFT"
                                    End If
                                    Dim objDocLine As New cPrintDocLine
                                    objDocLine.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                                    objPrint.AddLine = objDocLine
                                End If
                            Next
                            If objPrint IsNot Nothing Then
                                objPrint.PrintOnThread(Me.m_szAppPath, gblOptions.cThisECR)
                            End If
                        End If
                    End If
                End If
            ' ReportResult: ReturnValue says whether the report ran, and ReportType selects how
            ' ReportData is laid out. Any other report type prints nothing but still reports
            ' completion and closes the form.
            Case eInstructionType.ReportResult
                Dim bOK As Boolean = objDecoder.GetBool("ReturnValue")
                Dim szData As String = objDecoder.GetString("ReportData")
                Dim eType As cOciusReport.eOciusReports = CType(objDecoder.GetInteger("ReportType"), cOciusReport.eOciusReports)
                If bOK Then
                    Select Case eType
                        Case cOciusReport.eOciusReports.eTotalReport
                            ' Old Worldpay
                            Dim xmlDecoder As New cXMLDecoder(szData)
                            xmlDecoder.Decode()
                            ' IndexArray pairs each XML field name with its printed caption. The
                            ' same list is reused for every card category below, and each of the
                            ' seven calls adds its section to the single objReport printed at the
                            ' end.
                            Dim IndexArray As New ArrayList
                            IndexArray.Add(New cIndexDescription("Saleamount", "Sale Amount"))
                            IndexArray.Add(New cIndexDescription("Forcedcount", "Forced Count"))
                            IndexArray.Add(New cIndexDescription("Forcedamount", "Forced Amount"))
                            IndexArray.Add(New cIndexDescription("Returncount", "Return Count"))
                            IndexArray.Add(New cIndexDescription("Returnamount", "Return Amount"))
                            IndexArray.Add(New cIndexDescription("Authcount", "Auth Count"))
                            IndexArray.Add(New cIndexDescription("Authamount", "Auth Amount"))
                            IndexArray.Add(New cIndexDescription("Postauthcount", "Post Auth Count"))
                            IndexArray.Add(New cIndexDescription("Postauthamount", "Post Auth Amount"))
                            Dim objReport As New cPrintReportEngine
                            MakePAXReport("Credits", "credit", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Debits", "debit", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Ebt", "ebt", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Gift", "gift", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Loyalty", "loyalty", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Cash", "cash", IndexArray, xmlDecoder, objReport)
                            MakePAXReport("Check", "check", IndexArray, xmlDecoder, objReport)
                            ' The finished report is printed through m_objReportView on the till's
                            ' receipt printer.
                            objReport.Print(m_objReportView, mainModule.gblOptions.cThisECR.ReceiptPrinter, "Local Total Report")
                        Case cOciusReport.eOciusReports.eLocalGetTotalsReportPartB
                            ' PartB data holds several XML records separated by '|'. Each record
                            ' becomes a block of labelled lines followed by a blank line.
                            Dim szReportArray As String() = szData.Split("|"c)
                            Dim objLine As cPrintReportEngine.cPrintLine
                            Dim objReport As New cPrintReportEngine

                            For Each szReport As String In szReportArray
                                ' A fresh decoder per segment keeps one record's fields from
                                ' leaking into the next.
                                Dim xmlDecoder As New cXMLDecoder(szReport)
                                xmlDecoder.Decode()

                                ' Columns are 30 wide for captions and 10 for values, with the
                                ' caption right-aligned so values line up.
                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, xmlDecoder.GetString("PLNameOnCard"), StringAlignment.Near)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "PaymentType:", StringAlignment.Far)
                                objLine.AddCol(10, xmlDecoder.GetString("PaymentType"), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "EDCType:", StringAlignment.Far)
                                objLine.AddCol(10, xmlDecoder.GetString("EDCType"), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "CardType:", StringAlignment.Far)
                                objLine.AddCol(10, xmlDecoder.GetString("CardType"), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "ECRRefNum:", StringAlignment.Far)
                                objLine.AddCol(10, xmlDecoder.GetString("ECRRefNum"), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "ExpDate:", StringAlignment.Far)
                                objLine.AddCol(10, xmlDecoder.GetString("ExpDate"), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "Approved Amount:", StringAlignment.Far)
                                ' Amounts arrive as integers in minor units and are divided by
                                ' 100, so ApprovedAmount 1250 is shown as FormatVal(12.5).
                                objLine.AddCol(10, FormatVal(CDbl(xmlDecoder.GetInt("ApprovedAmount")) / 100), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "Amount Due:", StringAlignment.Far)
                                objLine.AddCol(10, FormatVal(CDbl(xmlDecoder.GetInt("AmountDue") / 100)), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "Tip Amount:", StringAlignment.Far)
                                objLine.AddCol(10, FormatVal(CDbl(xmlDecoder.GetInt("TipAmount") / 100)), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "CashBack Amout:", StringAlignment.Far)
                                objLine.AddCol(10, FormatVal(CDbl(xmlDecoder.GetInt("CashBackAmout") / 100)), StringAlignment.Far)
                                objReport.AddLine(objLine)

                                objLine = New cPrintReportEngine.cPrintLine
                                objLine.AddCol(30, "", StringAlignment.Far)
                                objReport.AddLine(objLine)
                            Next

                            objReport.Print(m_objReportView, mainModule.gblOptions.cThisECR.ReceiptPrinter, "Local Total Report")
                    End Select
                    ' Completion is reported and the form closed with OK, whichever report type
                    ' was handled.
                    Me.SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Report Complete"))
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                Else
                    ' A failed report is recorded as an error in m_objResult, using the
                    ' ResponseMessage text, and waits for the operator's OK instead of closing.
                    Me.SafeUpdateLabel("Error", szCmdData)
                    Me.m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    Me.m_objResult.ErrorText = szCmdData
                    Me.SafeShowOKButton(20)

                End If
            ' TransactionResult: the final outcome of the payment. Amounts are integers in minor
            ' units, so a TransactionAmount of 1099 becomes 10.99. guishown says whether the
            ' outcome has already been shown to the operator on the other side.
            Case eInstructionType.TransactionResult
                Dim bOK As Boolean = objDecoder.GetBool("ReturnValue")
                Dim iErrorCode As Long = objDecoder.GetLong("ResponseCode")
                Dim dAmount As Double = CDbl(objDecoder.GetInteger("TransactionAmount")) / 100
                Dim dCashBack As Double = CDbl(objDecoder.GetInteger("CashbackAmount")) / 100
                Dim dGratuity As Double = CDbl(objDecoder.GetInteger("GratuityAmount")) / 100

                Dim bGuiShown As Boolean = objDecoder.GetBool("guishown")
                ' The error text is built from the decoder before the branch, ready for the
                ' failure path.
                Dim szErrMsg As String = MakeResponseMsg(objDecoder)
                If bOK Then
                    Dim szCardNo As String = objDecoder.GetString("PanFirst6Digits")
                    ' The masked number is built only when both PanLength and the first digits are
                    ' present. For example, first six 123456 with PanLength 16 are padded to 12
                    ' characters, 123456******, and the last four then make 16. Otherwise only the
                    ' first digits, possibly empty, are stored.
                    If objDecoder.GetInteger("PanLength") > 0 AndAlso szCardNo.Length > 0 Then
                        szCardNo = szCardNo.PadRight(objDecoder.GetInteger("PanLength") - 4, "*"c)
                        szCardNo &= objDecoder.GetString("PanLast4Digits")
                    End If
                    m_objResult.AuthCode = objDecoder.GetString("AuthorisationCode")
                    m_objResult.Token = objDecoder.GetString("Token")
                    m_objResult.TransRef = objDecoder.GetString("TransactionRefNo")
                    m_objResult.MaskedCardNo = szCardNo
                    ' The scheme name is upper-cased before it is stored and logged.
                    m_objResult.CardType = objDecoder.GetString("SchemeName").ToUpper

                    cLog.Log(m_szAppPath, m_eLogID, "EFTConnectV3 Transaction OK: " & m_objResult.CardType & " Val: " & dAmount)
                    ' Refund-type forms store all three amounts negated, so a 10.99 refund is
                    ' recorded as -10.99.
                    If Me.IsRefundType = True Then
                        m_objResult.m_dValue = dAmount * -1
                        m_objResult.m_dCashBackTotal = dCashBack * -1
                        m_objResult.m_dGratuityTotal = dGratuity * -1
                    Else
                        m_objResult.m_dValue = dAmount
                        m_objResult.m_dCashBackTotal = dCashBack
                        m_objResult.m_dGratuityTotal = dGratuity
                    End If
                    ' The completion label appears only if the outcome was not already shown; the
                    ' form closes with OK either way.
                    If bGuiShown = False Then
                        Me.SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Transaction Complete") & ": " & Me.FormatVal(m_objResult.m_dValue))
                    End If
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                Else
                    ' The error is recorded before the form either waits or closes, so whoever
                    ' reads m_objResult sees it in both cases.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = szErrMsg
                    Me.SafeUpdateLabel("Error", m_objResult.ErrorText)
                    ' Only response code 100011 triggers this reset, and only when a transaction
                    ' object exists; other failures leave it untouched.
                    If iErrorCode = 100011 AndAlso m_objTransaction IsNot Nothing Then
                        m_objTransaction.ResetMediaSeqNo()
                    End If
                    cLog.Log(m_szAppPath, m_eLogID, "EFTConnectV3 Transaction Error: " & szErrMsg)
                    ' If the outcome was not shown elsewhere, the operator must acknowledge the
                    ' error with OK; otherwise the form closes at once with Cancel.
                    If bGuiShown = False Then

                        Me.SafeShowOKButton(20)
                    Else
                        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
                    End If
                End If
            ' Any other instruction goes, with all decoded fields, to the shared handler, whose
            ' returned text becomes the body of the reply object.
            Case Else
                szJSON &= Me.SafeHandleSage(eInstType, eGetValueType, iMaxValueLength, iMinValueLength, szMessage1, szMessage2, szMessage3, szMessage4, szCmdData, szItemData, szTerminalIP, iEftNo)
        End Select
        szJSON &= "}"
        ' The reply is the JSON object placed between character codes 2 and 4, set on the event
        ' args for this packet.
        e.ReplyData = (ChrW(2) & szJSON & ChrW(4))

    End Sub

    ''' <summary>
    ''' A disconnect only yields the thread; no result or button state changes, so the form keeps
    ''' waiting for other events.
    ''' </summary>
    Private Sub m_objEFTConnectv3TransactionStatus_OnDisconnect(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs) Handles m_objEFTConnectv3TransactionStatus.OnDisconnect
        System.Threading.Thread.Sleep(0)
    End Sub
#End Region
#Region "eService Transaction Status"
    ''' <summary>
    ''' Each status from this link replaces the Status label and removes any shown buttons.
    ''' </summary>
    Private Sub m_objeServiceTransaction_OnStatus(ByVal sender As Object, ByVal e As ceServiceEFT.EftEventArgs) Handles m_objeServiceTransaction.OnStatus
        Me.SafeUpdateLabel("Status", e.Status.Description)
        Me.SafeClearOciusButtons()
    End Sub

    ''' <summary>
    ''' Transaction prompts get answer buttons built from the prompt args. Any other prompt is shown
    ''' as plain status text, with the title cleared and no buttons.
    ''' </summary>
    Private Sub m_objeServiceTransaction_OnPrompt(ByVal sender As Object, ByVal e As ceServiceEFT.EftPromptArgs) Handles m_objeServiceTransaction.OnPrompt
        If e.PromptType = ceServiceEFT.eEftPromptType.eTransactionPrompt Then
            Me.SafeShoweServiceButtons(e)
        Else
            Me.Title = ""
            Me.SafeUpdateLabel("Status", e.TextLine)
            Me.SafeClearOciusButtons()
            Thread.Sleep(0)
        End If

    End Sub
    ''' <summary>
    ''' There are three outcomes: a link error (IsError), a completed exchange with a non-zero
    ''' result code, and result code 0. Only result code 0 closes the form; the other two wait for
    ''' the operator's OK.
    ''' </summary>
    Private Sub m_objeServiceTransaction_OnEndTransaction(ByVal sender As Object, ByVal e As ceServiceEFT.EndTransactionArgs) Handles m_objeServiceTransaction.OnEndTransaction
        Me.SafeClearOciusButtons()
        If e.IsError = False Then
            If e.TransactionResultCode = 0 Then
                ' With DCC exponent "2", the amount in the terminal's currency is recorded; any
                ' other exponent keeps TransactionAmount.
                If e.DCCCurrencyExponent = "2" Then ' DCC is 2 decimal point
                    m_objResult.m_dValue = e.TransactionAmountInTerminalCurrency
                Else
                    m_objResult.m_dValue = e.TransactionAmount
                End If
                ' The error state is cleared explicitly so an earlier failure on this form does
                ' not remain in the result.
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                m_objResult.ErrorText = String.Empty
                m_objResult.AuthCode = e.AuthCode
                m_objResult.Token = ""
                m_objResult.TransRef = e.TransactionNo
                m_objResult.MaskedCardNo = e.CardNo
                m_objResult.CardType = e.CardScheme
                m_objResult.m_dCashBackTotal = e.CashBackAmount
                m_objResult.m_dGratuityTotal = e.TipValue
                ' Refunds are stored negative by flipping the value and cashback just assigned.
                If e.TransactionType = ceServiceEFT.eTransType.eRefund Then
                    m_objResult.m_dValue = m_objResult.m_dValue * -1
                    m_objResult.m_dCashBackTotal = m_objResult.m_dCashBackTotal * -1
                End If

                Me.SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Transaction Complete") & ": " & Me.FormatVal(m_objResult.m_dValue))
                Me.CloseForm(Windows.Forms.DialogResult.OK)
            Else
                ' A non-zero result code records zero value but keeps the card details and auth
                ' code the terminal returned.
                m_objResult.m_dValue = 0
                m_objResult.AuthCode = e.AuthCode
                m_objResult.Token = ""
                m_objResult.TransRef = ""
                m_objResult.MaskedCardNo = e.CardNo
                m_objResult.CardType = e.CardScheme
                m_objResult.m_dCashBackTotal = e.CashBackAmount
                Me.SafeUpdateLabel("Error", e.TransactionResultError)
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = e.TransactionResultError

                Me.SafeShowOKButton(20)
            End If
        Else
            ' Link errors carry only ErrorMessage, so the card fields of m_objResult are left as
            ' they were.
            Me.SafeUpdateLabel("Error", e.ErrorMessage)
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = e.ErrorMessage

            Me.SafeShowOKButton(20)
        End If
    End Sub
    ''' <summary>
    ''' Receipts are printed on the till only when the device uses the till printer and a receipt
    ''' printer number above 0 is set. Every other path sets PrintErrorStage to eNone, so the link
    ''' is not left waiting for an operator decision.
    ''' </summary>
    Private Sub m_objeServiceTransaction_OnPrint(ByVal sender As Object, ByVal e As ceServiceEFT.EftPrintArgs) Handles m_objeServiceTransaction.OnPrint
        If Me.m_objDevice IsNot Nothing Then
            If m_objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.eUsePosPrinter Then
                If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                    Me.SafeClearOciusButtons()
                    Me.SafeUpdateLabel("Status", "Printing")
                    Dim fmtr As New cPrintDocument
                    fmtr.DocDesc = "EFT"
                    ' If no receipt document can be created, the stage is eNone and nothing is
                    ' printed.
                    If fmtr.CreateeServiceReceipt(e, gblOptions.cThisECR.ReceiptPrinter) Then

                        ' In beta mode, a bitmap of each receipt is also saved in the Card folder.
                        ' It is named by the transaction counter and number plus the receipt
                        ' type's numeric value.
                        If mainModule.gblOptions.bBeta Then
                            cUtilities.CreateFolder(Me.m_szAppPath & "\Card")
                            Dim font As System.Drawing.Font = cFonts.GetFont("Courier New", 11, FontStyle.Regular)
                            fmtr.SaveGraphic(Me.m_szAppPath, font, Me.m_szAppPath & "\Card\" & e.Receipt.TransactionCounterAndTransNo & "_" & CInt(e.ReceiptType) & ".bmp")
                            ' The font is disposed straight after the save because it is created
                            ' fresh for each receipt.
                            font.Dispose()
                            font = Nothing
                        End If
                        Dim szError As String = String.Empty
                        ' Unlike the other receipts here, this one is printed synchronously so its
                        ' success can be reported. On failure, error buttons are offered and
                        ' eShowingError tells the link a decision is pending.
                        If fmtr.Print(Me.m_szAppPath, gblOptions.cThisECR, False, szError, 0) = False Then
                            Me.SafeShoweServicePrintErrorButtons(fmtr, e, szError)
                            e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eShowingError
                        Else
                            e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eNone
                        End If
                    Else
                        e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eNone
                    End If

                Else
                    e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eNone
                End If
            Else
                e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eNone
            End If
        Else
            e.PrintErrorStage = ceServiceEFT.EftPrintArgs.ePrintErrorStage.eNone
        End If
    End Sub
    ''' <summary>
    ''' OK on the list control applies only to this EFT system. It is passed to the running
    ''' transaction together with the keypad and list. With no transaction, the form ends with a No
    ''' Transaction error.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Select Case m_objDevice.m_eEftSystem
            Case cEFTDevices.eEFTSystem.eServiceEFT
                If m_objeServiceTransaction IsNot Nothing Then
                    Me.SafeClearOciusButtons()
                    m_objeServiceTransaction.ActionButton(ceServiceEFT.eNumButtonType.eListOK, Me.KeyPadControl1, Me.RoundedListview1)
                Else
                    ' The form closes with OK even here; the error is carried by m_objResult's
                    ' error code rather than by the dialog result.
                    m_bCancelPressed = True
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("No Transaction")
                    cLog.Log(Me.m_szAppPath, Me.m_eLogID, m_objResult.ErrorText)
                    ' Threads are closed before the form so no background work outlives it.
                    Me.CloseThreads()
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors the OK handler, but passes the list's cancel button to the transaction.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As System.Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Select Case m_objDevice.m_eEftSystem
            Case cEFTDevices.eEFTSystem.eServiceEFT
                If m_objeServiceTransaction IsNot Nothing Then
                    Me.SafeClearOciusButtons()
                    m_objeServiceTransaction.ActionButton(ceServiceEFT.eNumButtonType.eListCancel, Me.KeyPadControl1, Me.RoundedListview1)
                Else
                    m_bCancelPressed = True
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("No Transaction")
                    cLog.Log(Me.m_szAppPath, Me.m_eLogID, m_objResult.ErrorText)
                    Me.CloseThreads()
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Raised when no transaction response was obtained. The result becomes an error with zero
    ''' value and no cashback, and the operator is asked to check the terminal and choose Retry or
    ''' Abort.
    ''' </summary>
    Private Sub m_objeServiceTransaction_OnTransactionError(ByVal sender As Object, ByVal e As ceServiceEFT.EndTransactionArgs) Handles m_objeServiceTransaction.OnTransactionError
        Me.SafeClearOciusButtons()
        m_objResult.m_dValue = 0
        m_objResult.AuthCode = e.AuthCode
        m_objResult.Token = ""
        m_objResult.TransRef = ""
        m_objResult.MaskedCardNo = e.CardNo
        m_objResult.CardType = e.CardScheme
        m_objResult.m_dCashBackTotal = 0
        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
        m_objResult.ErrorText = e.TransactionResultError

        Me.SafeUpdateLabel("Error", "Failed To Get Transaction Response.  Check Terminal And Press Retry")
        Me.SafeShowRetryAbortButtons(20)
    End Sub

    Private Sub m_objeServiceTransaction_OnAskPrint(ByVal sender As Object, ByVal e As ceServiceEFT.EftPrintArgs) Handles m_objeServiceTransaction.OnAskPrint
        Me.SafeShoweServiceAskPrintErrorButtons(e)

    End Sub
    Private Sub m_objeServiceTransaction_UpdateStatus(ByVal sender As Object, ByVal e As ceServiceEFT.StatusEventArgs) Handles m_objeServiceTransaction.UpdateStatus
        ' Only the form's prompt text changes; buttons and the result stay as they are.
        Me.Prompt = e.StatusText
    End Sub

    ''' <summary>
    ''' Shows m_objPrintDoc, if one exists, in a modal topmost viewer 100 pixels shorter than the
    ''' screen; the viewer is disposed once it is closed.
    ''' </summary>
    Private Sub m_objeServiceTransaction_PreviewPrint(ByVal sender As Object, ByVal e As ceServiceEFT.EftPrintArgs) Handles m_objeServiceTransaction.PreviewPrint
        If Me.m_objPrintDoc IsNot Nothing Then
            Dim objView As New frmViewReceipt(Me.m_objPrintDoc, False, False)
            objView.TopMost = True
            objView.Height = gblOptions.ScreenRect.Height - 100
            objView.Title = cUsrTxt.Txt("Preview")
            objView.BringToFront()
            objView.ShowDialog()
            objView.Dispose()
        End If
    End Sub
#End Region
#Region "WorldPay Events"
    ''' <summary>
    ''' Field 2 of the question holds the transaction type. Only cashback and signature questions
    ''' are answered; any other type leaves e.Response untouched.
    ''' </summary>
    Private Sub m_objWorldPayHost_OnTransactionQuestion(ByVal sender As Object, ByVal e As cWorldPayHosp.OnTransactionQuestionEventArgs) Handles m_objWorldPayHost.OnTransactionQuestion
        Select Case CType(e.Data.GetValueAsInt(2), cWorldPayHosp.eTransactionTypes)

            Case cWorldPayHosp.eTransactionTypes.eCashbackTransaction
                Dim dAmount As Double = e.Data.GetValueAsDouble(3)
                Dim bTimeOut As Boolean = False
                ' The amount in field 3 is offered to the operator, and the chosen amount is sent
                ' back.
                Dim dReturnAmount As Double = GetCashBackAmount(bTimeOut, 175, dAmount)
                ' The reply carries the transaction reference in field 1, a fixed 64 in field 2
                ' and the chosen amount in field 4.
                e.Response.AddData(1, e.TransRef)
                e.Response.AddData(2, 64)
                e.Response.AddData(4, dReturnAmount)

                ' Field 101 is echoed for terminal pay types and field 107 otherwise; the
                ' signature reply below follows the same rule.
                If e.PayType = cEFTDeviceRec.eWorldPayType.eTerminal Then
                    e.Response.AddData(101, e.Data.GetValue(101))
                Else
                    e.Response.AddData(107, e.Data.GetValue(107))
                End If

            Case cWorldPayHosp.eTransactionTypes.eSignatureVerification
                Dim objMsgBox As New frmMsgBox("Signature", "Signature OK ?")
                objMsgBox.TopMost = True
                objMsgBox.initYesNo()
                ' The box closes itself after the 175 timeout with the second button selected,
                ' which leads to reply "1".
                objMsgBox.SetAutoCloseTimeOut(175, frmPopupBase.eButtonSelected.eButton2)
                objMsgBox.ShowDialog()
                Dim szReply As String
                ' Only the first button (Yes) replies "0"; any other selection replies "1".
                If objMsgBox.ButtonSelected = Global.PosLink.frmPopupBase.eButtonSelected.eButton1 Then
                    szReply = "0" '"Yes"
                Else
                    szReply = "1" '"No"
                End If
                objMsgBox.Dispose()
                e.Response.AddData(1, e.TransRef)
                ' Field 2 carries a fixed 66 here, and the answer goes in field 108.
                e.Response.AddData(2, 66)
                If e.PayType = cEFTDeviceRec.eWorldPayType.eTerminal Then
                    e.Response.AddData(101, e.Data.GetValue(101))
                Else
                    e.Response.AddData(107, e.Data.GetValue(107))
                End If
                e.Response.AddData(108, szReply)

        End Select
    End Sub

    Private Sub m_objPaySenseConnectRequest_OnUpdateStatus(ByVal sender As Object, ByVal e As cPaymentSenseRequests.StatusEventArgs) Handles m_objPaySenseConnectRequest.OnUpdateStatus
        SafeUpdateLabel(e.m_szTitle, e.m_szMessage)

    End Sub

#End Region
#Region "Terminal Events"
    ''' <summary>
    ''' The Ocius transaction link's reply to the T record: a receipt (XML=) is printed, and the
    ''' result either records the payment and closes the form or is shown as the terminal's error.
    ''' </summary>
    Private Sub m_objOciusTransaction_onTransactionDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objOciusTransaction.onTransactionDataRecieved
        ' The raw reply is logged before filtering, so empty and TIMEOUT replies still appear in
        ' the log.
        cLog.Log(m_szAppPath, m_eLogID, "TRANS: " & e.Data)
        If e.Data.Length = 0 OrElse e.Data.ToUpper = "TIMEOUT" Then Exit Sub
        ' An XML= message is a receipt. It is printed and the handler returns without touching the
        ' result flags, since the transaction reply is still to come.
        If e.Data.ToUpper.StartsWith("XML=") Then
            HandleXMLPrinting(e.Data, cUsrTxt.Txt("Printing Receipt"), True)
            Exit Sub
        End If

        ' Both flags are set before decoding, so any reply other than a receipt counts as the
        ' transaction message, approved or not.
        m_bGotTransMessage = True
        m_bResultRecieved = True
        m_objOciusTRecord.DecodeReply(e.Data)
        ' TransactionResult 0 is success; any other value is shown as the terminal's error and
        ' waits for OK.
        If m_objOciusTRecord.TransactionResult = 0 Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
            m_objResult.m_dValue = m_objOciusTRecord.TotalValue
            m_objResult.m_dAuthedValue = m_objOciusTRecord.TotalValue
            m_objResult.TransRef = m_objOciusTRecord.MerchantReferenceNumberInvoice
            m_objResult.m_dGratuityTotal = m_objOciusTRecord.GratuityValue
            m_objResult.m_dCashBackTotal = m_objOciusTRecord.CashBackValue
            m_objResult.m_dCharityDonationValue = m_objOciusTRecord.CharityDonationValue
            m_objResult.Token = m_objOciusTRecord.TokenID
            m_objResult.CardNumberHash = m_objOciusTRecord.CardNumberHash
            m_objResult.CardType = m_objOciusTRecord.CardType
            m_objResult.StartDate = m_objOciusTRecord.StartDate
            m_objResult.CardExpiryDate = m_objOciusTRecord.CardExpiryDate
            m_objResult.AuthCode = m_objOciusTRecord.AuthCode
            m_objResult.MaskedCardNo = m_objOciusTRecord.CardNumber
            m_objResult.IssueNo = m_objOciusTRecord.IssueNo
            ' The receipt-printed flags are copied into the result so the caller knows which
            ' copies already came out.
            m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
            m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
            m_objResult.EFTType = m_eEFTType
            ' ErrorText holds the raw reply even on success.
            m_objResult.ErrorText = e.Data
            SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("#1 Transaction Complete #2", m_objOciusTRecord.CardType, FormatVal(m_objOciusTRecord.TotalValue)))
            CloseForm(DialogResult.OK)
        Else
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = m_objOciusTRecord.TransactionError
            SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)
        End If
        ' e is passed ByRef, so setting DisConnect asks the link to drop the connection after this
        ' reply, whichever outcome was taken.
        If m_objOciusTRecord.IsTerminate Then e.DisConnect = True
    End Sub

    ''' <summary>
    ''' The Ocius logon link's reply after a logon: a refused logon is shown with Abort, and a
    ''' record that asks to terminate closes the link.
    ''' </summary>
    Private Sub m_objOciusLogon_onTransactionDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objOciusLogon.onTransactionDataRecieved
        cLog.Log(m_szAppPath, m_eLogID, "LOGON: " & e.Data)
        If e.Data.Length = 0 OrElse e.Data.ToUpper = "TIMEOUT" Then Exit Sub
        ' The logon record is decoded on every non-empty reply.
        m_objOciusLRecord.DecodeReply(e.Data)
        If m_objOciusLRecord.LoggedIn Then
            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logged On"))
        ElseIf m_objOciusLRecord.LogonError.Length > 0 Then
            SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objOciusLRecord.LogonError)
            SafeShowAbortButton()
        End If
        If m_objOciusLRecord.IsTerminate Then e.DisConnect = True
    End Sub

    ''' <summary>
    ''' EasyVTerminal's status port: information is shown (with Abort where the terminal allows
    ''' it), and a question to the till gets its buttons.
    ''' </summary>
    Private Sub m_objWorldPayStatus_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objWorldPayStatus.onStatusDataRecieved
        If m_objWorldPayStatusRec Is Nothing OrElse e.Data.Length = 0 Then Exit Sub
        ' Reset clears the shared status record so fields from an earlier message do not carry
        ' into this one.
        m_objWorldPayStatusRec.Reset()
        m_objWorldPayStatusRec.DecodeReply(e.Data)
        Select Case m_objWorldPayStatusRec.MsgType
            Case cWorldPayStatusRec.enumMsgType.eStatusInfo
                SafeUpdateLabel("WorldPay", m_objWorldPayStatusRec.DataString)
                ' Abort is offered only when the message allows it and the device permits
                ' cancelling; otherwise buttons are removed.
                If m_objWorldPayStatusRec.ShowAbort AndAlso Not m_objDevice.DisableCancelTransaction Then
                    SafeShowAbortButton()
                Else
                    SafeClearOciusButtons()
                End If
            Case cWorldPayStatusRec.enumMsgType.ePosResponse
                ' A question to the till is answered through buttons built from the decoded
                ' record.
                SafeShowWorldPayButtons(m_objWorldPayStatusRec)
        End Select
    End Sub

    ''' <summary>
    ''' EasyVTerminal's receipt port: each receipt it sends is printed as it comes on this till's
    ''' receipt printer.
    ''' </summary>
    Private Sub m_objWorldPayPrinter_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objWorldPayPrinter.onStatusDataRecieved
        If e.Data.Length = 0 OrElse e.Data.ToUpper = "TIMEOUT" Then Exit Sub
        ' CRs are dropped and the text is split on LF, so "A\r\nB" prints as the two lines A and
        ' B.
        PrintTextReceipt("WorldPay EFT Receipt", e.Data.Replace(vbCr, String.Empty).Split(CChar(vbLf)))
    End Sub

    ''' <summary>
    ''' EFTConnect's print port (PayScence): a receipt message is printed on this till's receipt
    ''' printer.
    ''' </summary>
    Private Sub m_objPayScencePrintServer_OnPacketsRecieved(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs) Handles m_objPayScencePrintServer.OnPacketsRecieved
        ' Error events, empty messages and receipts with no decoded lines are all ignored.
        If e.IsError OrElse String.IsNullOrEmpty(e.Message) Then Exit Sub
        Dim objReceiptMsg As New cGetPayScenceResult.cReceiptMsg
        objReceiptMsg.DecodeReceiptMsg(e.Message)
        If objReceiptMsg.m_arrLines Is Nothing Then Exit Sub
        SafeUpdateLabel("Status", "Printing Receipt")
        ' Only each line's text is printed; other fields of the decoded lines are dropped, and
        ' every line is left justified.
        PrintTextReceipt("PayScence EFT Receipt", Array.ConvertAll(objReceiptMsg.m_arrLines, Function(objLine) objLine.m_szText))
    End Sub

    ''' <summary>
    ''' Prints text lines as a receipt on this till's receipt printer, left justified and without
    ''' the logo.
    ''' </summary>
    Private Sub PrintTextReceipt(ByVal szDocDesc As String, ByVal arrLines As String())
        ' A receipt printer number below 1 skips the receipt entirely.
        If gblOptions.cThisECR.ReceiptPrinter < 1 Then Exit Sub
        Dim objDoc As New cPrintDocument
        objDoc.DocDesc = szDocDesc
        objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
        objDoc.SendLogo = False
        For Each szLine As String In arrLines
            Dim objLine As New cPrintDocLine
            objLine.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
            objDoc.AddLine = objLine
        Next
        ' The document is handed to PrintOnThread, so this handler does not wait for the printer.
        objDoc.PrintOnThread(m_szAppPath, gblOptions.cThisECR)
    End Sub

    ''' <summary>
    ''' Paymentsense Cloud's notices while a transaction runs: each is shown, and Abort is offered
    ''' while the card is awaited (unless the device forbids cancelling).
    ''' </summary>
    Private Sub m_objPaySenseConnectRequest_OnTransactionResult(ByVal sender As Object, ByVal e As cPaymentSenseRequests.TransEventArgs) Handles m_objPaySenseConnectRequest.OnTransactionResult
        If String.IsNullOrEmpty(e.m_szNotification) Then Exit Sub
        ' Underscores become spaces for display, so PRESENT_CARD shows as PRESENT CARD; the
        ' comparison below still uses the raw value.
        SafeUpdateLabel("Paymentsense Cloud", e.m_szNotification.Replace("_", " "))
        If e.m_szNotification = "PRESENT_CARD" AndAlso Not m_objDevice.DisableCancelTransaction Then
            SafeShowAbortButton()
        Else
            SafeClearOciusButtons()
        End If
    End Sub

    ''' <summary>
    ''' A Verifone Point stage: its message is shown and, where the terminal waits for the till,
    ''' the buttons that answer it; the completed stage records the payment and closes the form.
    ''' </summary>
    Private Sub m_objVerifonePoint_UpdateStatus(ByVal sender As Object, ByVal e As cVerifonePoint.StageEventArgs) Handles m_objVerifonePoint.UpdateStatus, m_objVerifonePointSecond.UpdateStatus
        ' The stage message is always shown first, and the Select then adds or removes buttons for
        ' that stage.
        SafeUpdateLabel("Verifone Point", e.m_szMessage)
        Select Case e.m_eStage
            Case cVerifonePoint.StageEventArgs.eStage.eWaitingForCard
                If Not m_objDevice.DisableCancelTransaction Then SafeShowAbortButton()
            Case cVerifonePoint.StageEventArgs.eStage.eCustomerReceipt
                ' At each receipt stage, the operator's print choice is awaited through buttons,
                ' or, when the device has no prompt, the receipt prints at once and the next stage
                ' starts.
                If m_objDevice.PromptForEFTCustomerReceipt Then
                    SafeShowPrintCustomerReceipt("Verifone Point", eEnumButtonAction.ePrintCustomerReceipt)
                Else
                    PrintVerifonePointReceipt(e.m_objReceipt, "Printing Customer Receipt")
                    m_objVerifonePoint.ProgressNextStage()
                End If
            Case cVerifonePoint.StageEventArgs.eStage.eMerchantReceipt
                If m_objDevice.PromptForEFTMerchantReceipt Then
                    SafeShowPrintMerchantReceipt("Verifone Point", eEnumButtonAction.ePrintMerchantReceipt)
                Else
                    PrintVerifonePointReceipt(e.m_objReceipt, "Printing Merchant Receipt")
                    m_objVerifonePoint.ProgressNextStage()
                End If
            Case cVerifonePoint.StageEventArgs.eStage.eCallAuthCentre
                SafeShowCallAuthCentreButton()
            Case cVerifonePoint.StageEventArgs.eStage.eDuplicateTransaction
                SafeShowForceDuplicateButton()
            Case cVerifonePoint.StageEventArgs.eStage.eSignature
                SafeShowSignatureButton("Verifone Point", 65)
            ' An eComplete with an error keeps the form open for OK; otherwise SetCardResult
            ' records the amounts and card details.
            Case cVerifonePoint.StageEventArgs.eStage.eComplete
                If e.m_bError Then
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = e.m_szMessage
                    SafeShowOKButton(20)
                Else
                    SetCardResult(e.m_dValue, e.m_dCashBack, e.m_dGratuity, e.m_szAuthCode, e.m_szTransRef, e.m_szCardType, e.m_szMaskedCardNo)
                End If
            ' Any other stage removes the buttons and leaves only the message.
            Case Else
                SafeClearOciusButtons()
        End Select
    End Sub
#End Region
End Class
