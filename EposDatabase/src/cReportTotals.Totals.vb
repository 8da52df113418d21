''' <summary>
''' The ReportTotals rows: for each terminal, report and offsets (a PLU and its modifier and price
''' level, a media, a clerk ...) the quantity, stock quantity, value and weight at four levels (1 the
''' current period; 2 the day's gross turnover ...). A terminal writes what it adds to a sales file
''' (ReportTotals\*.TXT) that the master terminal adds to its own rows.
''' </summary>
Partial Public Class cReportTotals

    Private Const SEP As Char = ChrW(31)
    ' Background writers of sales data still running.
    Private Shared s_lProcessCount As Long

    Public Sub New()
        MyBase.New("ReportTotals")
    End Sub

#Region "Finding rows"
    ' A WHERE clause for a terminal, report and offsets; -1 (for the terminal, 0 too) is any.
    Private Shared Function Where(ByVal iTerminal As Integer, ByVal eType As eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long) As String
        Return "ReportType = @p1" & If(iTerminal > 0, " AND TerminalNo = @p0", "") & If(lOffset <> -1, " AND ReportOffset = @p2", "") &
               If(lSub <> -1, " AND SubReportOffset = @p3", "") & If(lSub2 <> -1, " AND SubReportOffset2 = @p4", "")
    End Function

    ' The row of a terminal, report and offsets, to read or change.
    Public Overloads Function Find(ByVal iTerminal As Integer, ByVal eType As eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long) As Boolean
        Return Query("SELECT * FROM ReportTotals WHERE " & Where(iTerminal, eType, lOffset, lSub, lSub2), False, iTerminal, CInt(eType), lOffset, lSub, lSub2) AndAlso Not EOF
    End Function

    ' The rows of a report (of a terminal, and sub offsets, when not -1).
    Public Function FindSales(ByVal eType As eNumReports, ByVal iTerminal As Integer, ByVal lSub As Long, ByVal lSub2 As Long) As Boolean
        Return Query("SELECT * FROM ReportTotals WHERE " & Where(iTerminal, eType, -1, lSub, lSub2) & " ORDER BY ReportOffset, SubReportOffset, SubReportOffset2",
                     False, iTerminal, CInt(eType), -1, lSub, lSub2) AndAlso Not EOF
    End Function

    ' The value of the rows at a level (1 to 4).
    Public Function GetSalesTotal(ByVal iTerminal As Integer, ByVal eType As eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long,
                                  ByVal iLevel As Integer) As Decimal
        Dim dTotal As Decimal = 0
        If Query("SELECT * FROM ReportTotals WHERE " & Where(iTerminal, eType, lOffset, lSub, lSub2), True, iTerminal, CInt(eType), lOffset, lSub, lSub2) Then
            Do While Not EOF
                dTotal += CDec(DoubleValue("RepValueL" & iLevel))
                MoveNext()
            Loop
        End If
        Close()
        Return dTotal
    End Function

    Public Function DeleteSales(ByVal iTerminal As Integer, ByVal eType As eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long) As Boolean
        Dim bOK As Boolean = Query("DELETE FROM ReportTotals WHERE " & Where(iTerminal, eType, lOffset, lSub, lSub2), False, iTerminal, CInt(eType), lOffset, lSub, lSub2)
        Close()
        Return bOK
    End Function

    ' The rows stay, a level (0 every level) at nothing: a Z clears the level it reports.
    Public Function ZeroSales(ByVal iTerminal As Integer, ByVal eType As eNumReports, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long,
                              Optional ByVal iLevel As Integer = 0) As Boolean
        Dim szSet As String = String.Join(", ", Enumerable.Range(If(iLevel > 0, iLevel, 1), If(iLevel > 0, 1, 4)).Select(Function(i) "RepQuantityL" & i & " = 0, RepStockQuantityL" & i & " = 0, RepValueL" & i & " = 0, RepWeightL" & i & " = 0"))
        Dim bOK As Boolean = Query("UPDATE ReportTotals SET " & szSet & " WHERE " & Where(iTerminal, eType, lOffset, lSub, lSub2), False, iTerminal, CInt(eType), lOffset, lSub, lSub2)
        Close()
        Return bOK
    End Function

    ' A terminal's (0: every terminal's) gross turnover of the day (level 2) starts again.
    Public Function ResetGT2(ByVal iTerminal As Integer) As Boolean
        Dim bOK As Boolean = Query("UPDATE ReportTotals SET RepQuantityL2 = 0, RepStockQuantityL2 = 0, RepValueL2 = 0, RepWeightL2 = 0" & If(iTerminal > 0, " WHERE TerminalNo = @p0", ""), False, iTerminal)
        Close()
        Return bOK
    End Function

    ' Whether cash must be declared: the cash the terminals took (dCashExpected) is not what was declared (dCashDeclared).
    Public Function CashDecRequired(ByRef dCashExpected As Double, ByRef dCashDeclared As Double) As Boolean
        dCashExpected = CDbl(GetSalesTotal(-1, eNumReports.Cash, -1, -1, -1, 1))
        dCashDeclared = CDbl(GetSalesTotal(-1, eNumReports.eCashDec, -1, -1, -1, 1))
        Return Math.Round(dCashExpected, 2) <> Math.Round(dCashDeclared, 2)
    End Function
#End Region

#Region "Adding sales"
    ' The reports whose rows a new figure replaces (declarations, floats, lifts); every other report adds it.
    Private Shared Function ReplacesValue(ByVal eType As eNumReports) As Boolean
        Select Case eType
            Case eNumReports.eCashDec, eNumReports.eCustomCashDec, eNumReports.eEnterFloat, eNumReports.eEnterFloatClerk, eNumReports.CASH_LIFT, eNumReports.CASH_LIFT_TTL
                Return True
        End Select
        Return False
    End Function

    ' A figure of a sales file goes into the row at every level; the row's level 1 figures after it come back.
    Public Function UpdateQtyVal(ByVal eType As eNumReports, ByVal iTerminal As Integer, ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long,
                                 ByVal dQty As Double, ByVal dValue As Double, ByVal dStockQty As Double, ByVal dWeight As Double) As cReturnedTotalsResult
        Dim objRet As New cReturnedTotalsResult With {.m_szError = String.Empty}
        SyncLock m_objDbLock
            If Find(iTerminal, eType, lOffset, lSub, lSub2) Then
                Edit()
            Else
                If GetLastError.Description.Length > 0 Then
                    objRet.m_szError = GetLastError.Description
                    Return objRet
                End If
                AddNew()
                SetFields("TerminalNo", iTerminal)
                SetFields("ReportType", CInt(eType))
                SetFields("ReportOffset", lOffset)
                SetFields("SubReportOffset", lSub)
                SetFields("SubReportOffset2", lSub2)
            End If
            Dim bReplace As Boolean = ReplacesValue(eType)
            For iLevel As Integer = 1 To 4
                SetFields("RepQuantityL" & iLevel, dQty + If(bReplace, 0, DoubleValue("RepQuantityL" & iLevel)))
                SetFields("RepStockQuantityL" & iLevel, dStockQty + If(bReplace, 0, DoubleValue("RepStockQuantityL" & iLevel)))
                SetFields("RepValueL" & iLevel, dValue + If(bReplace, 0, DoubleValue("RepValueL" & iLevel)))
                SetFields("RepWeightL" & iLevel, dWeight + If(bReplace, 0, DoubleValue("RepWeightL" & iLevel)))
            Next
            objRet.m_dQty1 = DoubleValue("RepQuantityL1")
            objRet.m_dStockQty1 = DoubleValue("RepStockQuantityL1")
            objRet.m_dValue1 = DoubleValue("RepValueL1")
            objRet.m_dWeight1 = DoubleValue("RepWeightL1")
            If Not Update() Then objRet.m_szError = GetLastError.Description
            Close()
        End SyncLock
        Return objRet
    End Function

    ' The sales data written by sales still being written in the background.
    Public Shared Function ProcessCount() As Long
        Return Threading.Interlocked.Read(s_lProcessCount)
    End Function

    Friend Shared Sub ProcessStarted()
        Threading.Interlocked.Increment(s_lProcessCount)
    End Sub

    Friend Shared Sub ProcessEnded()
        Threading.Interlocked.Decrement(s_lProcessCount)
    End Sub
#End Region

#Region "Sales files"
    ' The figures of the current row go to a sales file (the master terminal adds them to its rows).
    Public Overloads Function WriteSalesData(ByVal szAppPath As String, ByVal objRow As cReportTotals, ByVal dtBusinessDate As Date, ByVal iEcrNo As Integer,
                                             ByVal iSession As Integer) As Boolean
        Dim objRec As New cReportTotalsDatabaseRec
        objRec.initFromDataBase(objRow)
        Return WriteSalesData(szAppPath, New ArrayList From {objRec}, dtBusinessDate, iEcrNo, iSession)
    End Function

    Public Overloads Function WriteSalesData(ByVal szAppPath As String, ByVal arrRecs As ArrayList, ByVal dtBusinessDate As Date, ByVal iEcrNo As Integer,
                                             ByVal iSession As Integer) As Boolean
        Return WriteSalesFile(szAppPath, "ReportTotals", arrRecs, dtBusinessDate, iEcrNo, iSession).Length > 0
    End Function

    ' The same file made to be sent at once (to StockNet), not left for the master; its path.
    Public Function WriteSalesDataForImidateSend(ByVal szAppPath As String, ByVal arrRecs As ArrayList, ByVal dtBusinessDate As Date, ByVal iEcrNo As Integer,
                                                 ByVal iSession As Integer) As String
        Return WriteSalesFile(szAppPath, "Temp", arrRecs, dtBusinessDate, iEcrNo, iSession)
    End Function

    ' A file named by its business date, terminal and session (yyyyMMddTTTSSS-*.TXT); written under
    ' another extension first, so that no reader takes it half written.
    Private Shared Function WriteSalesFile(ByVal szAppPath As String, ByVal szSubFolder As String, ByVal arrLines As IEnumerable, ByVal dtBusinessDate As Date, ByVal iEcrNo As Integer,
                                           ByVal iSession As Integer) As String
        Dim szFolder As String = szAppPath & szSubFolder
        Try
            IO.Directory.CreateDirectory(szFolder)
            Dim szName As String = IO.Path.Combine(szFolder, dtBusinessDate.ToString("yyyyMMdd") & iEcrNo.ToString("000") & iSession.ToString("000") & "-" & Guid.NewGuid.ToString("N"))
            Using objWriter As New IO.StreamWriter(szName & ".{D}", False)
                For Each objLine As Object In arrLines
                    objWriter.WriteLine(If(TypeOf objLine Is cReportTotalsDatabaseRec, CType(objLine, cReportTotalsDatabaseRec).StockNetFileString, CStr(objLine)))
                Next
            End Using
            IO.File.Move(szName & ".{D}", szName & ".TXT")
            Return szName & ".TXT"
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.PosLink_Error, "WriteSalesFile " & szFolder & " " & ex.Message)
            Return String.Empty
        End Try
    End Function

    ' A command for StockNet (a clock on, a cashed off table ...) goes to its outgoing file.
    Public Shared Function CreateStockNetCommand(ByVal dtBusinessDate As Date, ByVal szAppPath As String, ByVal iEcrNo As Integer, ByVal eCommand As eNumStockNetCommands,
                                                 ByVal szCommand As String, ByVal iSession As Integer) As Boolean
        Return WriteSalesFile(szAppPath, "SalesDataToSend", {CInt(eCommand) & SEP & szCommand}, dtBusinessDate, iEcrNo, iSession).Length > 0
    End Function

    ' A report's figures at a level (of one offset and sub offset, 0 every one) are sent to StockNet
    ' for the new business date, and the level starts again.
    Public Function SendSales(ByVal dtBusinessDate As Date, ByVal szAppPath As String, ByVal eType As eNumReports, ByVal iLevel As Integer, ByVal lOffset As Long,
                              ByVal lSub As Long, ByVal iEcrNo As Integer, ByVal iSession As Integer) As Boolean
        Dim arrRecs As New ArrayList
        If Query("SELECT * FROM ReportTotals WHERE " & Where(iEcrNo, eType, If(lOffset = 0, -1, lOffset), If(lSub = 0, -1, lSub), -1), False, iEcrNo, CInt(eType), lOffset, lSub, -1) Then
            Do While Not EOF
                Dim objRec As New cReportTotalsDatabaseRec
                objRec.initFromDataBase(Me, iLevel)
                arrRecs.Add(objRec)
                For Each szField As String In {"RepQuantityL", "RepStockQuantityL", "RepValueL", "RepWeightL"}
                    Fields(szField & iLevel) = 0
                Next
                Update()
                MoveNext()
            Loop
        End If
        Close()
        Return arrRecs.Count = 0 OrElse WriteSalesFile(szAppPath, "SalesDataToSend", arrRecs, dtBusinessDate, iEcrNo, iSession).Length > 0
    End Function
#End Region

#Region "The reports"
    ' What each report's offsets hold (a report not named here holds plain numbers).
    Private Shared Function OffsetTypesOf(ByVal eType As eNumReports) As eNumMainOffsetTypes()
        Select Case eType
            Case eNumReports.Plu, eNumReports.Weighing, eNumReports.StockWeighReport
                Return {eNumMainOffsetTypes.PLUS, eNumMainOffsetTypes.MODIFIER, eNumMainOffsetTypes.PRICELEVELSOLD}
            Case eNumReports.Sales
                Return {eNumMainOffsetTypes.SALESGROUP}
            Case eNumReports.IntervalDrinks
                Return {eNumMainOffsetTypes.e_NumOffset_Interval, eNumMainOffsetTypes.PLUS, eNumMainOffsetTypes.MODIFIER}
            Case eNumReports.FOOD_ANALYSIS, eNumReports.FOOD_ANALYSIS_ALL
                Return {eNumMainOffsetTypes.MAJORGROUP}
            Case eNumReports.Cash, eNumReports.eMediaSales, eNumReports.MediaCashIn, eNumReports.MediaBalanceValueWithoutCashlessTips,
                 eNumReports.PAYMENT_TYPES, eNumReports.PAYMENT_TYPES_ALL, eNumReports.eCashDec
                Return {eNumMainOffsetTypes.MEDIA}
            Case eNumReports.CASH_LIFT, eNumReports.CASH_LIFT_TTL
                Return {eNumMainOffsetTypes.MEDIA, eNumMainOffsetTypes.eNotUsed, eNumMainOffsetTypes.CLERK}
            Case eNumReports.DISCOUNTS, eNumReports.DISCOUNTS_ALL, eNumReports.SURCHARGES, eNumReports.SURCHARGES_ALL, eNumReports.STAFFDISCOUNT_ONACCOUNT
                Return {eNumMainOffsetTypes.ADJUSTMENTS}
            Case eNumReports.eEnterFloat, eNumReports.PAID_IN_OUT
                Return {eNumMainOffsetTypes.FUNCTIONCOUNTS}
            Case eNumReports.eEnterFloatClerk
                Return {eNumMainOffsetTypes.CLERK, eNumMainOffsetTypes.FUNCTIONCOUNTS}
            Case eNumReports.VatTotals
                Return {eNumMainOffsetTypes.TAXRATES}
        End Select
        Return New eNumMainOffsetTypes() {}
    End Function

    Public Function GetReport(ByVal eType As eNumReports) As cReports
        If eType = eNumReports.eNone OrElse Not [Enum].IsDefined(GetType(eNumReports), eType) Then Return Nothing
        Return New cReports(eType, OffsetTypesOf(eType))
    End Function

    ' Each report (ItemData the report, ItemData2 its number).
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal bWithNone As Boolean, ByVal szNoneText As String)
        StartCombo(objCombo.Items, If(bWithNone, szNoneText, String.Empty))
        For Each eType As eNumReports In [Enum].GetValues(GetType(eNumReports))
            Dim objReport As cReports = GetReport(eType)
            If objReport Is Nothing Then Continue For
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(objReport.Description, objReport) With {.ItemData2 = CInt(eType)})
        Next
    End Sub

    ' The reports a custom totalizer can total.
    Public Sub InitCustomReportTypesCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        InitCombo(objCombo, True, szNoneText)
        If szNoneText.Length > 0 Then CType(objCombo.Items(0), CustomControl.ComboBoxExItem).ItemData2 = 0
    End Sub

    Public Shared Sub InitFunctionCountsCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eFunctionCounts))
    End Sub

    ' An offset's name: the PLU, media, clerk ... it stands for, else its number.
    Private Shared Function OffsetText(ByVal eOffsetType As eNumMainOffsetTypes, ByVal lOffset As Long) As String
        Dim szText As String = Nothing
        Select Case eOffsetType
            Case eNumMainOffsetTypes.PLUS : szText = New cPlu().FindCache(lOffset)?.Description
            Case eNumMainOffsetTypes.MEDIA : szText = New cMedia().FindCache(lOffset)?.Description
            Case eNumMainOffsetTypes.SALESGROUP : szText = New cSalesGroups().FindCache(CInt(lOffset))?.Description
            Case eNumMainOffsetTypes.CLERK : szText = New cClerk().FindCache(lOffset)?.Description
            Case eNumMainOffsetTypes.ADJUSTMENTS : szText = New cAdjustments().FindCache(lOffset)?.Description(False)
            Case eNumMainOffsetTypes.MODIFIER : szText = New cModifiers().FindCache(CInt(lOffset))?.Description
            Case eNumMainOffsetTypes.MAJORGROUP : szText = New cMajorGroups().GetDescription(lOffset)
            Case eNumMainOffsetTypes.TAXRATES : szText = New cTaxRates().FindCache(lOffset)?.Description
            Case eNumMainOffsetTypes.FUNCTIONCOUNTS : szText = EnumText(CType(lOffset, eFunctionCounts))
        End Select
        Return If(String.IsNullOrEmpty(szText), CStr(lOffset), szText)
    End Function

    ' One report of a batch (its report and offsets, -1 any) on the view, at a level (1 to 4) for this
    ' terminal: its title, a line for each row (with its share of the value when asked), then the total
    ' when asked, printed as a report's subtitle, detail and footer lines; a hidden section shows
    ' nothing. True when it has rows.
    Public Function BuildSingleReport(ByVal szAppPath As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objDetRec As cBatchReportsDetRec,
                                      ByVal dtBusinessDate As Date, ByVal objReportView As CustomControl.ReportView, ByVal eTimeZone As cTimeBandArray.eBandIntervals,
                                      ByVal objReportEcr As cECRRec, ByVal bAllTerminals As Boolean, Optional ByVal iLevel As Integer = 1) As Boolean
        Dim objReport As cReports = GetReport(objDetRec.m_eReportType)
        If objReport Is Nothing Then Return False
        Dim iTerminal As Integer = If(bAllTerminals OrElse objReportEcr Is Nothing, -1, objReportEcr.EcrNo)
        If Not Query("SELECT * FROM ReportTotals WHERE " & Where(iTerminal, objReport.ReportNo, objDetRec.m_lReportOffset, objDetRec.m_lReportSubOffset, objDetRec.m_lReportSubOffset2) &
                     " ORDER BY ReportOffset, SubReportOffset, SubReportOffset2", True, iTerminal, CInt(objReport.ReportNo), objDetRec.m_lReportOffset,
                     objDetRec.m_lReportSubOffset, objDetRec.m_lReportSubOffset2) OrElse EOF Then
            Close()
            Return False
        End If
        Dim arrRows As New List(Of Object())
        Dim dQty As Double = 0, dValue As Double = 0
        Do While Not EOF
            Dim szName As String = OffsetText(objReport.OffsetType(1), LongValue("ReportOffset"))
            If objReport.OffsetType(2) <> eNumMainOffsetTypes.eNotUsed AndAlso LongValue("SubReportOffset") <> 0 Then szName &= " " & OffsetText(objReport.OffsetType(2), LongValue("SubReportOffset"))
            ' A track is named by its kind and number; one paid off leaves its row at nothing: the open ones are listed.
            If objReport.ReportNo = eNumReports.TrackReport Then szName = cTransaction.TrackTypeDescription(CType(LongValue("SubReportOffset"), cTransaction.eTrackType), LongValue("ReportOffset"))
            If objReport.ReportNo <> eNumReports.TrackReport OrElse DoubleValue("RepQuantityL" & iLevel) <> 0 Then arrRows.Add({szName, DoubleValue("RepQuantityL" & iLevel), DoubleValue("RepValueL" & iLevel)})
            dQty += DoubleValue("RepQuantityL" & iLevel)
            dValue += DoubleValue("RepValueL" & iLevel)
            MoveNext()
        Loop
        Close()
        If objDetRec.m_bHideSection Then Return True
        objReportView.AddLine({If(objDetRec.m_szReportDesc.Length > 0, objDetRec.m_szReportDesc, objReport.Description) & " " & dtBusinessDate.ToShortDateString}, String.Empty, -1,
                              FontStyle.Bold, CustomControl.ReportViewLine.enumPrinterLineTypes.ReportSubTitle)
        For Each arrRow As Object() In arrRows
            Dim szQty As String = If(objDetRec.m_bHideQty, String.Empty, CDbl(arrRow(1)).ToString("0.###"))
            If objDetRec.m_bShowPercent Then
                objReportView.AddLine({CStr(arrRow(0)), szQty, CDbl(arrRow(2)).ToString("0.00"), If(dValue = 0, 0, CDbl(arrRow(2)) / dValue * 100).ToString("0.0") & "%"},
                                      CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetailQty_2Val)
            Else
                objReportView.AddLine({CStr(arrRow(0)), szQty, CDbl(arrRow(2)).ToString("0.00")}, CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetail3Col)
            End If
        Next
        If objDetRec.m_bShowTotal Then objReportView.AddLine({cUsrTxt.Txt("TOTAL"), If(objDetRec.m_bHideQty, String.Empty, dQty.ToString("0.###")), dValue.ToString("0.00")},
                                                             CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportFooter)
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "BuildSingleReport " & objReport.Description & " level " & iLevel & " " & dValue)
        Return True
    End Function
#End Region

End Class
