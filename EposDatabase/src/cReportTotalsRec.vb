''' <summary>A report line's figures as a report brings them back: its report and offsets, quantity, value and weight, and the journal text a line may carry.</summary>
Public Class cReportTotalsRec

    Public Property EcrNo As Integer
    Public Property ReportType As cReportTotals.eNumReports
    Public Property ReportOffset As Long
    Public Property SubReportOffset As Long
    Public Property SubReportOffset2 As Long
    Public Property RepQuantity As Double
    Public Property RepValue As Double
    Public Property RepWeight As Double
    Public Property JournalText As String = String.Empty

End Class
