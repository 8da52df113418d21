''' <summary>Job 6, payment: cash tendered on the subtotal gives the change and fires the cash drawer through its port; a voucher the till holds pays its value; Como pays the amount it is asked.</summary>
<Collection("Till")>
Public Class PaymentTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub CashGivesTheChangeAndFiresTheDrawerThroughItsPort()
        Dim szPortLog As String = Path.Combine(m_objTill.AppPath, "LogFiles", "PortOpenClose.log")
        Dim iLogLength As Integer = If(File.Exists(szPortLog), File.ReadAllText(szPortLog).Length, 0)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.PayCash(m_objTill, "2000")
        Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Cash 20.00; CHANGE 15.70 = 15.70", Day.Journal(m_objTill))
        ' Drawer 1's serial port is opened to fire it; no drawer (nor port) is there.
        Assert.Contains("cCashDrawer2.OpenDrawerSerial Failed To Open COM1", File.ReadAllText(szPortLog).Substring(iLogLength))
        ' The next sale's first line takes the change off the journal: its total is a subtotal again.
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.False(CType(m_objTill.Ctl("CustomJournal1"), CustomJournal).SubTotalAsChange)
        Day.PayCash(m_objTill, "200")
    End Sub

    <Fact>
    Public Sub AVoucherHeldOnTheTillPaysItsValueAndOneOutOfDateIsRefused()
        ' Refused: with voucher 1 out of date too, no voucher is left to take.
        ExpireVoucher(1, New Date(2020, 12, 31))
        Try
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Redeem Voucher", 3000))
            Assert.Equal("No Receipt Vouchers Configured", Day.Answer(m_objTill, "OK"))
        Finally
            ExpireVoucher(1, New Date(2099, 12, 31))
        End Try

        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Redeem Voucher", 3000))
        ' Only the voucher in date is offered (expired voucher 2 is not), with Exit.
        Dim objVouchers As frmRedeemReceiptVoucher = m_objTill.Dialog(Of frmRedeemReceiptVoucher)()
        Dim objPad As Keypad = objVouchers.Controls.Find("KeyPadControl1", True).OfType(Of Keypad).First()
        Assert.Equal({"Exit", "Voucher 5.00"}, objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).Select(Function(k) k.Text).OrderBy(Function(t) t))
        Day.Answer(m_objTill, "Voucher 5.00")
        Assert.True(m_objTill.Closed(objVouchers))
        Assert.Equal("Coffee 2.50; Cake 3.20; Gift Voucher 5.00 = 0.70", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "100")
        Assert.EndsWith("Cash 1.00; CHANGE 0.30 = 0.30", Day.Journal(m_objTill))
    End Sub

    <Fact>
    Public Sub AComoPaymentAsksTheAmountAndPaysWhatComoAuthorises()
        Dim objServer As Net.HttpListener = ComoService()
        ComoInterface(objServer.Prefixes.First())
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Como", 3000))
            ' The amount asked starts at what is due; 2.00 of it is keyed, then the customer's verification code.
            Dim objAmount As frmComoPayment = m_objTill.Dialog(Of frmComoPayment)()
            Assert.Equal("5.70", objAmount.Controls.Find("lblDisplay", True).First().Text)
            Day.Answer(m_objTill, "Clear", "2", "0", "0", "Enter")
            Dim objCode As frmComoVerificationEntry = m_objTill.Dialog(Of frmComoVerificationEntry)()
            Day.Answer(m_objTill, "4", "5", "6", "Enter")
            Assert.True(m_objTill.Closed(objCode))
            Assert.Equal("Coffee 2.50; Cake 3.20; SUBTOTAL 5.70; Como 2.00 = 3.70", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            ComoInterface(String.Empty)
            objServer.Stop()
        End Try
    End Sub

    ''' <summary>The Como interface's URL (empty: none) and API key, as its settings screen saves them.</summary>
    Private Shared Sub ComoInterface(ByVal szURL As String)
        Dim objRs As New cRecordset
        If objRs.Open("SELECT * FROM Interfaces WHERE InterfaceType=@p0", False, CInt(cInterfaces.eInterfaceType.eComo)) AndAlso Not objRs.EOF Then
            objRs.Edit()
        Else
            objRs.AddNew()
            objRs.SetFields("InterfaceType", CInt(cInterfaces.eInterfaceType.eComo))
        End If
        objRs.SetFields("StringVal1", szURL)
        objRs.SetFields("StringVal2", "key39")
        objRs.SetFields("Combo1", 10)
        Assert.True(objRs.Update())
        objRs.Close()
    End Sub

    ''' <summary>Como on 127.0.0.1: a payment with a verification code is authorised for the amount asked; anything else is answered ok.</summary>
    Private Shared Function ComoService() As Net.HttpListener
        Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objFree.Start()
        Dim objServer As New Net.HttpListener
        objServer.Prefixes.Add("http://127.0.0.1:" & CType(objFree.LocalEndpoint, Net.IPEndPoint).Port & "/como/")
        objFree.Stop()
        objServer.Start()
        Dim objThread As New Thread(
            Sub()
                While objServer.IsListening
                    Try
                        Dim c As Net.HttpListenerContext = objServer.GetContext()
                        Dim szBody As String = New StreamReader(c.Request.InputStream).ReadToEnd()
                        Dim szAnswer As String = "{""status"": ""ok""}"
                        If c.Request.Url.AbsolutePath.EndsWith("/payment") AndAlso szBody.Contains("""verificationCode""") Then
                            szAnswer = "{""status"": ""ok"", ""confirmation"": ""C1"", ""payments"": [{""paymentMethod"": ""meansOfPayment"", ""amount"": -" &
                                Text.RegularExpressions.Regex.Match(szBody, """amount"":\s*(\d+)").Groups(1).Value & "}]}"
                        End If
                        Dim arrBytes As Byte() = Text.Encoding.UTF8.GetBytes(szAnswer)
                        c.Response.ContentType = "application/json"
                        c.Response.OutputStream.Write(arrBytes, 0, arrBytes.Length)
                        c.Response.Close()
                    Catch ex As Exception
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        objThread.Start()
        Return objServer
    End Function

    ''' <summary>Sets the date a receipt voucher runs to, as its design screen saves it.</summary>
    Private Shared Sub ExpireVoucher(ByVal lVoucherNo As Long, ByVal dtExpires As Date)
        Dim objVouchers As New cReceiptVoucherHead
        Assert.True(objVouchers.Open("SELECT * FROM ReceiptVoucherHead WHERE VoucherNo=@p0", False, lVoucherNo))
        objVouchers.Edit()
        objVouchers.SetFields("ExpireDate", dtExpires)
        Assert.True(objVouchers.Update())
        objVouchers.Close()
        objVouchers.RemoveCacheRec(Nothing)
    End Sub
End Class
