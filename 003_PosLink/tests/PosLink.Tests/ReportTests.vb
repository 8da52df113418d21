''' <summary>Reports: the X report's totals are the day's sales; the Z report's too, and the totals it reported are then zero at its level; a report's level and lines' settings, Print X, the paid ins and outs; End of Day's business date deadline and its terminals; a total the database refuses, posted once it takes it.</summary>
<Collection("Till")>
Public Class ReportTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub XReportMatchesTheSalesAndZReportClearsThem()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Posted()
        Report("Z Report", "Continue", False)
        Day.SignedOn(m_objTill)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.PayCash(m_objTill, "500")
        Posted()

        For Each szReport As String In {"X Report", "Z Report"}
            Assert.Matches("Cafe +2 +4\.30(.|\n)*Coffee +1 +2\.50(.|\n)*Tea +1 +1\.80(.|\n)*Cash +1 +4\.30", Report(szReport, If(szReport = "Z Report", "Continue", Nothing)))
        Next
        Assert.Matches("Cafe +0 +0\.00(.|\n)*Coffee +0 +0\.00(.|\n)*Cash +0 +0\.00", Report("X Report", Nothing))
        Dim objTotals As New cReportTotals
        Assert.True(objTotals.Open("SELECT * FROM ReportTotals WHERE RepValueL1 <> @p0 AND ReportType IN (@p1, @p2, @p3)", True, 0, CInt(cReportTotals.eNumReports.Sales), CInt(cReportTotals.eNumReports.Plu), CInt(cReportTotals.eNumReports.Cash)) AndAlso objTotals.EOF)
        objTotals.Close()
        Day.SignedOn(m_objTill)
    End Sub

    ''' <summary>A Z of level 1 clears level 1 of what it reports; the period's and the day's totals (levels 2 and 4, which end of day sends and reads) stay.</summary>
    <Fact>
    Public Sub ZReportClearsItsOwnLevel()
        Day.Printer()
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.PayCash(m_objTill, "250")
        Posted()
        Dim objTotals As New cReportTotals
        Dim dLevel2 As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 2)
        Dim dLevel4 As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 4)
        Assert.True(dLevel2 >= 2.5D AndAlso dLevel4 >= 2.5D)
        Report("Z Report", "Continue", False)
        Assert.Equal({0D, dLevel2, dLevel4}, {objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 1),
                                              objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 2),
                                              objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 4)})
        Day.SignedOn(m_objTill)
    End Sub

    ''' <summary>
    ''' A report shows its own level, under its lines' own settings: after a Z of level 1 and a new sale, X shows that sale
    ''' while X Level 2 still holds the sales before the Z, its sales line titled Drinks with no quantities.
    ''' </summary>
    <Fact>
    Public Sub XReportShowsItsLevelUnderItsLinesSettings()
        Day.Printer()
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.PayCash(m_objTill, "250")
        Posted()
        Report("Z Report", "Continue", False)
        Day.SignedOn(m_objTill)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.PayCash(m_objTill, "250")
        Posted()
        Dim objTotals As New cReportTotals
        Dim szCafe As String = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Sales, 1, -1, -1, 2).ToString("0.00")
        Dim szCoffee As String = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 2).ToString("0.00")
        Assert.NotEqual("2.50", szCoffee)

        Assert.Matches("Coffee +1 +2\.50", Report("X Report"))
        Assert.Matches("Drinks (.|\n)*Cafe +" & Text.RegularExpressions.Regex.Escape(szCafe) & "(.|\n)*Coffee +\d+ +" & Text.RegularExpressions.Regex.Escape(szCoffee), Report("X Level 2"))
        Day.SignedOn(m_objTill)
    End Sub

    ''' <summary>Print X, a function naming the X report, runs it and prints its copies (two) on the receipt printer.</summary>
    <Fact>
    Public Sub PrintXPrintsTheXReport()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        objPrinter.Received(String.Empty)
        Day.Menu(m_objTill, eNumMainMenuOptions.eReports)
        Day.Press(m_objTill, "MainKeyboard", "Print X")
        Assert.Matches("Sales (.|\n)*Cash (.|\n)*TOTAL(.|\n)*Sales (.|\n)*Cash (.|\n)*TOTAL", objPrinter.Received("TOTAL"))
        Day.SignedOn(m_objTill)
    End Sub

    ''' <summary>A paid in and a paid out are each their own row of the paid ins and outs.</summary>
    <Fact>
    Public Sub PaidInsAndPaidOutsShowAsThemselves()
        Day.Printer()
        For Each arrPaid As String() In {New String() {"Paid In", "1000"}, New String() {"Paid Out", "450"}}
            Assert.False(Day.Press(m_objTill, "FunctionBar", arrPaid(0), 3000))
            Dim objEntry As frmEntry = m_objTill.Dialog(Of frmEntry)()
            Day.Answer(m_objTill, arrPaid(1).Select(Function(c) CStr(c)).Concat({"Enter"}).ToArray())
            Assert.True(m_objTill.Closed(objEntry))
            Day.PayCash(m_objTill, String.Empty)
        Next
        Posted()
        Assert.Matches("PAID IN OUT (.|\n)*Paid Outs +\d+ +-\d+\.\d\d(.|\n)*Paid Ins +\d+ +\d+\.\d\d", Report("X Level 2"))
        Day.SignedOn(m_objTill)
    End Sub

    ''' <summary>End of Day waits 13 hours from the business day's own time (its start, 11:00 here), not from the time now.</summary>
    <Fact>
    Public Sub EndOfDayWaitsForTheBusinessDaysOwnTime()
        Dim dtBusinessDate As Date = gblOptions.cThisECR.BusinessDate
        Dim iStartHour As Integer = cGlobalOptions.GetOption.BusDayStartHour
        Try
            gblOptions.cThisECR.BusinessDate = Date.Today
            cGlobalOptions.GetOption.BusDayStartHour = 11
            Assert.Equal("Cannot Run End Of Day Until After " & cUtilities.FormatDateTime(Date.Today.AddDays(1)), EndOfDay(1)(0))
        Finally
            gblOptions.cThisECR.BusinessDate = dtBusinessDate
            cGlobalOptions.GetOption.BusDayStartHour = iStartHour
        End Try
    End Sub

    ''' <summary>
    ''' End of Day after the business day's time, with no terminal in the terminal file (IRC) to run it on: refused, saying
    ''' so. ManualEOD.txt, a manual end of day in progress, keeps the till's own check from closing yesterday meanwhile.
    ''' </summary>
    <Fact>
    Public Sub EndOfDayWithNoTerminalSaysSo()
        Dim dtBusinessDate As Date = gblOptions.cThisECR.BusinessDate
        File.WriteAllText(m_objTill.AppPath & "ManualEOD.txt", String.Empty)
        Try
            Dim objIRC As New cIRCFile
            Assert.True(objIRC.Execute("DELETE FROM IRC", True))
            objIRC.RemoveCacheRec(Nothing)
            gblOptions.cThisECR.BusinessDate = Date.Today.AddDays(-2)
            Dim arrPrompts() As String = EndOfDay(2)
            Assert.Equal("Run The End Of Day For " & cUtilities.FormatDateString(Date.Today.AddDays(-2), False, "/"), arrPrompts(0))
            Assert.Equal("No Terminals Found", arrPrompts(1))
        Finally
            gblOptions.cThisECR.BusinessDate = dtBusinessDate
            File.Delete(m_objTill.AppPath & "ManualEOD.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Presses the End of Day function on a thread of its own and answers OK to the iMessages messages it shows; their
    ''' prompts, once the function has ended (a key the next test pressed while it went on went to End of Day).
    ''' </summary>
    Private Function EndOfDay(ByVal iMessages As Integer) As String()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eEndOfDay)}
        Dim objPress As New Thread(Sub() m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 60000))
        Dim arrPrompts(iMessages - 1) As String
        objPress.Start()
        Try
            For iMessage As Integer = 0 To iMessages - 1
                arrPrompts(iMessage) = Day.Answer(m_objTill, "OK")
            Next
        Finally
            objPress.Join(60000)
        End Try
        Return arrPrompts
    End Function

    ''' <summary>
    ''' The fixed reports print their rows: PLU Disabled (two PLUs switched off) printed by Print Report, and PLU Stock Qty (the
    ''' muffin counting down from 2), set to print itself.
    ''' </summary>
    <Fact>
    Public Sub PluDisabledAndStockQtyReportsPrintTheirRows()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        objPrinter.Received(String.Empty)
        ' ePLUDisabled 152 and ePLUStockQty 156 (its Flag1 eAutoPrint), numbered as their types.
        Assert.True(New cRecordset().Execute("INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode, PluDisabled) VALUES (160, 'Old Scone', 1, 1, 1), (161, 'Old Bun', 1, 1, 1); " &
                                             "INSERT INTO Functions (FunctionNo, Description, FunctionType, Flag1) VALUES (152, 'PLU Disabled', 152, 0), (156, 'PLU Stock Qty', 156, 1)"))
        Call New cPlu().RemoveCacheRec(Nothing)
        Call New cFunctions().RemoveCacheRec(Nothing)
        Assert.True(New cPluStock().UpdateDatabase(New cPluStockRec With {.m_lOffset = 141, .m_eType = cPluStockRec.eNumCountDownType.ePLu, .m_bEnablePluCountdown = True, .PluCountDownQty = 2}))
        Try
            Day.Menu(m_objTill, eNumMainMenuOptions.eReports)
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 152})
            Day.Press(m_objTill, "MainKeyboard", "Print Report")
            Assert.Matches("PLUs Disabled(.|\n)*160 +Old Scone *\n161 +Old Bun", objPrinter.Received("Old Bun"))
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 156})
            Assert.Matches("PLU Stock Quantities(.|\n)*141 +Muffin +2 ", objPrinter.Received("Muffin"))
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM PLUS WHERE PLUNo IN (160, 161); DELETE FROM Functions WHERE FunctionNo IN (152, 156)"))
            Assert.True(New cPluStock().ClearStockLevels(141, cPluStockRec.eNumCountDownType.ePLu))
            Call New cPlu().RemoveCacheRec(Nothing)
            Call New cFunctions().RemoveCacheRec(Nothing)
            Day.SignedOn(m_objTill)
        End Try
    End Sub

    ''' <summary>
    ''' A coffee's PLU total that the database refuses on every write (a trigger stands in for a database that fails) is kept,
    ''' not dropped with its sales file, and is posted once the database takes it again.
    ''' </summary>
    <Fact>
    Public Sub ATotalTheDatabaseRefusesIsPostedOnceItTakesIt()
        Posted()
        Dim objTotals As New cReportTotals
        Dim dCoffee As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 4)
        Dim dCash As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Cash, -1, -1, -1, 4)
        Dim szWhen As String = " ON ReportTotals WHEN NEW.ReportType = " & CInt(cReportTotals.eNumReports.Plu) & " AND NEW.ReportOffset = 101 BEGIN SELECT RAISE(ABORT, 'refused'); END; "
        Assert.True(New cRecordset().Execute("CREATE TRIGGER RefusedEdit BEFORE UPDATE" & szWhen & "CREATE TRIGGER RefusedNew BEFORE INSERT" & szWhen))
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.PayCash(m_objTill, "250")
            ' The sale's file is done once its cash is posted and the files there then have gone.
            Dim dtStop As Date = Date.Now.AddSeconds(30)
            Do Until objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Cash, -1, -1, -1, 4) = dCash + 2.5D
                Assert.True(Date.Now < dtStop, "the sale's cash was not posted")
                Thread.Sleep(200)
            Loop
            Dim arrFiles() As String = Directory.GetFiles(m_objTill.AppPath & "ReportTotals")
            Do While arrFiles.Any(Function(f) File.Exists(f))
                Assert.True(Date.Now < dtStop.AddSeconds(30), "the sale's file was not done")
                Thread.Sleep(200)
            Loop
            Assert.Equal(dCoffee, objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 4))
        Finally
            Assert.True(New cRecordset().Execute("DROP TRIGGER IF EXISTS RefusedEdit; DROP TRIGGER IF EXISTS RefusedNew"))
        End Try
        Posted()
        Assert.Equal(dCoffee + 2.5D, objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 101, -1, -1, 4))
    End Sub

    ''' <summary>Waits until the till's posting thread (every 10 seconds) has recorded the paid sales in the day's totals.</summary>
    Private Sub Posted()
        Dim dtStop As Date = Date.Now.AddSeconds(30)
        Do While Directory.GetFiles(m_objTill.AppPath & "ReportTotals").Length > 0 AndAlso Date.Now < dtStop
            Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>Runs a report on the reports keyboard (answering its warnings with szAnswer) and prints it; what the printer got.</summary>
    Private Function Report(ByVal szReport As String, Optional ByVal szAnswer As String = Nothing, Optional ByVal bPrint As Boolean = True) As String
        Day.Menu(m_objTill, eNumMainMenuOptions.eReports)
        If Not Day.Press(m_objTill, "MainKeyboard", szReport, If(szAnswer Is Nothing, 20000, 3000)) Then Day.AnswerEach(m_objTill, szAnswer)
        If Not bPrint Then Return Nothing
        Day.Press(m_objTill, "MainKeyboard", "Print Report")
        Return Day.Printer().Received("TOTAL")
    End Function
End Class
