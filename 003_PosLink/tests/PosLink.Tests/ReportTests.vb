''' <summary>Job 8, reports: the X report's totals are the day's sales; the Z report's too, and the totals it reported are then zero at its level; a report's level and lines' settings, Print X, the paid ins and outs.</summary>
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
