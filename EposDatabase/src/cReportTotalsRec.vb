Public Class cReportTotalsRec
End Class
