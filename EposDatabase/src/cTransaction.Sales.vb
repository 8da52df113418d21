Partial Public Class cTransaction

    ' What the sale has written to the report totals so far, by report row (type|offset|sub|sub2),
    ' and the quantity each line had when it was written (by its key): a later change, correction
    ' or move is written as the difference.
    <Newtonsoft.Json.JsonProperty> Private m_colSalesWritten As New Dictionary(Of String, cReportTotals.cReportTotalsDatabaseRec)
    <Newtonsoft.Json.JsonProperty> Private m_colLinesWritten As New Dictionary(Of String, Integer)

#Region "Sales to the report totals"
    ' The report rows the sale's lines make: an item its PLU (with modifier and price level), sales
    ' group and major group; an adjustment its discount or surcharge; a media (less change) its
    ' media; a paid in or out its kind (and reason); the sale's tax its rate; an open track what is left
    ' to pay. A refunded line counts against them; a corrected one not at all.
    Private Function SalesRows(ByVal iTerminal As Integer) As Dictionary(Of String, cReportTotals.cReportTotalsDatabaseRec)
        Dim colRows As New Dictionary(Of String, cReportTotals.cReportTotalsDatabaseRec)
        If TrainingTrack OrElse IsEngineerOrWastage Then Return colRows
        For Each objLine As cTransItem In AllLines().Where(Function(o) Not o.ErrorCorrected)
            Dim iSign As Integer = If(objLine.Refunded, -1, 1)
            Dim dQty As Double = If(objLine.IgnoreQtyForReports, 0, iSign * objLine.Quantity)
            Select Case objLine.LineType
                Case cTransItem.eLineTypes.eItem
                    AddRow(colRows, iTerminal, cReportTotals.eNumReports.Plu, objLine.Offset, objLine.ModifierNo, objLine.PriceLevel, dQty, iSign * objLine.TotalValue,
                           iSign * objLine.StockQuantity, iSign * objLine.PluWeight)
                    AddRow(colRows, iTerminal, cReportTotals.eNumReports.Sales, objLine.SalesGroup, 0, 0, dQty, iSign * objLine.TotalValue, 0, 0)
                    If objLine.MajorGroup > 0 Then AddRow(colRows, iTerminal, cReportTotals.eNumReports.FOOD_ANALYSIS, objLine.MajorGroup, 0, 0, dQty, iSign * objLine.TotalValue, 0, 0)
                Case cTransItem.eLineTypes.eAdjustment, cTransItem.eLineTypes.eServiceCharge
                    AddRow(colRows, iTerminal, If(objLine.IsServiceCharge, cReportTotals.eNumReports.SURCHARGES, cReportTotals.eNumReports.DISCOUNTS), objLine.Offset, 0, 0,
                           iSign, iSign * objLine.TotalValue, 0, 0)
                Case cTransItem.eLineTypes.eMedia
                    AddRow(colRows, iTerminal, cReportTotals.eNumReports.Cash, objLine.Offset, 0, 0, 1, objLine.MediaBaseValue, 0, 0)
                Case cTransItem.eLineTypes.eChange
                    AddRow(colRows, iTerminal, cReportTotals.eNumReports.Cash, objLine.Offset, 0, 0, 0, -objLine.TotalValue, 0, 0)
                Case cTransItem.eLineTypes.ePaidIn, cTransItem.eLineTypes.ePaidOut
                    AddRow(colRows, iTerminal, cReportTotals.eNumReports.PAID_IN_OUT, If(objLine.LineType = cTransItem.eLineTypes.ePaidIn, cReportTotals.eFunctionCounts.ePaidIns,
                           cReportTotals.eFunctionCounts.ePaidOuts), objLine.ReasonCode, 0, 1, objLine.TotalValue, 0, 0)
            End Select
        Next
        For Each objTax As cTaxRatesRec In TaxTotals(AllLines()).Values
            AddRow(colRows, iTerminal, cReportTotals.eNumReports.VatTotals, objTax.m_lTaxNo, 0, 0, 1, objTax.m_dTotalAddOnTax + objTax.m_dTotalNonAddOnTax, 0, 0)
        Next
        ' An open track (a table, tab or clerk's sale stored and not paid off): its number and kind, and what is left to pay.
        If TrackKind(TrackType) <> eTrackType.eNone AndAlso Offset > 0 AndAlso TotalToPay(True) <> 0 Then
            AddRow(colRows, iTerminal, cReportTotals.eNumReports.TrackReport, Offset, CLng(TrackKind(TrackType)), 0, 1, TotalToPay(True), 0, 0)
        End If
        Return colRows
    End Function

    Private Shared Sub AddRow(ByVal colRows As Dictionary(Of String, cReportTotals.cReportTotalsDatabaseRec), ByVal iTerminal As Integer, ByVal eType As cReportTotals.eNumReports,
                              ByVal lOffset As Long, ByVal lSub As Long, ByVal lSub2 As Long, ByVal dQty As Double, ByVal dValue As Double, ByVal dStockQty As Double, ByVal dWeight As Double)
        Dim szKey As String = CInt(eType) & "|" & lOffset & "|" & lSub & "|" & lSub2
        Dim objRow As cReportTotals.cReportTotalsDatabaseRec = Nothing
        If Not colRows.TryGetValue(szKey, objRow) Then
            objRow = New cReportTotals.cReportTotalsDatabaseRec With {.ReportType = eType, .TerminalNo = iTerminal, .ReportOffset = lOffset, .SubReportOffset = lSub, .SubReportOffset2 = lSub2}
            colRows.Add(szKey, objRow)
        End If
        objRow.Quantity += dQty
        objRow.Value += dValue
        objRow.StockQuantity += dStockQty
        objRow.Weight += dWeight
    End Sub

    ' The quantity a line counts for now (0 once corrected, negative when refunded).
    Private Shared Function CountedQty(ByVal objLine As cTransItem) As Integer
        Return If(objLine.ErrorCorrected, 0, If(objLine.Refunded, -1, 1) * objLine.Quantity)
    End Function

    Private Function LinesCountedNow() As Dictionary(Of String, Integer)
        Dim colRet As New Dictionary(Of String, Integer)
        For Each objLine As cTransItem In AllLines()
            colRet(objLine.Key) = CountedQty(objLine)
        Next
        Return colRet
    End Function

    ' The lines (and the PLU lines among them) whose sales are not written yet.
    Public Function GetItemsToBeWritten() As cWritePendingSalesResult
        Dim objRet As New cWritePendingSalesResult
        For Each objLine As cTransItem In AllLines()
            Dim iWritten As Integer = 0
            Dim bKnown As Boolean = m_colLinesWritten.TryGetValue(objLine.Key, iWritten)
            If bKnown AndAlso iWritten = CountedQty(objLine) Then Continue For
            If Not bKnown AndAlso objLine.ErrorCorrected Then Continue For
            objRet.m_arrItemsWritten.Add(objLine)
            If objLine.LineType = cTransItem.eLineTypes.eItem Then objRet.m_arrPlusProcessed.Add(objLine)
        Next
        Return objRet
    End Function

    ' The PLU lines already written that no fiscal document holds yet.
    Public Function GetFiscalOrders() As cWritePendingSalesResult
        Dim objRet As New cWritePendingSalesResult
        For Each objLine As cTransItem In ItemLines(False).Where(Function(o) m_colLinesWritten.ContainsKey(o.Key) AndAlso o.FiscalDocRef Is Nothing)
            objRet.m_arrPlusProcessed.Add(objLine)
            objRet.m_arrItemsWritten.Add(objLine)
        Next
        Return objRet
    End Function

    ' The sale's sales count as written (they were recorded where the sale was made).
    Public Sub ClearPendingSales()
        m_colSalesWritten = SalesRows(0)
        m_colLinesWritten = LinesCountedNow()
    End Sub

    ' What the sale added to the report totals since it last wrote them goes to a sales file (for
    ' this terminal, or the terminal sales are sent to). Sales kept by transaction are written only
    ' when it is final; a background write is counted until it ends.
    Public Function WritePendingSales(ByVal szAppPath As String, ByVal objEcr As cECRRec, ByVal dtBusinessDate As Date, ByVal bWriteFile As Boolean,
                                      ByVal bAlertOnError As Boolean, ByVal iSendSalesToTerminal As Integer, ByVal lTransactionNo As Long, ByVal objCurrentClerk As cClerkRec,
                                      ByVal bSalesByTransaction As Boolean, ByVal bFinal As Boolean, ByVal objPosError As cPosError, ByVal szLocationCode As String,
                                      ByVal iSession As Integer, ByVal bOnThread As Boolean, Optional ByVal eLogType As cLog.eLogType = cLog.eLogType.ePosLink) As cWritePendingSalesResult
        Dim objRet As cWritePendingSalesResult = GetItemsToBeWritten()
        If bSalesByTransaction AndAlso Not bFinal Then Return New cWritePendingSalesResult
        Dim iTerminal As Integer = If(iSendSalesToTerminal > 0, iSendSalesToTerminal, If(objEcr Is Nothing, 0, objEcr.EcrNo))
        Dim colNow As Dictionary(Of String, cReportTotals.cReportTotalsDatabaseRec) = SalesRows(iTerminal)
        Dim arrDelta As New ArrayList
        For Each szKey As String In colNow.Keys.Union(m_colSalesWritten.Keys)
            Dim objNow As cReportTotals.cReportTotalsDatabaseRec = Nothing
            Dim objWas As cReportTotals.cReportTotalsDatabaseRec = Nothing
            colNow.TryGetValue(szKey, objNow)
            m_colSalesWritten.TryGetValue(szKey, objWas)
            Dim objBase As cReportTotals.cReportTotalsDatabaseRec = If(objNow, objWas)
            Dim objDelta As New cReportTotals.cReportTotalsDatabaseRec With {.ReportType = objBase.ReportType, .TerminalNo = iTerminal, .ReportOffset = objBase.ReportOffset,
                .SubReportOffset = objBase.SubReportOffset, .SubReportOffset2 = objBase.SubReportOffset2,
                .Quantity = If(objNow Is Nothing, 0, objNow.Quantity) - If(objWas Is Nothing, 0, objWas.Quantity),
                .Value = Math.Round(If(objNow Is Nothing, 0, objNow.Value) - If(objWas Is Nothing, 0, objWas.Value), 2),
                .StockQuantity = If(objNow Is Nothing, 0, objNow.StockQuantity) - If(objWas Is Nothing, 0, objWas.StockQuantity),
                .Weight = If(objNow Is Nothing, 0, objNow.Weight) - If(objWas Is Nothing, 0, objWas.Weight)}
            If objDelta.Quantity <> 0 OrElse objDelta.Value <> 0 OrElse objDelta.StockQuantity <> 0 OrElse objDelta.Weight <> 0 Then arrDelta.Add(objDelta)
        Next
        If arrDelta.Count > 0 AndAlso bWriteFile Then
            Dim fnWrite As Action = Sub()
                                        Try
                                            If Not New cReportTotals().WriteSalesData(szAppPath, arrDelta, dtBusinessDate, iTerminal, iSession) Then
                                                objRet.m_szError = cUsrTxt.Txt("Cannot Write Sales Data")
                                                cLog.Log(szAppPath, eLogType, "WritePendingSales " & TransactionGUID & " " & objRet.m_szError,
                                                         If(bAlertOnError, cLog.SeverityLevel.MsgBox, cLog.SeverityLevel.Information))
                                            End If
                                        Finally
                                            cReportTotals.ProcessEnded()
                                        End Try
                                    End Sub
            cReportTotals.ProcessStarted()
            If bOnThread Then Threading.Tasks.Task.Run(fnWrite) Else fnWrite()
        End If
        m_colSalesWritten = colNow
        m_colLinesWritten = LinesCountedNow()
        cLog.Log(szAppPath, eLogType, "WritePendingSales " & TransactionGUID & " transaction " & lTransactionNo & ": " & arrDelta.Count & " rows, " & objRet.m_arrItemsWritten.Count & " lines")
        Return objRet
    End Function
    ' The items the sale has sold for an interval go to the interval drinks report (by interval, PLU and
    ' modifier) of the terminal it was made on; False, logged, when the report's rows cannot be written.
    Public Function RecordIntervalDrinksTotals(ByVal objCurrentClerk As cClerkRec, ByVal szAppPath As String) As Boolean
        If TrainingTrack OrElse IsEngineerOrWastage Then Return True
        Dim objReport As New cReportTotals
        For Each objLine As cTransItem In AllLines().Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso o.IntervalNumber > 0 AndAlso Not o.ErrorCorrected)
            Dim iSign As Integer = If(objLine.Refunded, -1, 1)
            Dim szError As String = objReport.UpdateQtyVal(cReportTotals.eNumReports.IntervalDrinks, EcrCreatedSale, objLine.IntervalNumber, objLine.Offset, objLine.ModifierNo,
                                                           iSign * objLine.Quantity, iSign * objLine.TotalValue, 0, 0).m_szError
            If szError.Length > 0 Then
                cLog.Log(szAppPath, cLog.eLogType.ePosLink, "RecordIntervalDrinksTotals " & TransactionGUID & " " & szError)
                Return False
            End If
        Next
        Return True
    End Function

    ' The bill is finished: its covers settled (one when none were given, none on a sale of no
    ' value when asked), its number and time set, its sales written and the bill (with the sale,
    ' when no other bill is open) cashed off; sent on to StockNet when asked.
    Public Function EndTransaction(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                   ByVal objRearForm As CustomControl.frmRearScreen, ByVal dtBusinessDate As Date, ByVal objRearDisplay As cRearDisplay,
                                   ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTV As cCCTVDevice, ByVal bSendTransToStockNet As Boolean, ByVal szAppPath As String,
                                   ByVal bDefaultCoversTo1IfNotSpecified As Boolean, ByVal bSplitTrans As Boolean, ByVal lCurrentTransNo As Long, ByVal bSendTransactions As Boolean,
                                   ByVal lClerkManagerOverride As Long, ByVal bUnattended As Boolean, ByVal bRemoveCoversOnZeroValTrans As Boolean,
                                   ByVal bSalesByTransaction As Boolean, ByVal iSessionNo As Integer, ByVal eFromSource As cTransItem.eAddSource) As cEndTransactionResult
        Dim objRet As New cEndTransactionResult With {.m_szError = String.Empty}
        If bDefaultCoversTo1IfNotSpecified AndAlso m_iCovers < 1 Then m_iCovers = 1
        If bRemoveCoversOnZeroValTrans AndAlso SaleTotal(False) = 0 Then m_iCovers = 0
        If lCurrentTransNo > 0 Then TransNo = lCurrentTransNo
        Dim objWrite As cWritePendingSalesResult = WritePendingSales(szAppPath, objThisEcr, dtBusinessDate, True, Not bUnattended, 0, lCurrentTransNo, objClerk,
                                                                     bSalesByTransaction, True, Nothing, String.Empty, iSessionNo, False)
        If objWrite.AnyError Then
            objRet.m_bError = True
            objRet.m_szError = objWrite.m_szError
            Return objRet
        End If
        DateCashedOffSale = Date.Now
        If objClerk IsNot Nothing Then LastStoredClerk = objClerk.ClerkID
        If Not bSplitTrans OrElse OpenTransactionCount < 2 Then SaleCashedOff = True
        Transaction.CashedOff = True
        If bSendTransToStockNet OrElse bSendTransactions Then
            CreateSendTransaction(szAppPath, objThisEcr, lCurrentTransNo, False, ".TXT", String.Empty, False, True, iSessionNo, eFromSource)
        End If
        If objJournal IsNot Nothing Then objJournal.SubTotal = 0
        cLog.Log(szAppPath, cLog.eLogType.ePosLink, "EndTransaction " & TransactionGUID & " no " & TransNo & " override " & lClerkManagerOverride)
        Return objRet
    End Function
    ' The sale goes to TransactionsToSend for the sales posting service: a bill (.BIL) or a
    ' transaction (the extension given), named by business date, terminal and session, holding the
    ' location, number, source and the sale itself (compressed when asked). A sale with no items is
    ' sent only when asked (a clock on or off). A bill sent is noted in TrackFileSent.
    Public Function CreateSendTransaction(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal lTransNo As Long, ByVal bBill As Boolean,
                                          ByVal szExtension As String, ByVal szLocationCode As String, ByVal bCompressed As Boolean, ByVal bSendWithoutItems As Boolean,
                                          ByVal iSessionNo As Integer, ByVal eSource As cTransItem.eAddSource) As Boolean
        If Not bSendWithoutItems AndAlso Not ItemLines(False).Any Then Return False
        Dim objSend As New Newtonsoft.Json.Linq.JObject From {{"LocationCode", szLocationCode}, {"TransNo", If(lTransNo > 0, lTransNo, TransNo)},
                                                              {"Source", eSource.ToString}, {"Bill", bBill},
                                                              {"Transaction", Newtonsoft.Json.Linq.JObject.Parse(ToJson())}}
        Dim arrBytes() As Byte = Text.Encoding.UTF8.GetBytes(objSend.ToString(Newtonsoft.Json.Formatting.None))
        If bCompressed Then
            Using objOut As New IO.MemoryStream
                Using objZip As New IO.Compression.GZipStream(objOut, IO.Compression.CompressionMode.Compress)
                    objZip.Write(arrBytes, 0, arrBytes.Length)
                End Using
                arrBytes = objOut.ToArray
            End Using
        End If
        Dim iEcrNo As Integer = If(objThisEcr Is Nothing, 0, objThisEcr.EcrNo)
        Dim dtBusinessDate As Date = If(objThisEcr Is Nothing, Date.Today, objThisEcr.BusinessDate)
        Dim szName As String = szAppPath & "TransactionsToSend\" & dtBusinessDate.ToString("yyyyMMdd") & iEcrNo.ToString("000") & iSessionNo.ToString("000") & "-" & TransactionGUID
        Dim szExt As String = If(bBill, ".BIL", If(szExtension.StartsWith("."), szExtension, "." & szExtension))
        Try
            IO.Directory.CreateDirectory(szAppPath & "TransactionsToSend")
            IO.File.WriteAllBytes(szName & ".{D}", arrBytes)
            If IO.File.Exists(szName & szExt) Then IO.File.Delete(szName & szExt)
            IO.File.Move(szName & ".{D}", szName & szExt)
            If bBill Then TrackFileSent = IO.Path.GetFileName(szName & szExt)
            Return True
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.PosLink_Error, "CreateSendTransaction " & TransactionGUID & " " & ex.Message)
            Return False
        End Try
    End Function
#End Region

End Class
