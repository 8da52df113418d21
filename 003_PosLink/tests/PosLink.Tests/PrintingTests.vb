''' <summary>
''' Printing: the receipt of a paid sale reaches the receipt printer on a loopback TCP port; a receipt printer that
''' does not answer is reported, and the sale is stored all the same; so is a printer on another terminal's port whose send
''' fails; a receipt template designed on its screen prints the sale's items and taxes whole; a sale's cash back is on its
''' receipt; a receipt gives the sale the feedback ID the till makes; Send Logo sends the logo to the printer chosen; Test
''' Print on the printers' screen prints its character table.
''' </summary>
<Collection("Till")>
Public Class PrintingTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub ReceiptReachesThePrinterWithItsLinesTotalTaxAndChange()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.PayCash(m_objTill, "2000")
            Dim szReceipt As String = objPrinter.Received("CHANGE")
            ' Item lines (quantity, description, value), the included VAT (8.90 / 6), total, tender and change.
            For Each szLine As String In {"1   Coffee", "2.50", "2   Cake", "6.40", "VAT", "1.48", "TOTAL", "8.90", "Cash", "20.00", "CHANGE", "11.10"}
                Assert.Contains(szLine, szReceipt)
            Next
        Finally
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
    End Sub

    <Fact>
    Public Sub APrinterThatDoesNotAnswerIsReportedAndTheSaleIsStoredAndTheTillGoesOn()
        ' A loopback address where nothing listens on the printing port: the printer's connection is refused.
        Dim szDead As String
        Do
            szDead = "127.25." & New Random().Next(1, 255) & ".1"
            Dim objProbe As New Net.Sockets.TcpListener(Net.IPAddress.Parse(szDead), 9100)
            Try
                objProbe.Start()
                objProbe.Stop()
                Exit Do
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
        Dim szAddress As String = PrinterAddress(szDead)
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Dim iStored As Integer = Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions").Length
        Try
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.PayCash(m_objTill, "180")
            Assert.Equal(iStored + 1, Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions").Length)
            ' The printer is reported (Cancel drops the receipt) and the next sale rings.
            Assert.Equal("Failed To Connect To: " & szDead, Day.Answer(m_objTill, "Cancel"))
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Assert.Equal("Cake 3.20 = 3.20", Day.Journal(m_objTill))
        Finally
            PrinterAddress(szAddress)
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
        Day.PayCash(m_objTill, "320")
    End Sub

    ' The receipt printer on a serial port, then a USB port, of terminal 98, whose comms service opens the port but answers the
    ' receipt's send as failed (its printer out of paper): each failed print is reported.
    <Fact>
    Public Sub ARemoteSerialOrUSBPrinterWhoseSendFailsIsReported()
        Dim objService As Net.Sockets.TcpListener = Day.StartService(m_objTill, 98, False)
        Dim objAddress As Net.IPAddress = CType(objService.LocalEndpoint, Net.IPEndPoint).Address
        objService.Stop()
        objService = New Net.Sockets.TcpListener(objAddress, CommsService.CommsService.SERVICE_PORT)
        objService.Start()
        Dim objTerminal As New Thread(Sub()
                                          Try
                                              Do
                                                  Using objClient As Net.Sockets.TcpClient = objService.AcceptTcpClient()
                                                      Try
                                                          Do
                                                              Dim szJob As String = Text.Encoding.UTF8.GetString(EposComms.cTCPClient2.ReadFrame(objClient.GetStream())).Split(EposComms.cTCPClient2.FIELD_SEPARATOR)(0)
                                                              Dim arrAnswer() As String = If(szJob.StartsWith("Open"), {"0", "9", "0"}, If(szJob = "SendAndReply", {"1", "Paper Out"}, {"0"}))
                                                              EposComms.cTCPClient2.WriteFrame(objClient.GetStream(), Text.Encoding.UTF8.GetBytes(String.Join(EposComms.cTCPClient2.FIELD_SEPARATOR, arrAnswer)))
                                                          Loop
                                                      Catch ex As IOException
                                                      End Try
                                                  End Using
                                              Loop
                                          Catch ex As Exception
                                          End Try
                                      End Sub) With {.IsBackground = True}
        objTerminal.Start()
        Assert.True(New cRecordset().Execute("CREATE TABLE PrintersBefore AS SELECT * FROM Printers WHERE PrinterNo = 1"))
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            For Each eComms As cPrinters.eNumCommsType In {cPrinters.eNumCommsType.Serial, cPrinters.eNumCommsType.USB}
                Assert.True(New cRecordset().Open("UPDATE Printers SET CommsType = @p0, AttachedToECR = 98, CommPort = 1, USBPortNo = 1 WHERE PrinterNo = 1", False, CInt(eComms)))
                Call New cPrinters().RemoveCacheRec(Nothing)
                Day.Press(m_objTill, "MainKeyboard", "Tea")
                Day.PayCash(m_objTill, "180")
                Assert.Equal("Failed To Send All Data To Printer", Day.Answer(m_objTill, "Cancel"))
            Next
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM Printers WHERE PrinterNo = 1; INSERT INTO Printers SELECT * FROM PrintersBefore; DROP TABLE PrintersBefore"))
            Call New cPrinters().RemoveCacheRec(Nothing)
            Day.StopService(objService, 98)
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
    End Sub

    ' Two paid sales with receipts on: the receipt history shows the last one first and its Print reprints the receipt on show;
    ' a page down shows the sale before, and Print reprints that one.
    <Fact>
    Public Sub ReceiptHistoryShowsTheLastSalesAndReprintsTheOneChosen()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.PayCash(m_objTill, String.Empty)
            objPrinter.Received("Cash")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.PayCash(m_objTill, String.Empty)
            objPrinter.Received("Cash")
        Finally
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try

        Assert.False(Day.Press(m_objTill, "FunctionBar", "Receipt History", 3000))
        Dim objHistory As frmViewReceipts = m_objTill.Dialog(Of frmViewReceipts)()
        Dim objPrint As Button = CType(objHistory.Controls.Find("btnPrint", True)(0), Button)
        m_objTill.OnUi(Sub() objPrint.PerformClick())
        Assert.Matches("Cake[\s\S]*Tea[\s\S]*TOTAL\W+5\.00", objPrinter.Received("Cash"))

        Dim objView As ReportView = CType(objHistory.Controls.Find("ReportView1", True)(0), ReportView)
        m_objTill.OnUi(Sub() GetType(ReportView).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                           objView, {New MouseEventArgs(MouseButtons.Left, 1, objView.ClientSize.Width - 5, objView.ClientSize.Height - 5, 0)}))
        m_objTill.OnUi(Sub() objPrint.PerformClick())
        Dim szReprint As String = objPrinter.Received("Cash")
        Assert.Matches("Coffee[\s\S]*TOTAL\W+2\.50", szReprint)
        Assert.DoesNotContain("Cake", szReprint)
        m_objTill.OnUi(Sub() CType(objHistory.Controls.Find("btnOK", True)(0), Button).PerformClick())
        Assert.True(m_objTill.Closed(objHistory))
    End Sub

    ' Print Receipt set up for printer 1 (its printer setting) after a paid sale with receipts on: the last receipt is printed
    ' again on printer 1.
    <Fact>
    Public Sub PrintReceiptSetUpForAPrinterPrintsTheLastReceiptThere()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = CInt(cFunctions.FunctionKey.ePrintReceipt)}
        Assert.True(New cRecordset().Open("INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1) VALUES (@p0, 'Print Receipt', @p0, 1)", False, objKey.KeyOffset))
        Caches()
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.PayCash(m_objTill, String.Empty)
            objPrinter.Received("Cash")
            If Not m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
            Assert.Matches("Coffee[\s\S]*TOTAL\W+2\.50", objPrinter.Received("Cash"))
        Finally
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            Assert.True(New cRecordset().Execute("DELETE FROM Functions WHERE FunctionNo = " & objKey.KeyOffset))
            Caches()
        End Try
    End Sub

    ' Design 1 on its screen: each item and tax field dropped from the screen's field tree, as its drag carries it, on the items'
    ' and taxes' rows, quantity at the first column and the values ending at column 42, and saved. Print Receipt With Template
    ' (template 1) after 24 coffees, a tea and a cake at a second rate, LOW VAT, prints each quantity, description, value and tax
    ' whole, in the plain receipt's lines; the footer's Text, dropped at column 17 of the footer's first row, prints there.
    <Fact>
    Public Sub ReceiptDesignedOnItsScreenPrintsEachItemAndTaxWhole()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Assert.True(New cRecordset().Execute("INSERT INTO TaxRates (TaxNo, Description, TaxRate, Flags1) VALUES (2, 'LOW VAT', 5, 2); UPDATE PLUS SET TaxCode = 2 WHERE PLUNo = 103; " &
                                             "INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue2) VALUES (178, 'Print Receipt With Template', 178, 1)"))
        Caches()
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Assert.True(m_objTill.OnUi(
                Sub()
                    Using objScreen As New frmReceiptDesign
                        objScreen.LoadRecord(1, String.Empty)
                        Dim objTree As TreeView = CType(objScreen.Controls.Find("TriStateTreeViewEx1", True)(0), TreeView)
                        Dim objDesign As ReceiptDesign = CType(objScreen.Controls.Find("ReceiptDesign1", True)(0), ReceiptDesign)
                        For Each arrDrop As Object() In New Object()() {New Object() {"Item Fields", "Quantity", 11, 1}, New Object() {"Item Fields", "Description", 11, 5},
                                New Object() {"Item Fields", "Value", 11, 34}, New Object() {"Tax Fields", "Tax Description", 16, 5}, New Object() {"Tax Fields", "Tax Amount", 16, 34}, New Object() {"Footer Lines", "Text", 26, 17}}
                            Dim objField As cReceiptFieldsRec = CType(objTree.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = CStr(arrDrop(0))).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = CStr(arrDrop(1))).Tag, cReceiptFieldsRec)
                            Dim szData As String = String.Join(Chr(2), {CInt(objField.m_eLineType), CInt(objField.m_eFieldType), CInt(objField.m_eJustfiy), objField.m_szColWidth, objField.m_szDesc, objField.m_szExampleText}) & Chr(2)
                            Dim objAt As Point = objDesign.PointToScreen(New Point(CInt((CInt(arrDrop(3)) - 0.5) * objDesign.ClientSize.Width / objDesign.Cols), CInt((CInt(arrDrop(2)) - 0.5) * objDesign.ClientSize.Height / objDesign.Rows)))
                            GetType(ReceiptDesign).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                                objDesign, {New DragEventArgs(New DataObject(DataFormats.Text, szData), 0, objAt.X, objAt.Y, DragDropEffects.Move, DragDropEffects.Move)})
                        Next
                        objScreen.CloseDialog()
                    End Using
                End Sub, 10000))

            m_objTill.OnUi(Sub() CType(m_objTill.Ctl("NumericKeyboard"), KeyboardControl).QtyText = "24")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.PayCash(m_objTill, String.Empty)
            Dim szPlain As String = objPrinter.Received("Cash")
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY, .KeyOffset = 178})
            Dim szTemplate As String = objPrinter.Received("Coffee")
            ' VAT 60.00 + 1.80 / 6, LOW VAT 3.20 / 21.
            For Each szValue As String In {"24", "Coffee", "60.00", "No Major Group SubTotal", "65.00", "VAT", "10.30", "LOW VAT", "0.15"}
                Assert.Contains(szValue, szPlain)
                Assert.Contains(szValue, szTemplate)
            Next
            ' On the 42-column printer each item and tax line prints as the plain receipt's: 42 wide from its first column, the
            ' quantity first, the value ending at column 42.
            For Each szStart As String In {"24  Coffee", "1   Tea", "1   Cake", "26  No Major Group SubTotal", "    VAT", "    LOW VAT"}
                Dim szLine As String = String.Empty
                For Each szPlainLine As String In szPlain.Split(Chr(10))
                    If szPlainLine.StartsWith(szStart & " ") Then szLine = szPlainLine
                Next
                Assert.Equal(42, szLine.Length)
                Assert.Contains(Chr(10) & szLine & Chr(10), szTemplate)
            Next
            Assert.Contains(Chr(10) & Space(16) & "Thank You" & Chr(10), szTemplate)
        Finally
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            Assert.True(New cRecordset().Execute("DELETE FROM TaxRates WHERE TaxNo = 2; UPDATE PLUS SET TaxCode = 1 WHERE PLUNo = 103; DELETE FROM Functions WHERE FunctionNo = 178; " &
                                                 "DELETE FROM ReceiptDesignHead WHERE TemplateNo = 1; DELETE FROM ReceiptDesignDet WHERE TemplateNo = 1"))
            Caches()
        End Try
    End Sub

    ' The transaction code text (TextType TransCode) as its screen saves it: a line with the code and a QR code of it. The 5 Loyalty
    ' key (the keypad holding the customer's QR code) looks the customer up on the clerk's sale; in offline mode the customer's order
    ' is a code the master hands out. Store Transaction Code prints both with that order.
    <Fact>
    Public Sub StoreTransactionCodePrintsTheCustomersOrderInItsTextAndQRCode()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Assert.True(New cRecordset().Open("INSERT INTO PrinterTextHead (TextType) VALUES (@p0); INSERT INTO PrinterTextDetail (TextType, LineNum, LineText, Justification, Bold, DBLHeight, DBLWidth) " &
                                          "VALUES (@p0, 1, 'CODE {ROOMNO}', 0, 0, 0, 0), (@p0, 2, '{QRCODE={ROOMNAME}}', 0, 0, 0, 0)", False, CInt(cPrinterTextHead.eNumTextType.TransCode)))
        Call New cPrinterTextDetail().RemoveCacheRec(Nothing)
        Dim szURL As String = Nothing
        Dim objLoyalty As Net.HttpListener = Day.LoopbackService("5loyalty", Function(c, szBody) "{""id"": 7, ""profile"": {""user_token"": ""U1"", ""first_name"": ""Pat""}}", szURL)
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, StringVal2, StringVal3, Combo1, Flags1) VALUES (@p0, @p1, 'till', 'secret', 10, @p2)", False,
                                          CInt(cInterfaces.eInterfaceType.e5Loyalty), szURL, CInt(cInterfaces.c5LoyaltyInterface.eNumFlags1.e5LoyaltyOffLineMode)))
        Dim objMaster As Net.Sockets.TcpListener = Day.StartService(m_objTill, 99, True)
        cTracking.m_objMasterTerminal = Nothing
        Dim lLoyalty As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eLoyalty)
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = @p1 WHERE FunctionNo = @p0", False, lLoyalty, CInt(FunctionFlags.cLoyalty.eLoyaltyType.eStockLink5Loyalty)))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
        Try
            Day.Keypad(m_objTill, "123")
            If Not m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lLoyalty}, 5000) Then
                Assert.Fail(Day.Answer(m_objTill, "OK"))
            End If
            Dim szOrder As String = objTrans.GetLineItem(cTransItem.eLineTypes.e5LoyaltyCustomer).OrderID
            Assert.Matches("^\d{4}$", szOrder)
            If Not m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey,
                                                                                                    .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eStoreTransactionCode)}, 5000) Then
                Assert.Fail(Day.Answer(m_objTill, "OK"))
            End If
            Dim szTicket As String = objPrinter.Received(szOrder)
            Assert.Contains("CODE " & szOrder, szTicket)
            ' The QR code's data as the printer stores it (GS ( k, its length, 1 P 0, the data).
            Assert.Matches("\x1D\(k[\s\S]{2}1P0" & szOrder & "\x1D", szTicket)
        Finally
            Dim objCustomer As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.e5LoyaltyCustomer)
            If objCustomer IsNot Nothing Then m_objTill.OnUi(Sub() objTrans.RemoveItem(objJournal, objCustomer, False, Nothing))
            Day.StopService(objMaster, 99)
            cTracking.m_objMasterTerminal = Nothing
            objLoyalty.Stop()
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType = @p0; DELETE FROM PrinterTextHead WHERE TextType = @p1; DELETE FROM PrinterTextDetail WHERE TextType = @p1; " &
                                              "DELETE FROM Functions WHERE FunctionNo = @p2", False, CInt(cInterfaces.eInterfaceType.e5Loyalty), CInt(cPrinterTextHead.eNumTextType.TransCode), lLoyalty))
            Call New cPrinterTextDetail().RemoveCacheRec(Nothing)
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Coffee and Tea with 10.00 cash back (keyed, then the Cashback key), paid 14.30 in cash (the till asks for the cash back to be
    ' given): the receipt shows the total, the cash back given and the cash taken.
    <Fact>
    Public Sub ReceiptShowsTheCashBackOfTheSale()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim objCashback As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eCashback)}
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Keypad(m_objTill, "1000")
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), objCashback)
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Day.Keypad(m_objTill, "1430")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Cash", 3000))
            Assert.Equal("Issue Customer 10.00 CashBack", Day.Answer(m_objTill, "OK"))
            Dim szReceipt As String = objPrinter.Received("CASHBACK")
            For Each szLine As String In {"TOTAL\W+14\.30", "CASHBACK\W+10\.00", "Cash\W+14\.30"}
                Assert.Matches(szLine, szReceipt)
            Next
        Finally
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            Assert.True(New cRecordset().Execute("DELETE FROM Functions WHERE FunctionNo = " & objCashback.KeyOffset))
            Caches()
        End Try
    End Sub

    ''' <summary>
    ''' Feedback IDs made by the till (eSystemGenerated), company 12 at L1, with this terminal's online ID 42 as the till keeps it
    ''' (FeedBackID.txt): a paid sale's receipt gives the sale its feedback ID, company 612 in base 36 first.
    ''' </summary>
    <Fact>
    Public Sub ASystemGeneratedFeedbackIDIsGivenToTheSaleOnItsReceipt()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim arrOld() As Object = {objOptions.FeedBackIDType, objOptions.CompanyCode, objOptions.LocationCode}
        Dim szKept As String = Path.Combine(m_objTill.AppPath, "FeedBackID.txt")
        File.WriteAllText(szKept, "1,1,2024,12,L1," & gblOptions.cThisECR.EcrNo & ",42" & vbCrLf)
        objOptions.FeedBackIDType = cOptionsRec.eFeedBackIDType.eSystemGenerated
        objOptions.CompanyCode = "12"
        objOptions.LocationCode = "L1"
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
            Day.PayCash(m_objTill, String.Empty)
            objPrinter.Received("Cash")
            Assert.Matches("^" & EposDatabase.cUtilities.Base36Encode(612) & "-[0-9A-Z]{5}-[0-9A-Z]{3}[0-9]$", objTrans.CustomerFeedBackID)
        Finally
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            objOptions.FeedBackIDType = CType(arrOld(0), cOptionsRec.eFeedBackIDType)
            objOptions.CompanyCode = CStr(arrOld(1))
            objOptions.LocationCode = CStr(arrOld(2))
            File.Delete(szKept)
        End Try
    End Sub

    ''' <summary>A ticket number taken with no tracking master is the till's number, then its own counter (till 5, 7: 57).</summary>
    <Fact>
    Public Sub ATicketNumberTakenWithNoMasterIsTheTillsNumberThenItsCounter()
        Dim lCounter As Long = Math.Max(1, New cControl().GetNextNo(cControl.ControlTypes.eTicket))
        Assert.Equal(CLng("5" & lCounter), New cTracking().NextNumber(cControl.ControlTypes.eTicket, Nothing, New cECRRec With {.EcrNo = 5}, True, gblOptions.szAppPath))
    End Sub

    ''' <summary>
    ''' Set Terminal KP Enabled set up for kitchen printer 1 (flag bit 1, eSetTerminalKPKVEnabled 221 numbered as its type) turns
    ''' kitchen printer 1 alone on for the terminal, in its record and on its row.
    ''' </summary>
    <Fact>
    Public Sub SetTerminalKPEnabledTurnsOnTheKitchenPrinterItNames()
        ' The terminal's row is kept, to be given back. The key saves the row, which it finds again by its values: the seed's
        ' business day (date text) is written as the program writes a date (yyyy-MM-dd HH:mm:ss), which the save matches.
        Assert.True(New cRecordset().Execute("CREATE TABLE TerminalConfigBefore AS SELECT * FROM TerminalConfig; UPDATE TerminalConfig SET BusinessDay = datetime(BusinessDay)"))
        Assert.True(New cRecordset().Execute("INSERT INTO Functions (FunctionNo, Description, FunctionType, Flag1) VALUES (221, 'KP 1 On', 221, 1)"))
        Caches()
        Try
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 221})
            Assert.Equal(1L, gblOptions.cThisECR.KPFlags)
            Dim objRow As New cTerminalConfig
            Assert.True(objRow.Find(String.Empty, True))
            Assert.Equal(1L, objRow.LongValue("EnabledPrinters"))
            objRow.Close()
        Finally
            StartTests.PutTerminalConfigBack(m_objTill)
            Assert.True(New cRecordset().Execute("DELETE FROM Functions WHERE FunctionNo = 221"))
            Caches()
        End Try
    End Sub

    ' Test Print on the printers' screen, printer 1 loaded: its character table starts at code 1, with no NUL before it.
    <Fact>
    Public Sub TestPrintOnThePrintersScreenPrintsTheCharacterTableWithoutNul()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim objScreen As frmPrinterNetwork = Nothing
        m_objTill.OnUi(Sub()
                           objScreen = New frmPrinterNetwork
                           objScreen.LoadRecord(1, String.Empty)
                       End Sub)
        Try
            ' The test print ends on its result box, which waits for its OK.
            m_objTill.OnUi(Sub() GetType(frmPrinterNetwork).GetMethod("Button1_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objScreen, {Nothing, EventArgs.Empty}), 500)
            Assert.StartsWith("Test Print OK", Day.Answer(m_objTill, "OK"))
            Dim szPrint As String = objPrinter.Received(ChrW(1) & ChrW(2) & ChrW(3))
            Assert.Contains(ChrW(1) & ChrW(2) & ChrW(3), szPrint)
            Assert.DoesNotContain(ChrW(0) & ChrW(1) & ChrW(2) & ChrW(3), szPrint, StringComparison.Ordinal)
        Finally
            m_objTill.OnUi(Sub() objScreen.Dispose())
        End Try
    End Sub

    ''' <summary>The tax rates, PLUs, functions and receipt designs read again.</summary>
    Private Shared Sub Caches()
        For Each objTable As cRecordset In {New cTaxRates, New cPlu, New cFunctions, New cReceiptDesignHead, New cReceiptDesignDet}
            objTable.RemoveCacheRec(Nothing)
        Next
    End Sub

    ''' <summary>Points the receipt printer's record at szAddress; the address it had.</summary>
    Private Shared Function PrinterAddress(ByVal szAddress As String) As String
        Dim objPrinters As New cPrinters
        Assert.True(objPrinters.Open("SELECT * FROM Printers WHERE PrinterNo=@p0", False, 1))
        Dim szWas As String = objPrinters.StringValue("IPAddress")
        objPrinters.Edit()
        objPrinters.SetFields("IPAddress", szAddress)
        Assert.True(objPrinters.Update())
        objPrinters.Close()
        objPrinters.RemoveCacheRec(Nothing)
        Return szWas
    End Function

    ' Send Logo, the receipt printer chosen on its list and OK (Enter): with no logo file, 'No Logo Data To Send'; the logo, a
    ' black 16 by 8 LOGO.BMP, reaches the printer as its 16 bytes and 'Logo Data Sent' shows.
    <Fact>
    Public Sub SendLogoSendsTheLogoToThePrinterChosen()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Assert.Equal("No Logo Data To Send", SendLogo())
        Dim szLogo As String = Path.Combine(m_objTill.AppPath, "Images", "PrinterLogo", "LOGO.BMP")
        ' The till's own path to it holds backslashes: the file checks find it through MONO_IOMAP, but the image library
        ' opens the path as given, a file of that name in the till's folder, so the logo is saved there too (and removed
        ' with the system's own unlink, which that name needs).
        Dim szAsGiven As String = m_objTill.AppPath & "Images\PrinterLogo\LOGO.BMP"
        Directory.CreateDirectory(Path.GetDirectoryName(szLogo))
        Using objLogo As New Bitmap(16, 8)
            Using objGraphics As Graphics = Graphics.FromImage(objLogo)
                objGraphics.Clear(Color.Black)
            End Using
            objLogo.Save(szLogo, Imaging.ImageFormat.Bmp)
            objLogo.Save(szAsGiven, Imaging.ImageFormat.Bmp)
        End Using
        Try
            Assert.Equal("Logo Data Sent", SendLogo())
            Assert.Contains(New String(ChrW(255), 16), objPrinter.Received(New String(ChrW(255), 16)))
        Finally
            File.Delete(szLogo)
            File.Delete(Path.ChangeExtension(szLogo, "CNV"))
            Mono.Unix.Native.Syscall.unlink(szAsGiven)
        End Try
    End Sub

    ''' <summary>Send Logo's key, printer 1 chosen on its list with the list's OK (Enter): what the screen shows once the send ends; the screen closed.</summary>
    Private Function SendLogo() As String
        Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eSendLogo)}, 3000))
        Dim objSend As frmResendGraphicLogo = m_objTill.Dialog(Of frmResendGraphicLogo)()
        Dim objList As RoundedListview = CType(objSend.Controls.Find("RoundedListview1", True)(0), RoundedListview)
        Dim objStatus As Control = objSend.Controls.Find("lblStatus", True)(0)
        m_objTill.OnUi(Sub()
                           objList.SelectItemFromItem(objList.GetItems().Cast(Of RoundedListview.RoundedListViewItem).First(Function(i) CType(i.ItemData, cPrintersRec).m_lPrinterNo = 1))
                           GetType(RoundedListview).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objList, {New KeyEventArgs(Keys.Enter)})
                       End Sub)
        Dim szStatus As String = Nothing
        For iWait As Integer = 1 To 150
            m_objTill.OnUi(Sub() szStatus = objStatus.Text)
            If szStatus.Contains("Logo Data") AndAlso Not szStatus.EndsWith("Logo Data") Then Exit For
            Thread.Sleep(200)
        Next
        m_objTill.OnUi(Sub() objSend.CloseForm(DialogResult.Cancel))
        Assert.True(m_objTill.Closed(objSend))
        Return szStatus
    End Function

    ' Print Voucher (receipt voucher 1, its text 'FIVE OFF') on a sale: the voucher service issues code V123 and the voucher is
    ' printed at once on the receipt printer, its text and code; with the printer not answering (127.26.0.1, where nothing
    ' listens), the failure is shown.
    <Fact>
    Public Sub PrintVoucherPrintsTheIssuedVoucherAndReportsAPrinterThatDoesNotAnswer()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = Day.LoopbackService("vouchers", AddressOf IssuedVoucher, szURL)
        Assert.True(New cRecordset().Open("INSERT INTO ReceiptVoucherDetail (VoucherNo, LineNum, ReceiptText, IsBold, IsDoubleHeight, IsDoubleWidth, IsUnderLine, Justification) " &
                                          "VALUES (1, 1, 'FIVE OFF', 0, 0, 0, 0, 0)", False))
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.ePrintVoucher)}
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = 1 WHERE FunctionNo = @p0", False, objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim szAddress As String = Nothing
        Dim arrWas() As Object = Day.LoyaltyService(szURL.TrimEnd("/"c))
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            objPrinter.Received(String.Empty)
            Assert.True(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 5000))
            Assert.Matches("FIVE OFF[\s\S]*V123", objPrinter.Received("V123"))
            szAddress = PrinterAddress("127.26.0.1")
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 5000))
            Assert.Equal("Failed To Connect To: 127.26.0.1", Day.Answer(m_objTill, "OK"))
        Finally
            If szAddress IsNot Nothing Then PrinterAddress(szAddress)
            Day.GiveBackLoyaltyService(arrWas)
            objServer.Close()
            Assert.True(New cRecordset().Open("DELETE FROM ReceiptVoucherDetail WHERE VoucherNo = 1", False))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo = @p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>The voucher service's answer: voucher 1 issued with code V123.</summary>
    Private Shared Function IssuedVoucher(ByVal c As Net.HttpListenerContext, ByVal szBody As String) As String
        Return Day.SoapResponse("OnIssueMultiVoucher", "http://poslinkvoucherservice.example/", "<m_arrIssuedVouchers><cOnIssueVoucherResult2><m_bError>false</m_bError>" &
                                "<m_lVoucherNo>1</m_lVoucherNo><m_szVoucherCode>V123</m_szVoucherCode></cOnIssueVoucherResult2></m_arrIssuedVouchers><m_bError>false</m_bError>")
    End Function
End Class
