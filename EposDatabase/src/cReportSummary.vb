Public Class cReportSummary
End Class
