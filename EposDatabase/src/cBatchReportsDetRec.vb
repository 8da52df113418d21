Public Class cBatchReportsDetRec
End Class
