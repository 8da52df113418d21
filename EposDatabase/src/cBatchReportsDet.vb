Public Class cBatchReportsDet
    Inherits cRecordset
End Class
