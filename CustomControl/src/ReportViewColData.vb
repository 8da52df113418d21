Public Class ReportViewColData
End Class
