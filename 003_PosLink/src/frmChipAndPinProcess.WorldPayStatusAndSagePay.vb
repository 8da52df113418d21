' Handles status events from the Worldpay host and instruction callbacks from Sage Pay for the
' chip-and-PIN popup, and builds printed and on-screen EFT reports. Worldpay events update the
' status label and buttons. On an error or cancel they record the failure in the shared
' m_objResult. On completion they fill m_objResult from the reply record and close the form with
' OK, so the caller reads the result only after the close. Sage Pay instructions become a user
' prompt whose answer is appended to a JSON reply string. The remaining helpers join reply message
' texts and render report lines to the receipt printer, the report view or a print report engine.
Imports System.Threading
Imports CustomControl
Imports EposDatabase
Imports EposWebComms

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Message Queue Functions"

#End Region

    ''' <summary>
    ''' Every branch that ends the transaction (error, cancel, complete) sets e.Disconnect to True
    ''' before returning. eStatus deliberately does nothing, and any unknown command is only logged.
    ''' </summary>
    Private Sub m_objWorldPayHost_OnStatus(ByVal sender As Object, ByVal e As cWorldPayHosp.StatusEventArgs) Handles m_objWorldPayHost.OnStatus
        cLog.Log(m_szAppPath, m_eLogID, "In frmChipPinProcess.OnStatus: " & e.Status & " Cmd: " & e.Command)

        ' An empty status leaves the previous label text showing rather than blanking it.
        If e.Status.Length > 0 Then
            SafeUpdateLabel("Worldpay", e.Status)
        End If

        Select Case e.Command
            Case cWorldPayHosp.StatusEventArgs.eCommand.eTransactionInProgress
                SafeClearOciusButtons()

            Case cWorldPayHosp.StatusEventArgs.eCommand.eCancelFromPayAtTable
                SafeShowWorldPayAbortButton(e.Command)

            Case cWorldPayHosp.StatusEventArgs.eCommand.eTimeout
                SafeShowAbortButton()

            Case cWorldPayHosp.StatusEventArgs.eCommand.eError
                ' A failure is recorded in m_objResult before the OK button appears, so the result
                ' already holds the error code and text when the user closes the form. Cancel
                ' follows the same steps but passes 10 instead of 20 to SafeShowOKButton.
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = e.Status
                e.Disconnect = True

                SafeShowOKButton(20)

            Case cWorldPayHosp.StatusEventArgs.eCommand.eCanceled
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = e.Status
                e.Disconnect = True

                SafeShowOKButton(10)
                SafeUpdateLabel("Worldpay", e.Status)
                SafeRefresh()

            Case cWorldPayHosp.StatusEventArgs.eCommand.eComplete
                cLog.Log(m_szAppPath, m_eLogID, "frmChipPinProcess.OnStatus Got Complete")

                Dim iNumber As Integer
                ' Amounts arrive as whole minor units in numbered reply fields. VB's / operator
                ' divides as floating point, so "1250" becomes 12.5, not 12.
                iNumber = cUtilities.StringToInt(e.DataRes.GetValue(38))
                m_objResult.m_dValue = iNumber / 100

                Dim iCharity As Integer = cUtilities.StringToInt(e.DataRes.GetValue(74))
                m_objResult.m_dCharityDonationValue = iCharity / 100

                iNumber = cUtilities.StringToInt(e.DataRes.GetValue(40))
                m_objResult.m_dGratuityTotal = iNumber / 100

                iNumber = cUtilities.StringToInt(e.DataRes.GetValue(39))
                m_objResult.m_dCashBackTotal = iNumber / 100

                ' The sign is applied after the division, so a refund of "1250" ends up as -12.5
                ' in m_dValue, and the gratuity, cashback and charity amounts flip the same way.
                If e.Refund = True Then
                    m_objResult.m_dValue *= -1
                    m_objResult.m_dGratuityTotal *= -1
                    m_objResult.m_dCashBackTotal *= -1
                    m_objResult.m_dCharityDonationValue *= -1
                End If

                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                m_objResult.TransRef = e.DataRes.GetValue(98)
                m_objResult.CardType = e.DataRes.GetValue(6)
                m_objResult.AuthCode = e.DataRes.GetValue(4)
                m_objResult.MaskedCardNo = e.DataRes.GetValue(5)
                m_objResult.IssueNo = e.DataRes.GetValueAsInt(30)
                m_objResult.CardExpiryDate = e.DataRes.GetValue(37)

                m_objResult.ErrorText = String.Empty
                ' The receipt-printed flags are read at completion time, so they reflect whatever
                ' receipts were printed during this transaction.
                m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted()
                m_objResult.MerchantEftPrinted = MerchantReceiptPrinted()

                m_objResult.EFTType = m_eEFTType
                m_objResult.AuthDateTime = cWorldPayTRecord.MakeAuthDateTime(e.DataRes.GetValue(8), e.DataRes.GetValue(9))
                m_objResult.EFTCurrency = e.DataRes.GetValue(70)
                m_objResult.CardIssueCode = e.DataRes.GetValue(60)
                m_objResult.CardIssueCodeDesc = cWorldPayTRecord.GetCardType(e.DataRes.GetValue(60))

                ' The order matters: m_objResult is fully populated first, then the connection is
                ' flagged for disconnect, worker threads are closed, and only then does the form
                ' close with OK.
                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("#1 Transaction Complete #2", m_objResult.CardType, FormatVal(m_objResult.m_dValue)))
                e.Disconnect = True
                CloseThreads()
                CloseForm(DialogResult.OK)

            Case cWorldPayHosp.StatusEventArgs.eCommand.eStatus
                'do nothing here

            Case Else
                'string hasn't come in correctly
                cLog.Log(m_szAppPath, m_eLogID, "frmChipPinProcess.OnStatus Unhandled Command Type: " & e.Command)
        End Select
        cLog.Log(m_szAppPath, m_eLogID, "Out frmChipPinProcess.OnStatus")
    End Sub

#Region "Sage Pay Functions"

    ''' <summary>
    ''' Joins only the non-empty parts with ", ", so ("A", "", "C", "") gives "A, C" and four empty
    ''' parts give an empty string. The inputs must not be Nothing, because .Length is read on each
    ''' one.
    ''' </summary>
    Private Function GetFullMsg(ByVal szMessage1 As String, ByVal szMessage2 As String, ByVal szMessage3 As String, ByVal szMessage4 As String) As String
        Dim szRetVal As String = String.Empty

        If szMessage1.Length > 0 Then
            If szRetVal.Length > 0 Then szRetVal &= ", "
            szRetVal &= szMessage1
        End If
        If szMessage2.Length > 0 Then
            If szRetVal.Length > 0 Then szRetVal &= ", "
            szRetVal &= szMessage2
        End If
        If szMessage3.Length > 0 Then
            If szRetVal.Length > 0 Then szRetVal &= ", "
            szRetVal &= szMessage3
        End If
        If szMessage4.Length > 0 Then
            If szRetVal.Length > 0 Then szRetVal &= ", "
            szRetVal &= szMessage4
        End If

        Return szRetVal
    End Function

    ''' <summary>
    ''' Always starts the reply with the Message, ItemData, ValueType, TerminalIP and EftNo fields,
    ''' then appends at most one answer field depending on the instruction. Instruction types not
    ''' handled below return only those header fields.
    ''' </summary>
    Private Function SafeHandleSage(ByVal iMessage As eInstructionType, ByVal eValueType As eSagePayGetValueType, ByVal iMaxValueLength As Integer, ByVal iMinValueLength As Integer, ByVal szMessage1 As String, ByVal szMessage2 As String, ByVal szMessage3 As String, ByVal szMessage4 As String, ByVal szRespomseMessage As String, ByVal szItemData As String, ByVal szIP As String, ByVal iEftNo As Integer) As String
        Dim szResponse As String = String.Empty
        szResponse &= cUtilities.AddJSONField("Message", iMessage, False, True)
        szResponse &= cUtilities.AddJSONField("ItemData", szItemData, True, True)
        szResponse &= cUtilities.AddJSONField("ValueType", eValueType, False, True)
        szResponse &= cUtilities.AddJSONField("TerminalIP", szIP, True, True)
        szResponse &= cUtilities.AddJSONField("EftNo", iEftNo, False, True)

        If String.IsNullOrEmpty(szIP) Then
            System.Threading.Thread.Sleep(0)
        End If

        Select Case iMessage
            Case eInstructionType.PATEnquiry
                ' A new session object is created for each enquiry from the app path and m_objEcr.
                ' It receives the item data, the response message and the JSON built so far.
                Dim objSAGE As cPsdkSession = New cPsdkSession(m_szAppPath, m_objEcr)
                objSAGE.HandlePayAtTableEnquiry(szItemData, szRespomseMessage, szResponse)

            Case eInstructionType.ShowButtonPrompt
                Dim arrItems() As String = Nothing
                Dim eReply As frmPopupBase.eButtonSelected

                ' Message 1 is always the first button, even when it is empty. Each later
                ' non-empty message takes its own fixed slot, and ReDim Preserve keeps the earlier
                ' entries as the array grows.
                ReDim Preserve arrItems(0)
                arrItems(0) = szMessage1
                If szMessage2.Length > 0 Then
                    ReDim Preserve arrItems(1)
                    arrItems(1) = szMessage2
                End If
                If szMessage3.Length > 0 Then
                    ReDim Preserve arrItems(2)
                    arrItems(2) = szMessage3
                End If
                If szMessage4.Length > 0 Then
                    ReDim Preserve arrItems(3)
                    arrItems(3) = szMessage4
                End If
                ' The prompt is given 60 and eButton2 as the default; the raw button enum is
                ' written back as ButtonResponse.
                eReply = ShowButtonPrompt(String.Empty, szRespomseMessage, 60, eButtonSelected.eButton2, arrItems)
                szResponse &= cUtilities.AddJSONField("ButtonResponse", eReply, False, False)

            Case eInstructionType.AskQuestion
                Dim szMsg As String
                Dim iAnswer As eButtonSelected
                Dim bAnswer As Boolean

                szMsg = GetFullMsg(szMessage1, szMessage2, szMessage3, szMessage4)

                iAnswer = ShowButtonPrompt(String.Empty, szMsg, 60, eButtonSelected.eButton2, "Yes", "No")

                ' Only eButton1 ("Yes") yields True; "No" or any other reply, such as a default
                ' selection, yields False.
                bAnswer = False
                Select Case iAnswer
                    Case eButtonSelected.eButton1
                        bAnswer = True

                    Case eButtonSelected.eButton2
                        bAnswer = False

                End Select

                szResponse &= cUtilities.AddJSONField("QuestionResponse", bAnswer, False, False)

            Case eInstructionType.DisplayMessageWithOkButton
                Dim szMsg As String

                szMsg = GetFullMsg(szMessage1, szMessage2, szMessage3, szMessage4)

                ShowButtonPrompt(String.Empty, szMsg, 60, eButtonSelected.eButton1, "Ok")

                ' The acknowledgement is always reported as True, whatever happened at the prompt.
                szResponse &= cUtilities.AddJSONField("QuestionResponse", True, False, False)

            Case eInstructionType.GetValue
                'need to get a value from the user
                Dim szVal As String = String.Empty

                Select Case eValueType
                    Case eSagePayGetValueType.AlphaNumeric
                        Dim szMsg As String

                        ' Line feeds are turned into ", " so the prompt text stays on one line.
                        ' When no response message exists, message 2 becomes the prompt and
                        ' messages 3 and 4 are joined as its second text.
                        szRespomseMessage = szRespomseMessage.Replace(vbLf, ", ")

                        If szRespomseMessage.Length > 0 Then
                            szVal = ShowAlphaPrompt(szRespomseMessage, String.Empty, 0, iMaxValueLength)
                        Else
                            'get full msg now
                            szMsg = GetFullMsg(String.Empty, String.Empty, szMessage3, szMessage4)
                            szVal = ShowAlphaPrompt(szMessage2, szMsg, 0, iMaxValueLength)
                        End If

                    Case eSagePayGetValueType.Currency
                        ' Currency and Numeric differ only in the first keypad argument (2 versus
                        ' 0). A cancelled keypad leaves szVal empty.
                        Dim objDialogResult As KeyPadDialogResult = ShowKeyPadPrompt(2, 13, 10000, szRespomseMessage, 60)
                        If objDialogResult.m_bCancel = False Then
                            szVal = cUtilities.StringToDecimal(objDialogResult.m_szVal)
                        End If

                    Case eSagePayGetValueType.Numeric
                        Dim objDialogResult As KeyPadDialogResult = ShowKeyPadPrompt(0, 13, 10000, szRespomseMessage, 60)
                        If objDialogResult.m_bCancel = False Then
                            szVal = cUtilities.StringToDecimal(objDialogResult.m_szVal)
                        End If
                End Select
                ' The key name is spelled "EnterdValue" and must match what the receiver reads.
                ' The value is empty when the prompt was cancelled or the value type matched no
                ' case.
                szResponse &= cUtilities.AddJSONField("EnterdValue", szVal, True, False)

            ' PrintData adds no answer field, so its reply carries only the header fields.
            Case eInstructionType.PrintData

        End Select

        Return szResponse
    End Function

    Private Sub PrintArray(ByVal szTitle As String, ByVal arrLines As ArrayList)
        ' Printing happens only when a receipt printer number above zero is configured. Each line
        ' is sent left-justified without a logo through PrintOnThread. The report view is filled
        ' independently of the printer.
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            SafeUpdateLabel("Status", "Printing Report")

            Dim objPrintDoc As cPrintDocument = New cPrintDocument
            Dim objPrintLine As cPrintDocLine

            objPrintDoc.DocDesc = "EFTReport"
            objPrintDoc.PrinterNo = mainModule.gblOptions.cThisECR.ReceiptPrinter
            objPrintDoc.SendLogo = False

            'loop thron lines now
            For Each szLine As String In arrLines
                objPrintLine = New cPrintDocLine
                objPrintLine.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                objPrintDoc.AddLine = objPrintLine
            Next

            objPrintDoc.PrintOnThread(m_szAppPath, mainModule.gblOptions.cThisECR)
        End If

        If m_objReportView IsNot Nothing Then
            Dim szFontName As String = cGlobalOptions.GetOption.m_ReportFontName

            'clear previouse report
            m_objReportView.ClearReport()
            ' The body column width is measured as the width of 16 'X' characters in the view's
            ' current font, while the title column uses a fixed 400.
            Dim fWidth As Single = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, Drawing.FontStyle.Regular)

            'make title line
            Dim arrItems(0) As String
            arrItems(0) = szTitle
            m_objReportView.ColInfo(1, New ReportViewCol(0, 400, StringAlignment.Near, 10, szFontName))
            m_objReportView.AddLine(arrItems, String.Empty, 10, FontStyle.Bold, m_objJournalFontColour, ReportViewLine.enumPrinterLineTypes.eReportTitle, False)

            'add lines in array
            For Each szLine As String In arrLines
                ' The array is recreated for each line, and the column layout is reset to the
                ' narrower 8-point body column after the 10-point bold title.
                ReDim arrItems(0)
                arrItems(0) = szLine
                m_objReportView.ColInfo(1, New ReportViewCol(0, fWidth, StringAlignment.Near, 8, szFontName))
                m_objReportView.AddLine(arrItems, ReportViewLine.enumPrinterLineTypes.eNormal)
            Next

            m_objReportView.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Each key is szType followed by the series index, and only keys present in the decoder
    ''' produce a line. The blank line and centred title are emitted once, before the first present
    ''' key, so a series with no matching keys prints nothing at all.
    ''' </summary>
    Private Sub MakePAXReport(ByVal szTitle As String, ByVal szType As String, ByVal arrReportSeries As ArrayList, ByVal objXMLDecoder As cXMLDecoder, ByVal objPAXReport As cPrintReportEngine)
        Dim bTitle As Boolean = True
        Dim objPrintLine As cPrintReportEngine.cPrintLine

        For Each objIndexDescription As cIndexDescription In arrReportSeries
            If objXMLDecoder.HasField(szType & objIndexDescription.m_szIndex) Then
                If bTitle Then
                    'make blank line
                    objPrintLine = New cPrintReportEngine.cPrintLine
                    objPrintLine.AddCol(30, "", StringAlignment.Center)
                    objPAXReport.AddLine(objPrintLine)

                    'make title line
                    objPrintLine = New cPrintReportEngine.cPrintLine
                    objPrintLine.AddCol(30, szTitle, StringAlignment.Center)
                    objPAXReport.AddLine(objPrintLine)

                    bTitle = False
                End If

                ' Values are read as integer minor units, so 4599 prints as 45.99. The 20-wide
                ' description column plus the 10-wide amount column match the 30 width of the
                ' title.
                Dim dAmount As Double = objXMLDecoder.GetInt(szType & objIndexDescription.m_szIndex) / 100

                objPrintLine = New cPrintReportEngine.cPrintLine
                objPrintLine.AddCol(20, objIndexDescription.m_szDescription, StringAlignment.Near)
                objPrintLine.AddCol(10, cUtilities.FormatVal(dAmount), StringAlignment.Far)
                objPAXReport.AddLine(objPrintLine)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike GetFullMsg, this joins texts with new lines. Message 1 is always the start, even when
    ''' empty, so ("", "B", "", "") gives a new line followed by "B".
    ''' </summary>
    Private Function MakeResponseMsg(ByVal objDecoder As cSimpleJSONRead) As String
        Dim szMessage1 As String = objDecoder.GetString("ResponseMessage1")
        Dim szMessage2 As String = objDecoder.GetString("ResponseMessage2")
        Dim szMessage3 As String = objDecoder.GetString("ResponseMessage3")
        Dim szMessage4 As String = objDecoder.GetString("ResponseMessage4")
        Dim szMsg As String = szMessage1

        If szMessage2.Length > 0 Then szMsg &= vbNewLine & szMessage2
        If szMessage3.Length > 0 Then szMsg &= vbNewLine & szMessage3
        If szMessage4.Length > 0 Then szMsg &= vbNewLine & szMessage4

        Return szMsg
    End Function


#End Region

End Class
