''' <summary>
''' Report lines gathered by report (a terminal's report sent to another as a file, a list made for
''' printing), and the fixed reports a function key asks for.
''' </summary>
Public Class cReportSummary

    <Newtonsoft.Json.JsonProperty> Private m_colReports As New SortedList(Of Integer, cReportSummaryRec)

    ' A line goes under its report (iTerminal 0: the line's own terminal).
    Public Sub AddRec(ByVal objReport As cReportTotals.cReports, ByVal objRec As cReportTotalsRec, ByVal iTerminal As Integer)
        Dim objSummary As cReportSummaryRec = Nothing
        If Not m_colReports.TryGetValue(CInt(objReport.ReportNo), objSummary) Then
            objSummary = New cReportSummaryRec With {.ReportNo = objReport.ReportNo, .Description = objReport.Description}
            m_colReports.Add(CInt(objReport.ReportNo), objSummary)
        End If
        If iTerminal > 0 Then objRec.EcrNo = iTerminal
        objSummary.AddLine(objRec)
    End Sub

    <Newtonsoft.Json.JsonIgnore> Public ReadOnly Property Reports As cCollection
        Get
            Return cTransaction.ToCollection(m_colReports.Values, Function(o) CStr(CInt(o.ReportNo)))
        End Get
    End Property

    ' A summary written to a file (by another terminal); Nothing, with szError, when it can't be read.
    Public Shared Function DeSerialize(ByVal szFileName As String, ByRef szError As String) As cReportSummary
        Try
            szError = String.Empty
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of cReportSummary)(IO.File.ReadAllText(szFileName))
        Catch ex As Exception
            szError = ex.Message
            Return Nothing
        End Try
    End Function

    ' The lines of a batch report's report on the view: a heading, then each line (its own text, or
    ' its offsets, quantity and value), then the total when asked.
    Public Sub MakeReport(ByVal objReportView As CustomControl.ReportView, ByVal objCurrentClerk As cClerkRec, ByVal objBatchRec As cBatchReportsDetRec,
                          ByVal szFontName As String, ByVal fFontSize As Single, ByVal bHeading As Boolean, ByVal objThisEcr As cECRRec, ByVal bPreview As Boolean,
                          ByVal iTerminal As Integer, ByVal objRearForm As Object, ByVal objReportEcr As cECRRec, ByVal bAllTerminals As Boolean)
        Dim objSummary As cReportSummaryRec = Nothing
        If Not m_colReports.TryGetValue(CInt(objBatchRec.m_eReportType), objSummary) Then Exit Sub
        If bHeading Then objReportView.AddHeading(If(objBatchRec.m_szReportDesc.Length > 0, objBatchRec.m_szReportDesc, objSummary.Description), szFontName)
        Dim dQty As Double = 0, dValue As Double = 0
        For Each objLine As cReportTotalsRec In objSummary.ReportLines.Items
            If iTerminal > 0 AndAlso objLine.EcrNo <> iTerminal Then Continue For
            If objLine.JournalText.Length > 0 Then
                objReportView.AddLine(objLine.JournalText, szFontName, fFontSize)
            Else
                objReportView.AddLine({objLine.ReportOffset & If(objLine.SubReportOffset <> 0, "/" & objLine.SubReportOffset, ""),
                                       If(objBatchRec.m_bHideQty, String.Empty, objLine.RepQuantity.ToString("0.###")), objLine.RepValue.ToString("0.00")}, szFontName, fFontSize)
                dQty += objLine.RepQuantity
                dValue += objLine.RepValue
            End If
        Next
        If objBatchRec.m_bShowTotal Then objReportView.AddLine({cUsrTxt.Txt("TOTAL"), If(objBatchRec.m_bHideQty, String.Empty, dQty.ToString("0.###")), dValue.ToString("0.00")}, szFontName, fFontSize)
    End Sub

    ' A fixed report of a function key on the view: the PLUs switched off, or the PLUs counted down
    ' and how many are left, each PLU a line that prints as a report's detail line (number,
    ' description, quantity). False for another key.
    Public Function ProduceFixedReport(ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal eFunction As cFunctions.FunctionKey,
                                       ByVal objReportView As CustomControl.ReportView, ByVal bClear As Boolean) As Boolean
        If objReportView Is Nothing Then Return False
        If bClear Then objReportView.ClearReport()
        Dim arrPlus() As cPluRec = New cPlu().GetCache
        Select Case eFunction
            Case cFunctions.FunctionKey.ePLUDisabled
                objReportView.AddHeading(cUsrTxt.Txt("PLUs Disabled"), String.Empty)
                For Each objPlu As cPluRec In arrPlus.Where(Function(o) o.m_bDisabled)
                    objReportView.AddLine({CStr(objPlu.m_lPluNo), objPlu.Description}, CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetail4Col)
                Next
            Case cFunctions.FunctionKey.ePLUStockQty
                objReportView.AddHeading(cUsrTxt.Txt("PLU Stock Quantities"), String.Empty)
                Dim objStock As New cPluStock
                For Each objPlu As cPluRec In arrPlus
                    Dim objRec As cPluStockRec = objStock.FindCache(cPluStockRec.eNumCountDownType.Plu, objPlu.m_lPluNo)
                    If objRec IsNot Nothing AndAlso objRec.m_bEnablePluCountdown Then objReportView.AddLine({CStr(objPlu.m_lPluNo), objPlu.Description, objRec.m_dPluCountDownQty.ToString("0.###")}, CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetail4Col)
                Next
            Case Else
                Return False
        End Select
        objReportView.AddLine(cUsrTxt.Txt("Printed") & " " & Date.Now.ToString("dd/MM/yyyy HH:mm") & If(objCurrentClerk Is Nothing, "", " " & objCurrentClerk.Description))
        Return True
    End Function

End Class
