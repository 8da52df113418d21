Public Class ReportViewColData
    Public Sub New()
    End Sub

    Public Sub New(ByVal szText As String, ByVal objColInfo As ReportViewCol)
        Text = szText
        CollInfo = objColInfo
    End Sub

    ''' <summary>The column the text stands in.</summary>
    Public Property CollInfo As ReportViewCol
    Public Property Text As String = String.Empty
End Class
