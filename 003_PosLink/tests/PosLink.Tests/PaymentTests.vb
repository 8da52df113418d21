''' <summary>Job 6, payment: cash tendered on the subtotal gives the change and fires the cash drawer through its port; a voucher the till holds pays its value.</summary>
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
