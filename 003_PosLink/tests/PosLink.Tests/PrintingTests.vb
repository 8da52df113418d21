''' <summary>
''' Job 7, printing: the receipt of a paid sale reaches the receipt printer on a loopback TCP port; a receipt printer that
''' does not answer is reported, and the sale is stored all the same.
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
End Class
