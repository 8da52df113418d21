' Converts the rows shown in a report viewer into print-document lines for till and kitchen
' printers. It also picks the logical printer for a KP/KV record type and builds the framed header
' block at the top of a kitchen print. CreatePrintDoc goes through the viewer's heading rows and
' then its detail rows. For each detail row it picks a line builder from the row's printer line
' type, appends the result to the shared cPrintDocument and keeps a running count. GetKpKvMapping
' is a lookup that falls back to the terminal's receipt printer. PrintKPHeader appends each
' transaction detail only when it is present, tags every line as a header line, and wraps the
' block in dashes lines: the first section that prints opens the block and the end of the method
' closes it.
Imports EposDatabase.cPrinterTextHead
Imports EposDatabase.cPrinterTextDet

Imports EposDatabase.cKPKVOptions.ePrinterRecType

Partial Public Class cPrinting


#Region " Reporting "

    ''' <summary>
    ''' Builds the printed form of a report viewer's contents into objPrintDoc and returns the
    ''' number of lines it counted. It returns 0 and adds nothing when either the viewer or the
    ''' document is Nothing. The count covers heading lines and body lines appended through the
    ''' shared add at the end of the row loop. It does not cover report-head text lines, blank
    ''' lines, or dashes lines added directly inside a case, so a ReportTotals row adds three lines
    ''' but adds one to the count. objClerk is only passed on to the report-head text lines.
    ''' </summary>
    Public Shared Function CreatePrintDoc(ByRef objPrintDoc As cPrintDocument, ByRef objReportViewer As CustomControl.ReportView, ByRef objClerk As EposDatabase.cClerkRec) As Long
        ' Add all the header lines to a print doc object used to print both TILL and KITCHEN formatted reports.
        Dim lLinesPrinted As Long = 0
        If Not objReportViewer Is Nothing AndAlso Not objPrintDoc Is Nothing Then

            ' Reused for every line built below. Each case either leaves it Nothing or leaves it
            ' holding the last line it built, which the shared add after the Select then appends.
            Dim objPrintDocLine As cPrintDocLine = Nothing
            ' AddPrinterTextLines may move the printer so add a new line first
            If AddPrinterTextLines(objPrintDoc, eNumTextType.eReportHead, False, 0, objClerk, String.Empty, String.Empty, Nothing, String.Empty, Nothing) > 0 Then
                ' Separates the configured report-head text from the headings. It is skipped when
                ' AddPrinterTextLines reports zero lines, so a report with no head text starts
                ' directly with its headings.
                objPrintDoc.AddBlankLine()
            End If
            ' Line metadata for the current detail row. When it is Nothing the row keeps the
            ' default currency and no line is built for it.
            Dim Lineinfo As CustomControl.ReportViewLine
            ' 1-based row index shared by the heading loop and the detail loop.
            Dim A As Integer
            Dim objHeadColData() As CustomControl.ReportViewColData
            Dim objColData() As CustomControl.ReportViewColData
            ' Alignment and bold state are worked out from the first column of each row, but only
            ' the Totals case uses them.
            Dim iAlignment As cPrintDocLine.enumJustify
            Dim bBold As Boolean
            ' Print the report Headings
            For A = 1 To objReportViewer.HeadingLines
                ' Heading rows are fetched by 1-based index up to HeadingLines. Only the first
                ' column of each heading is printed, and a heading whose array or first column is
                ' Nothing is skipped and not counted.
                objHeadColData = objReportViewer.GetHeadings(A)
                If Not objHeadColData Is Nothing Then
                    If Not objHeadColData(0) Is Nothing Then
                        objPrintDocLine = New cPrintDocLine
                        objPrintDocLine.AddReportHeading(objHeadColData(0).Text)
                        objPrintDoc.AddLine = objPrintDocLine
                        ' Only headings have been counted at this point, which the blank-line test
                        ' after the loop relies on.
                        lLinesPrinted += 1
                    End If
                End If
            Next A
            ' The count started at zero and so far holds only headings, so the separating blank
            ' line appears only when at least one heading was printed.
            If lLinesPrinted > 0 Then objPrintDoc.AddBlankLine()

            ' Print the report Body
            Dim Currency As EposDatabase.cGlobalSettings.cCurrencySettings
            ' Currency settings are read once per call. sCurrency holds the symbol for the current
            ' row, and sDefaultCurrency keeps the configured symbol so it can be restored.
            Currency = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings)
            Dim sCurrency As String = Currency.CurrencySymbol
            ' This is the default currency symbol
            Dim sDefaultCurrency As String = Currency.CurrencySymbol
            ' Cycle through all the lines in the report body
            For A = 1 To objReportViewer.DetailLines
                ' A row whose column array is Nothing or empty produces nothing and is not
                ' counted.
                objColData = objReportViewer.GetDetails(A)
                If Not objColData Is Nothing AndAlso objColData.Length >= 1 Then
                    ' Check that all values in the array are not set to nothing
                    Dim iZ As Integer
                    ' Empty ReportViewColData objects replace any Nothing entries in objColData.
                    ' This lets the cases below read Text, CollInfo and the numeric values at any
                    ' index inside the array without checking for Nothing first.
                    For iZ = 0 To objColData.Length - 1
                        If objColData(iZ) Is Nothing Then objColData(iZ) = New CustomControl.ReportViewColData
                    Next
                    ' The symbol is chosen again for every row. A non-empty override on the row's
                    ' line info wins; otherwise the default is put back. So a row overriding the
                    ' symbol, followed by a row without one, prints the override once and then the
                    ' configured symbol again.
                    Lineinfo = objReportViewer.GetLineType(A)
                    If Not Lineinfo Is Nothing Then
                        If Lineinfo.OverrideCurrencySymbol.Length > 0 Then
                            sCurrency = Lineinfo.OverrideCurrencySymbol
                        Else
                            sCurrency = sDefaultCurrency
                        End If
                    Else
                        sCurrency = sDefaultCurrency
                    End If
                    ' Check to see what style this line is
                    iAlignment = cPrintDocLine.enumJustify.eLeft
                    ' Maps the first column's StringAlignment: Center gives centre, Far gives
                    ' right, and Near or a missing CollInfo gives left.
                    If Not objColData(0).CollInfo Is Nothing Then
                    Select Case objColData(0).CollInfo.StringAlignment
                        Case StringAlignment.Center
                            iAlignment = cPrintDocLine.enumJustify.eCentre
                        Case StringAlignment.Far
                            iAlignment = cPrintDocLine.enumJustify.eRight
                        Case Else
                            iAlignment = cPrintDocLine.enumJustify.eLeft
                    End Select
                    End If
                    If Not objColData(0).CollInfo Is Nothing Then
                        ' The test is an exact match on Font.Style. A style that combines Bold
                        ' with another flag, such as Italic, therefore gives False here.
                        If objColData(0).CollInfo.Font.Style = FontStyle.Bold Then
                            bBold = True
                        Else
                            bBold = False
                        End If
                    Else
                        bBold = False
                    End If
                    ' Reset before the Select so that rows which build nothing do not append the
                    ' previous row's line object again at the shared add below. These rows are
                    ' Normal, Blank, a type with no matching case, or a row with Nothing line
                    ' info.
                    objPrintDocLine = Nothing
                    If Not Lineinfo Is Nothing Then
                        Select Case Lineinfo.PrinterLineType
                            ' Normal rows are screen-only and add nothing to the printed document
                            ' or to the count.
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.Normal
                                'Do not add anything for till print
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.Clerk
                                objPrintDocLine = New cPrintDocLine
                                ' Clerk rows read the first three column texts in order.
                                objPrintDocLine.AddTAClerkDescJobCode(objColData(0).Text, objColData(1).Text, objColData(2).Text, True)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.TADetail
                                Dim bBoldFields As Boolean
                                Try
                                    ' The Try covers a missing second column; in that case the
                                    ' fields fall back to not bold.
                                    bBoldFields = objColData(1).CollInfo.FontBold
                                Catch
                                    bBoldFields = False
                                End Try

                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddTADetailsLine(objColData(1).Text, objColData(2).Text, objColData(3).Text, bBoldFields)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.Blank
                                ' Added directly rather than through objPrintDocLine, so blank
                                ' rows are not counted.
                                objPrintDoc.AddBlankLine()
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportSubTitle
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddReportSubTitle(objColData(0).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportDescriptionThenValue
                                objPrintDocLine = New cPrintDocLine
                                ' The bold flags of the first two columns are read separately, so
                                ' the description and the value can print in different weights.
                                objPrintDocLine.AddReportDescriptionThenValue(objColData(0).Text, objColData(1).Text, objColData(0).CollInfo.FontBold, objColData(1).CollInfo.FontBold)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportTotals
                                objPrintDocLine = New cPrintDocLine
                                ' ReportTotals emits dashes, then totals, then dashes. The first
                                ' two lines are appended here directly, while the closing dashes
                                ' line is left in objPrintDocLine for the shared add, so the group
                                ' counts as one line.
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                objPrintDoc.AddLine = objPrintDocLine
                                objPrintDocLine = New cPrintDocLine
                                ' Column 0 gives the label text and columns 1 to 3 are read as
                                ' numbers through DoubleValue. The final True is the only argument
                                ' that differs from the ReadyBlockTotals call below, which passes
                                ' False and has no dashes around it.
                                objPrintDocLine.AddCashDecTotalsLine(sCurrency, objColData(0).Text, objColData(1).DoubleValue, objColData(2).DoubleValue, objColData(3).DoubleValue, True)
                                objPrintDoc.AddLine = objPrintDocLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                ' cash decs with totals for a ready block
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReadyBlockTotals
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddCashDecTotalsLine(sCurrency, objColData(0).Text, objColData(1).DoubleValue, objColData(2).DoubleValue, objColData(3).DoubleValue, False)

                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.CashDecHeadings
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddCashDecHeadingsLine(objColData(0).Text, objColData(1).Text, objColData(2).Text, objColData(3).Text)

                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.Totals
                                ' A row whose line type is DashesLine prints a dashes line. Any
                                ' other row prints the first column's text with the alignment and
                                ' bold state worked out above.
                                If Lineinfo.LineType = CustomControl.ReportViewLine.enumLineTypes.DashesLine Then
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                Else
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddLine(objColData(0).Text, iAlignment, False, False, bBold)
                                End If
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.RVItem
                                objPrintDocLine = New cPrintDocLine
                                ' The two omitted optional arguments take AddItem's defaults.
                                ' Columns 0 and 2 are read as numbers and column 1 as text.
                                objPrintDocLine.AddItem(sCurrency, objColData(0).DoubleValue, objColData(1).Text, objColData(2).DoubleValue, , , True, True)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.InvDateTransNoLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDateTransNo(objColData(0).Text, objColData(1).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetail1Line
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddOpenTracksDetailLine1(sCurrency, objColData(0).Text, objColData(1).Text, objColData(2).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.CentralRetLine
                                objPrintDocLine = New cPrintDocLine
                                ' The whole column array is handed over, so the line builder
                                ' decides how many columns it reads.
                                objPrintDocLine.AddAutoCalcLine(sCurrency, objColData)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ServiceEFTPOSDataLine1
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddServiceEFTDataLine1(sCurrency, objColData(0).Text, objColData(1).Text, objColData(2).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ServiceEFTPOSDataLine2
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddServiceEFTDataLine2(sCurrency, objColData(0).Text, objColData(1).Text, objColData(2).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ServiceEFTPOSDataLine3
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddServiceEFTDataLine3(sCurrency, objColData(0).Text, objColData(1).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ClosedTables1Line
                                objPrintDocLine = New cPrintDocLine
                                ' Closed-table rows come in two shapes. The one-column form passes
                                ' an empty second text and True; the two-column form passes both
                                ' texts and False.
                                objPrintDocLine.AddClosedTablesLine(objColData(0).Text, String.Empty, True)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ClosedTables2Line
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddClosedTablesLine(objColData(0).Text, objColData(1).Text, False)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetail2Line
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddOpenTracksDetailLine2(objColData(0).Text, objColData(1).Text, objColData(2).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetail3Line
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddOpenTracksDetailLine3(objColData(0).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetail4Line
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddOpenTracksDetailLine4(objColData(0).Text, objColData(1).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.MainHeadingLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddReportHeading(objColData(0).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportTitleTime
                                objPrintDocLine = New cPrintDocLine
                                ' Column 0 is read as a whole number through LongValue and column
                                ' 1 as text.
                                objPrintDocLine.AddReportOffsetTitle(objColData(0).LongValue, objColData(1).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportTitleDateTime
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddReport2TitleLine(objColData(0).Text, objColData(1).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetailQty_2Val
                                ' Uses the same dashes-or-content rule as Totals, but content rows
                                ' read four column texts.
                                If Lineinfo.LineType = CustomControl.ReportViewLine.enumLineTypes.DashesLine Then
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                Else
                                    objPrintDocLine = New cPrintDocLine
                                    objPrintDocLine.AddeStdReportDetailQty_2Val(objColData(0).Text, objColData(1).Text, objColData(2).Text, objColData(3).Text)
                                End If
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportFooter
                                objPrintDocLine = New cPrintDocLine
                                ' Footer rows follow the same dashes, content, dashes pattern as
                                ' ReportTotals. Only the closing dashes line goes through the
                                ' shared add and is counted.
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                objPrintDoc.AddLine = objPrintDocLine
                                ' An upper bound of 2 gives three slots. Reading a column index
                                ' past the end of objColData throws, and the Catch leaves that
                                ' slot empty. For example, a two-column row passes its two texts
                                ' and an empty third value.
                                Dim sFooterLines(2) As String
                                For iFooterLine As Integer = 0 To sFooterLines.Length - 1
                                    Try
                                        sFooterLines(iFooterLine) = objColData(iFooterLine).Text
                                    Catch ex As Exception
                                        sFooterLines(iFooterLine) = String.Empty
                                    End Try
                                Next
                                objPrintDocLine = New cPrintDocLine
                                ' This footer variant passes the currency symbol; the QtyOnRight
                                ' variant below takes the three texts on their own.
                                objPrintDocLine.AddStdReportFooter(sCurrency, sFooterLines(0), sFooterLines(1), sFooterLines(2))
                                objPrintDoc.AddLine = objPrintDocLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportFooterQtyOnRight
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                                objPrintDoc.AddLine = objPrintDocLine
                                Dim sFooterLines(2) As String
                                For iFooterLine As Integer = 0 To sFooterLines.Length - 1
                                    Try
                                        sFooterLines(iFooterLine) = objColData(iFooterLine).Text
                                    Catch ex As Exception
                                        sFooterLines(iFooterLine) = String.Empty
                                    End Try
                                Next
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddStdReportFooterQtyOnRight(sFooterLines(0), sFooterLines(1), sFooterLines(2))
                                objPrintDoc.AddLine = objPrintDocLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportHeader
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddStdReportHeader(objColData(0).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetail4Col
                                objPrintDocLine = New cPrintDocLine
                                Dim sCol1 As String = String.Empty
                                Dim sCol2 As String = String.Empty
                                Dim sCol3 As String = String.Empty
                                Dim sCol4 As String = String.Empty
                                ' Texts are copied for row lengths 1 to 4, and any column without
                                ' a text stays an empty string. For example, a two-column row
                                ' passes its two texts and two empties to the four-column builder.
                                If objColData.Length = 1 Then sCol1 = objColData(0).Text
                                If objColData.Length = 2 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                End If
                                If objColData.Length = 3 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                    sCol3 = objColData(2).Text
                                End If
                                If objColData.Length = 4 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                    sCol3 = objColData(2).Text
                                    sCol4 = objColData(3).Text
                                End If
                                objPrintDocLine.AddStdReportDetail4Col(sCurrency, sCol1, sCol2, sCol3, sCol4)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetail3Col
                                objPrintDocLine = New cPrintDocLine
                                Dim sCol1 As String = String.Empty
                                Dim sCol2 As String = String.Empty
                                Dim sCol3 As String = String.Empty
                                If objColData.Length = 1 Then sCol1 = objColData(0).Text
                                If objColData.Length = 2 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                End If
                                ' With three or more columns, the first three texts are taken and
                                ' any further columns are left out.
                                If objColData.Length >= 3 Then
                                    If Not objColData(0) Is Nothing Then
                                        sCol1 = objColData(0).Text
                                    Else
                                        sCol1 = String.Empty
                                    End If
                                    If Not objColData(1) Is Nothing Then
                                        sCol2 = objColData(1).Text
                                    Else
                                        sCol2 = String.Empty
                                    End If
                                    If Not objColData(2) Is Nothing Then
                                        sCol3 = objColData(2).Text
                                    Else
                                        sCol3 = String.Empty
                                    End If
                                End If
                                objPrintDocLine.AddStdReportDetail(sCurrency, sCol1, sCol2, sCol3)
                            ' Uses the same column handling as the three-column detail, but the
                            ' builder receives no currency symbol.
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportDetailQtyOnRight
                                objPrintDocLine = New cPrintDocLine
                                Dim sCol1 As String = String.Empty
                                Dim sCol2 As String = String.Empty
                                Dim sCol3 As String = String.Empty
                                If objColData.Length = 1 Then sCol1 = objColData(0).Text
                                If objColData.Length = 2 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                End If
                                If objColData.Length >= 3 Then
                                    If Not objColData(0) Is Nothing Then
                                        sCol1 = objColData(0).Text
                                    Else
                                        sCol1 = String.Empty
                                    End If
                                    If Not objColData(1) Is Nothing Then
                                        sCol2 = objColData(1).Text
                                    Else
                                        sCol2 = String.Empty
                                    End If
                                    If Not objColData(2) Is Nothing Then
                                        sCol3 = objColData(2).Text
                                    Else
                                        sCol3 = String.Empty
                                    End If
                                End If
                                objPrintDocLine.AddStdReportDetailQtyOnRight(sCol1, sCol2, sCol3)


                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.TextJournalDetailLine
                                objPrintDocLine = New cPrintDocLine
                                Dim sCol1 As String = String.Empty
                                Dim sCol2 As String = String.Empty
                                Dim sCol3 As String = String.Empty
                                ' Each column is taken when present. Because the tests use >=,
                                ' rows wider than three columns still print their first three
                                ' texts, and shorter rows pad with empty strings.
                                If objColData.Length >= 1 Then sCol1 = objColData(0).Text
                                If objColData.Length >= 2 Then sCol2 = objColData(1).Text
                                If objColData.Length >= 3 Then sCol3 = objColData(2).Text
                                objPrintDocLine.AddTextJournalReportDetail(sCurrency, sCol1, sCol2, sCol3)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.RawDataLine
                                objPrintDocLine = New cPrintDocLine
                                objPrintDocLine.AddRawDataLine(objColData(0).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.StdReportTotals
                                objPrintDocLine = New cPrintDocLine
                                ' Reads the first three column texts and prints them with the
                                ' row's currency symbol.
                                objPrintDocLine.AddReportTitle_TwoValues(sCurrency, objColData(0).Text, objColData(1).Text, objColData(2).Text)
                            Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportTitleDate
                                objPrintDocLine = New cPrintDocLine
                                Dim sCol1 As String = String.Empty
                                Dim sCol2 As String = String.Empty
                                ' One-column and two-column rows fill the fixed two-column line; a
                                ' missing second column stays an empty string.
                                If objColData.Length = 1 Then sCol1 = objColData(0).Text
                                If objColData.Length = 2 Then
                                    sCol1 = objColData(0).Text
                                    sCol2 = objColData(1).Text
                                End If
                                objPrintDocLine.AddFixed162Col(sCol1, sCol2)
                        End Select
                    End If
                    ' The shared append. A row adds to the count only when its case left a line in
                    ' objPrintDocLine.
                    If Not objPrintDocLine Is Nothing Then
                        objPrintDoc.AddLine = objPrintDocLine
                        lLinesPrinted += 1
                    End If
                End If
            Next A

        End If
        ' The total counts heading lines plus counted body lines, as described above.
        Return lLinesPrinted
    End Function

#End Region

#Region " KP/KV Layout settings"


    ''' <summary>
    ''' Returns the logical printer for a record type and printer number, taken from the KP/KV
    ''' options mapping. A mapping of -1 falls back to the terminal's receipt printer when
    ''' objThisEcr is given, and to 0 otherwise. For example, -1 with a receipt printer of 3 returns
    ''' 3, while a mapping of 2 returns 2 whatever the terminal is set to. Every other value is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function GetKpKvMapping(ByVal eRecType As EposDatabase.cKPKVOptions.ePrinterRecType _
                                          , ByVal iKPNo As Integer _
                                          , ByVal rstKpKvOptions As EposDatabase.cKPKVOptions _
                                          , ByVal objThisEcr As EposDatabase.cECRRec) As Integer

        ' rstKpKvOptions is used straight away, so callers must pass a loaded options object.
        Dim iLogicalPrinter As Integer = rstKpKvOptions.Mapping(eRecType, iKPNo)
        ' Make sure that the KP/KV preferences page is not set to print this to no one
        If iLogicalPrinter = -1 Then
            ' The default receipt printer is set depending on the layout settings
            If Not objThisEcr Is Nothing Then
                iLogicalPrinter = objThisEcr.ReceiptPrinter
            Else
                iLogicalPrinter = 0
            End If
        End If
        Return iLogicalPrinter
    End Function

#End Region

#Region " Print Kitchen Lines "

    ''' <summary>
    ''' Appends transaction details to the top of a kitchen print as header-tagged lines, testing
    ''' the sections in a fixed order and adding each only when its data is present. A centred
    ''' dashes line goes before the first section added, and one closing dashes line follows when
    ''' any section was added, so the block is either framed or absent. For example, a table-track
    ''' transaction with 4 covers and nothing else gives dashes, the table line, the covers line,
    ''' then dashes.
    ''' </summary>
    Private Shared Sub PrintKPHeader(ByRef objTransaction As EposDatabase.cTransaction _
                                     , ByRef objPrintDoc As cPrintDocument _
                                     , ByVal lInterVal As Long _
                                     , ByVal szCurrentIntervalTest As String _
                                     , ByVal bPrintIntervalsOnly As Boolean _
                                     , ByVal lIntervalBillNo As Long _
                                     , ByVal szWebOrderTextDescription As String _
                                     , ByVal objSeatingAreaRec As EposDatabase.cSeatingAreasRec _
                                     , ByRef objKPOptionsRec As EposDatabase.cKPKVOptions.cKPKVOptionsRec)

        ' This function will add all the lines to the Top of the Kitchen Print
        ' It should all be included in the header, and in the one dashed Line
        Dim bFirst As Boolean = True
        ' A new cPrintDocLine is created for every line appended, and each one has KPLineType set
        ' to eHeader before it is added.
        Dim objPrintDocLine As cPrintDocLine

        ' Add Table Information
        If objTransaction.TrackType = EposDatabase.cTransaction.eTrackType.eTableTrack Then
            ' Print Dashes to start with
            If bFirst = True Then
                ' This opening-dashes step is repeated before every section. bFirst lets only the
                ' first section that actually prints write it.
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If
            ' The table text starts as the offset number as a string. When table descriptions are
            ' enabled and the cached table plan entry for that offset has a non-empty description,
            ' that description replaces it. For example, offset 12 with a description prints the
            ' description, while an entry with no description leaves "12".
            Dim szTableDescription As String = CStr(objTransaction.Offset)
            If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eUseTableDescriptions) Then
                Dim objTableDetRec As EposDatabase.cTablePlanDetRec = New EposDatabase.cTablePlanDet().FindCache(objTransaction.Offset)
                If Not objTableDetRec Is Nothing AndAlso objTableDetRec.Description.Length > 0 Then
                    szTableDescription = objTableDetRec.Description
                End If
            End If
            objPrintDocLine = New cPrintDocLine()
            ' The raw offset and the numeric-only-tables flag are passed alongside the description
            ' text.
            objPrintDocLine.AddTableLine(EposDatabase.cUsrTxt.Txt("Table") & ":", szTableDescription _
            , objTransaction.Offset, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eOnlyNumericTables), True, True)

            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Add the Trackno info
        If objTransaction.TrackNumber > 0 Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If
            objPrintDocLine = New cPrintDocLine()
            ' The label for the track line comes from the global options' track-number
            ' description. The other labels come from cUsrTxt.
            objPrintDocLine.AddTrackNumberLine(EposDatabase.cGlobalOptions.GetOption.TrackNumberDescription & ":" _
              , objTransaction.TrackNumber, False, True, True)

            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Add tab information
        If objTransaction.TrackType = EposDatabase.cTransaction.eTrackType.eWebTrack AndAlso objTransaction.WebOrderNo <> objTransaction.Offset Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            ' The tab line appears only for web tracks whose web order number differs from the
            ' offset, and it shows the offset.
            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddTabLine(EposDatabase.cUsrTxt.Txt("Tab") & ":", objTransaction.Offset, False, True, True)

            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Add Interval information
        If lInterVal > 0 Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            ' The interval description is passed as given. When bPrintIntervalsOnly is set, a
            ' second "Customer Copy" line follows, but only inside this section, so lInterVal must
            ' also be above zero.
            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddIntervalDescriptionLine(szCurrentIntervalTest, False)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine

            If bPrintIntervalsOnly Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddIntervalDescriptionLine(EposDatabase.cUsrTxt.Txt("*** Customer Copy ***"), False)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
            End If
        End If

        ' Add Interval Bill Information
        If lIntervalBillNo > 0 Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            objPrintDocLine = New cPrintDocLine()
            ' The order number is joined onto the translated label, giving one text such as "Order
            ' No:7" for bill number 7.
            objPrintDocLine.AddIntervalBillLine(EposDatabase.cUsrTxt.Txt("Order No") & ":" & lIntervalBillNo, False)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' We need to have a particular KP/KV Parameter set to skip the standard covers line
        Dim bShowStandardCovers As Boolean = True
        If Not objKPOptionsRec Is Nothing Then
            ' The eBannerCovers flag on the KP/KV record turns off the standard covers line; with
            ' no options record the line is allowed.
            If objKPOptionsRec.GetFlag(EposDatabase.cKPKVOptions.cKPKVOptionsRec.eFlags1.eBannerCovers) Then bShowStandardCovers = False
        End If
        ' Add Covers information
        If bShowStandardCovers Then
            ' A covers count of zero skips this section.
            If objTransaction.Covers(True) > 0 Then
                ' Print Dashes to start with
                If bFirst = True Then
                    objPrintDocLine = New cPrintDocLine()
                    objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                    objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                    objPrintDoc.AddLine = objPrintDocLine
                    bFirst = False
                End If

                objPrintDocLine = New cPrintDocLine()
                ' The disable-covers-line flag is handed to the builder rather than tested here.
                ' So with covers present, this section still writes the opening dashes when it is
                ' the first section.
                objPrintDocLine.AddCoversLine(EposDatabase.cUsrTxt.Txt("Covers") & ":", objTransaction.Covers(True) _
                  , EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eDisableCoversLine))
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
            End If
        End If


        ' Add the Seating area for the transaction
        If Not objSeatingAreaRec Is Nothing AndAlso objSeatingAreaRec.DontPrintOnKP = False Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            objPrintDocLine = New cPrintDocLine()
            ' Seating areas marked DontPrintOnKP are skipped. Otherwise the description, red print
            ' and double-height settings come from the area record.
            objPrintDocLine.AddSeatAreaLine(objSeatingAreaRec.Description _
                                            , objSeatingAreaRec.PrintRed _
                                            , objSeatingAreaRec.PrintDBLHeight)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Print the first webtrack line if required
        PrintWebOrderHeader(objTransaction _
                            , objPrintDoc _
                            , bFirst _
                            , szWebOrderTextDescription _
                            , ePrintType.eBill)

        ' And finally enter the Name for the transaction
        If objTransaction.TrackName.Length > 0 AndAlso objTransaction.WebOrderName <> objTransaction.TrackName Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            ' The track name prints only when it is non-empty and differs from the web order name.
            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddTrackNameLine(objTransaction.TrackName)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Add the bill no if required
        If objTransaction.BillNo > 0 And EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrintBillNoAtKP) Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            objPrintDocLine = New cPrintDocLine
            ' Needs a positive BillNo and the print-bill-at-KP flag. The print-zero-qty-lines flag
            ' is passed as the third argument.
            objPrintDocLine.AddBillNoLine(EposDatabase.cUsrTxt.Txt("Bill") & ":", objTransaction.BillNo, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrintZeroQtyLines))
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' Add Delivery location
        If objPrintDoc.DeliveryLocation.Length > 0 Then
            ' Print Dashes to start with
            If bFirst = True Then
                objPrintDocLine = New cPrintDocLine()
                objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
                objPrintDoc.AddLine = objPrintDocLine
                bFirst = False
            End If

            objPrintDocLine = New cPrintDocLine
            ' The location comes from the print document rather than the transaction. The "Deliver
            ' to: " prefix is literal text and is not passed through cUsrTxt.
            objPrintDocLine.AddSeatDeliveryLocationLine("Deliver to: " & objPrintDoc.DeliveryLocation, False, False)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

        ' bFirst is False once any section here has written the opening dashes, so the closing
        ' dashes line only ever closes an open block. A transaction with nothing to show gets no
        ' header lines at all.
        If bFirst = False Then
            objPrintDocLine = New cPrintDocLine()
            objPrintDocLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
            objPrintDocLine.KPLineType = cPrintDocLine.eKPLineType.eHeader
            objPrintDoc.AddLine = objPrintDocLine
        End If

    End Sub

#End Region

End Class
