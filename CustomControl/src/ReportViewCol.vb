Public Class ReportViewCol
    Public Property FontColour As Color
End Class
