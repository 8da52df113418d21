''' <summary>Job 8, reports: the X report's totals are the day's sales; the Z report's too, and the day's totals are then zero.</summary>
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
        Assert.True(objTotals.Open("SELECT * FROM ReportTotals WHERE RepValueL1 <> @p0", True, 0) AndAlso objTotals.EOF)
        objTotals.Close()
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
