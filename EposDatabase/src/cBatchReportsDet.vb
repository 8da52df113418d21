Public Class cBatchReportsDet
End Class
