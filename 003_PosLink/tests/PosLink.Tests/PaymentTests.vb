''' <summary>Job 6, payment: cash tendered on the subtotal gives the change and fires the cash drawer through its port.</summary>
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
    End Sub
End Class
