''' <summary>One report of a report summary: the report and its lines, by their offsets.</summary>
Public Class cReportSummaryRec

    Public Property ReportNo As cReportTotals.eNumReports
    Public Property Description As String = String.Empty
    <Newtonsoft.Json.JsonProperty> Private m_arrLines As New List(Of cReportTotalsRec)

    ' A line; one of the same offsets (and no text of its own) adds to the line already there.
    Public Sub AddLine(ByVal objRec As cReportTotalsRec)
        Dim objSame As cReportTotalsRec = If(objRec.JournalText.Length > 0, Nothing,
            m_arrLines.Find(Function(o) o.JournalText.Length = 0 AndAlso o.ReportOffset = objRec.ReportOffset AndAlso o.SubReportOffset = objRec.SubReportOffset AndAlso o.SubReportOffset2 = objRec.SubReportOffset2))
        If objSame Is Nothing Then
            m_arrLines.Add(objRec)
        Else
            objSame.RepQuantity += objRec.RepQuantity
            objSame.RepValue += objRec.RepValue
            objSame.RepWeight += objRec.RepWeight
        End If
    End Sub

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property ReportLines As cCollection
        Get
            Return cTransaction.ToCollection(m_arrLines, Function(o) o.ReportOffset & "|" & o.SubReportOffset & "|" & o.SubReportOffset2 & "|" & m_arrLines.IndexOf(o))
        End Get
    End Property

End Class
