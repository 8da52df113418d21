Public Class cReportSummaryRec
End Class
