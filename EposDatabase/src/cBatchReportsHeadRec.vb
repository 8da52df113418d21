Public Class cBatchReportsHeadRec
End Class
