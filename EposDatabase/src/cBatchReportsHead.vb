Public Class cBatchReportsHead
End Class
