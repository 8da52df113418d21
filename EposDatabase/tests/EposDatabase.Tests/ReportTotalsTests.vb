''' <summary>Report totals: what a sale writes to its sales files, and how the report rows take figures.</summary>
Public Class ReportTotalsTests
    Inherits TestDatabase

    ' A sale's sales go to a sales file once; a line corrected after that writes only the difference.
    <Fact>
    Public Sub SaleWritesItsSalesThenOnlyWhatChanged()
        Row(New cPlu, "PLUNo", 221, "Description", "Pie", "SalesGroupNo", 4)
        Dim objEcr As New cECRRec With {.EcrNo = 3}
        Dim objTrans As New cTransaction
        Dim objPie As cTransItem = Sell(objTrans, objEcr, 221, 5)
        Sell(objTrans, objEcr, 221, 5)
        objTrans.WritePendingSales(Folder, objEcr, Date.Today, True, False, 0, 1, Nothing, False, True, Nothing, "", 1, False)
        objTrans.ErrorCorrect(Folder, cLog.eLogType.ePosLink, Nothing, "", objPie, Nothing, objEcr, Nothing, cTransItem.eCorrectionType.ctCorrect,
                              Nothing, Nothing, Nothing, False, 0, False, False, 0, False, False)
        objTrans.WritePendingSales(Folder, objEcr, Date.Today, True, False, 0, 1, Nothing, False, True, Nothing, "", 1, False)

        Dim arrPluRows As New List(Of String)
        For Each szFile As String In IO.Directory.GetFiles(Folder & "ReportTotals", Date.Today.ToString("yyyyMMdd") & "003001-*.TXT")
            For Each szLine As String In IO.File.ReadAllLines(szFile)
                Dim objRec As New cReportTotals.cReportTotalsDatabaseRec
                objRec.InitFromReportTotalsString(szLine.Split(ChrW(31)))
                If objRec.ReportType = cReportTotals.eNumReports.Plu Then arrPluRows.Add(objRec.ReportOffset & ":" & objRec.Quantity & ":" & objRec.Value)
            Next
        Next

        Assert.Equal({"221:-1:-5", "221:2:10"}, arrPluRows.OrderBy(Function(s) s).ToArray)
    End Sub

    ' A sale's figures add to its row at every level; a cash declaration replaces the last one; a Z
    ' clear leaves the report at nothing.
    <Fact>
    Public Sub RowsAddAtEveryLevelADeclarationReplacesAndZClears()
        Dim objRep As New cReportTotals
        objRep.UpdateQtyVal(cReportTotals.eNumReports.Plu, 4, 301, 1, 1, 2, 12, 0, 0)
        Assert.Equal(18.0, objRep.UpdateQtyVal(cReportTotals.eNumReports.Plu, 4, 301, 1, 1, 1, 6, 0, 0).m_dValue1)
        Assert.Equal(18D, objRep.GetSalesTotal(4, cReportTotals.eNumReports.Plu, 301, 1, 1, 2))

        objRep.UpdateQtyVal(cReportTotals.eNumReports.eCashDec, 4, 1, 0, 0, 0, 50, 0, 0)
        objRep.UpdateQtyVal(cReportTotals.eNumReports.eCashDec, 4, 1, 0, 0, 0, 40, 0, 0)
        Assert.Equal(40D, objRep.GetSalesTotal(4, cReportTotals.eNumReports.eCashDec, 1, 0, 0, 1))

        Assert.True(objRep.ZeroSales(4, cReportTotals.eNumReports.Plu, -1, -1, -1))
        Assert.Equal(0D, objRep.GetSalesTotal(4, cReportTotals.eNumReports.Plu, -1, -1, -1, 1))
    End Sub

End Class
