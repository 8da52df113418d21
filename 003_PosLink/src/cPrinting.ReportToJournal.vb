' Turns the rows of an on-screen report view into journal text and saves them as one report entry
' in the journal. The output starts with the report body text lines set up in the printer text
' records, then a blank line, then the report's heading lines, another blank line, and then each
' detail row. Each detail row is laid out according to its printer line type, using a fresh
' cPrintDocLine builder. Every builder's JournalLine result goes into one ArrayList in output
' order. Only after all rows are handled is the whole list passed to the journal file, together
' with the till and clerk records.
Option Explicit On

Imports EposComms.comms
Imports EposDatabase.cItemNumbering

Partial Public Class cPrinting

    ''' <summary>
    ''' Builds the journal lines and stores them. Nothing in this method sends output to a physical
    ''' printer. The clerk is taken ByRef but is only passed on to the journal call at the end.
    ''' </summary>
    Public Shared Sub SaveReportToJournal( _
                               ByVal objReportView As CustomControl.ReportView, _
                               ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                               ByVal objThisEcr As EposDatabase.cECRRec)

        ' Reused builder. Each line gets a new cPrintDocLine, so no formatting carries over from
        ' one line to the next.
        Dim LineObj As cPrintDocLine = Nothing
        Dim iLineCount As Integer
        ' Collects the journal lines in the order they will appear in the entry. The order of the
        ' Add calls below is the order of the saved report.
        Dim alJournalPrintedLines As New ArrayList
        Dim Currency As EposDatabase.cGlobalSettings.cCurrencySettings

        ' Currency settings are read once here, and their symbol is reused for every line that
        ' shows money amounts.
        Currency = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.SET_CURRENCY), EposDatabase.cGlobalSettings.cCurrencySettings)

        Dim PrintText As EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec
        ' Looks up the cached printer text lines for the report body text type. If there is no
        ' cache, or it is empty, the loop below is skipped and the report starts with the blank
        ' line.
        Dim TextDetailCache As EposDatabase.cPrinterTextDetail.cPrinterTextDetCacheRec = New EposDatabase.cPrinterTextDetail().FindCache(EposDatabase.cPrinterTextHead.eNumTextType.cf_ReportText_BodyText)

        Dim bBold As Boolean
        Dim bDblHeight As Boolean
        Dim bDblWidth As Boolean

        ' Passed to every JournalLine call in this method. Nothing in this method changes it.
        Dim JournalLineOrder As Integer = 1

        'Print printer text
        If TextDetailCache IsNot Nothing AndAlso TextDetailCache.GetCache IsNot Nothing Then
            ' Each cache entry is a key/value pair. Only the value, a printer text record, is
            ' used.
            For Each PrintTextCache As DictionaryEntry In TextDetailCache.GetCache()

                PrintText = DirectCast(PrintTextCache.Value, EposDatabase.cPrinterTextDetail.cPrinterTextDetailRec)

                'Sending heading line to JournalPrintedLine.
                If PrintText IsNot Nothing Then
                    ' Alignments other than centre, left or right keep eNone, so the header gets
                    ' no explicit justification.
                    Dim eJustify As cPrintDocLine.enumJustify = cPrintDocLine.enumJustify.eNone
                    Select Case PrintText.m_eJustification
                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.Centre
                            eJustify = cPrintDocLine.enumJustify.eCentre
                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.Left
                            eJustify = cPrintDocLine.enumJustify.eLeft
                        Case EposDatabase.cPrinterTextDetail.ePrintAlign.Right
                            eJustify = cPrintDocLine.enumJustify.eRight
                    End Select

                    LineObj = New cPrintDocLine
                    ' Size and weight come straight from the stored printer text record, not from
                    ' the report view.
                    LineObj.AddHeader(PrintText.m_szText, PrintText.m_bDBLHeight, PrintText.m_bDBLWidth, PrintText.m_bBold, eJustify)
                    alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder)) 'doesn't add extra line feeds
                End If
            Next
        End If

        ' A blank line separates the configured header text from the report's own headings.
        LineObj = New cPrintDocLine
        LineObj.BlankLine()
        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder)) 'doesn't add extra line feeds

        'Now for the report
        Dim aCells() As CustomControl.ReportViewColData

        ' print the heading lines
        For iLineCount = 1 To objReportView.HeadingLines
            ' Heading rows are numbered from 1. A row with no cell array is skipped, and only the
            ' first cell's text is used as the heading.
            aCells = objReportView.GetHeadings(iLineCount)
            If aCells IsNot Nothing Then
                LineObj = New cPrintDocLine
                LineObj.AddReportHeading(aCells(0).Text)
                alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder)) 'doesn't add extra line feeds
            End If
        Next

        ' Print a blank line
        LineObj = New cPrintDocLine
        LineObj.BlankLine()
        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))

        ' now the DETAILS lines
        Dim szCurr As String
        ' Taken once, before the loop, so every money-bearing detail line uses the same symbol.
        szCurr = Currency.CurrencySymbol
        For iLineCount = 1 To objReportView.DetailLines

            ' Detail rows are also numbered from 1 up to DetailLines. A row whose cell array is
            ' Nothing produces no output.
            aCells = objReportView.GetDetails(iLineCount)

            If Not aCells Is Nothing Then

                Dim iCount As Integer
                For iCount = 0 To aCells.Length - 1
                    ' Null cells are replaced with empty cell data so the Text and CollInfo reads
                    ' below work on sparse rows. This does not add cells: reading a position past
                    ' the array's length still raises an error, except in the footer cases, which
                    ' catch it.
                    If aCells(iCount) Is Nothing Then aCells(iCount) = New CustomControl.ReportViewColData
                Next

                Dim LineInfo As CustomControl.ReportViewLine = _
                    objReportView.GetLineType(iLineCount)

                ' The first cell's column alignment decides the justification. Center maps to
                ' centre, Far to right, and everything else, including Near, to left. This value
                ' is only used by the plain text case further down.
                Dim enumJustification As cPrintDocLine.enumJustify
                Select Case aCells(0).CollInfo.StringAlignment
                    Case StringAlignment.Center
                        enumJustification = cPrintDocLine.enumJustify.eCentre
                    Case StringAlignment.Far
                        enumJustification = cPrintDocLine.enumJustify.eRight
                    Case Else
                        enumJustification = cPrintDocLine.enumJustify.eLeft
                End Select

                ' This is an exact comparison. A font that is both bold and italic does not equal
                ' FontStyle.Bold, so bBold ends up False for it.
                If aCells(0).CollInfo.Font.Style = FontStyle.Bold Then
                    bBold = True
                Else
                    bBold = False
                End If

                LineObj = Nothing

                ' What type of line is this
                Select Case LineInfo.PrinterLineType

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.TAClerkDescJobCode    'CF_ReportText_TAClerkDescJobCode
                        LineObj = New cPrintDocLine
                        ' Uses the first three cells. The row must have at least three cells or
                        ' the index read fails.
                        LineObj.AddTAClerkDescJobCode(aCells(0).Text, aCells(1).Text, aCells(2).Text, True)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.Fixed162Col      'cf_ReportText_Fixed162Col
                        LineObj = New cPrintDocLine
                        LineObj.AddFixed162Col(aCells(0).Text, aCells(1).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.TADetailsLine    'CF_ReportText_TADetailsLine
                        Dim bBoldOnOff As Boolean
                        Try
                            ' Boldness comes from the second cell's font. If reading it fails, the
                            ' line is written without bold instead of stopping the report.
                            bBoldOnOff = aCells(1).CollInfo.FontBold
                        Catch ex As Exception
                            bBoldOnOff = False
                        End Try
                        LineObj = New cPrintDocLine
                        ' This layout skips cell 0 and takes cells 1 to 3, so the row needs at
                        ' least four cells.
                        LineObj.AddTADetailsLine(aCells(1).Text, aCells(2).Text, aCells(3).Text, bBoldOnOff)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.blank
                        LineObj = New cPrintDocLine
                        LineObj.BlankLine()

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportSubTitle    'CF_ReportText_ReportSubTitleCentred
                        LineObj = New cPrintDocLine
                        LineObj.AddReportSubTitle(aCells(0).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportDescriptionThenValue   'CF_ReportText_ReportDescriptionThenValue
                        LineObj = New cPrintDocLine
                        ' Each half takes its own bold flag from its own cell, so the description
                        ' and the value can differ in weight.
                        LineObj.AddReportDescriptionThenValue(aCells(0).Text, aCells(1).Text, aCells(0).CollInfo.FontBold, aCells(1).CollInfo.FontBold)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.CashDeclarationTotalsAndDashes    'cf_ReportText_CashDecTotalsLine
                        LineObj = New cPrintDocLine
                        ' Writes three lines: dashes, the totals line, and closing dashes. The
                        ' first two are added here. The closing dashes are left in LineObj and
                        ' added by the shared step after the Select.
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        LineObj = New cPrintDocLine
                        ' CDbl converts the cell text using the current culture. Text that is not
                        ' numeric, such as an empty cell, raises a conversion error. For example,
                        ' "12.50" becomes 12.5 where the decimal separator is a point.
                        LineObj.AddCashDecTotalsLine(szCurr, aCells(0).Text, CDbl(aCells(1).Text), CDbl(aCells(2).Text), CDbl(aCells(3).Text), True)
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        LineObj = New cPrintDocLine
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.CashDeclarationTotalsNoDashes    'cf_ReportText_CashDecTotalsLine
                        LineObj = New cPrintDocLine
                        ' Same totals line as the dashed case but with the final flag False and no
                        ' dash lines around it.
                        LineObj.AddCashDecTotalsLine(szCurr, aCells(0).Text, CDbl(aCells(1).Text), CDbl(aCells(2).Text), CDbl(aCells(3).Text), False)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.CashDeclarationsHead     'cf_ReportText_CashDecHeadingsLine
                        LineObj = New cPrintDocLine
                        LineObj.AddCashDecHeadingsLine(aCells(0).Text, aCells(1).Text, aCells(2).Text, aCells(3).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.normal
                        ' A normal row drawn as a dash line in the view is written as dashes. Any
                        ' other normal row becomes a single text line from the first cell.
                        If LineInfo.LineType = CustomControl.ReportViewLine.enumLineTypes.DashLine Then
                            LineObj = New cPrintDocLine
                            LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                        Else
                            LineObj = New cPrintDocLine
                            ' Justification and bold come from the first cell's column. Double
                            ' height and width are passed as their Boolean defaults because this
                            ' method never sets them.
                            LineObj.AddLine(aCells(0).Text, enumJustification, bDblHeight, bDblWidth, bBold, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        End If

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.NormalItem       'cf_ReportText_NormalItem
                        LineObj = New cPrintDocLine
                        ' The first and third cells supply numbers through DoubleValue, the second
                        ' cell supplies the text, and the last two arguments are fixed at 0 and
                        ' False.
                        LineObj.AddItem(szCurr, aCells(0).DoubleValue, aCells(1).Text, aCells(2).DoubleValue, 0, False)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.DateTransNo     'cf_ReportText_DateAndTransNo
                        LineObj = New cPrintDocLine
                        LineObj.AddDateTransNo(aCells(0).Text, aCells(1).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetailLine1     'CF_ReportText_OpenTracksDetailLine1
                        LineObj = New cPrintDocLine
                        LineObj.AddOpenTracksDetailLine1(szCurr, aCells(0).Text, aCells(1).Text, aCells(2).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.AutoCalcLine     'cf_ReportText_cAutoCalcLine
                        LineObj = New cPrintDocLine
                        ' Passes the whole cell array, so the builder decides how many cells it
                        ' reads.
                        LineObj.AddAutoCalcLine(szCurr, aCells)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ClosedTablesLine     'cf_ReportText_ClosedTablesLine
                        LineObj = New cPrintDocLine
                        ' A closed-tables body line passes only the first cell with an empty
                        ' second field and True. The title variant below passes two cells and
                        ' False.
                        LineObj.AddClosedTablesLine(aCells(0).Text, String.Empty, True)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ClosedTablesTitleLine     'cf_ReportText_ClosedTablesTitleLine
                        LineObj = New cPrintDocLine
                        LineObj.AddClosedTablesLine(aCells(0).Text, aCells(1).Text, False)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetailLine2     'CF_ReportText_OpenTracksDetailLine2
                        LineObj = New cPrintDocLine
                        LineObj.AddOpenTracksDetailLine2(aCells(0).Text, aCells(1).Text, aCells(2).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetailLine3     'CF_ReportText_OpenTracksDetailLine3
                        LineObj = New cPrintDocLine
                        LineObj.AddOpenTracksDetailLine3(aCells(0).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.OpenTracksDetailLine4     'CF_ReportText_OpenTracksDetailLine4
                        LineObj = New cPrintDocLine
                        LineObj.AddOpenTracksDetailLine4(aCells(0).Text, aCells(1).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportHeading     'CF_ReportText_ReportHeading
                        LineObj = New cPrintDocLine
                        LineObj.AddReportHeading(aCells(0).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportOffsetTitle     'CF_ReportText_ReportOffsetTitle
                        LineObj = New cPrintDocLine
                        ' The first cell must hold a whole number. CLng rounds fractional text to
                        ' the nearest even value, so "2.5" becomes 2, and non-numeric text raises
                        ' an error.
                        LineObj.AddReportOffsetTitle(CLng(aCells(0).Text), aCells(1).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.Report2TitleLine      'CF_ReportText_Report2TitleLine
                        LineObj = New cPrintDocLine
                        LineObj.AddReport2TitleLine(aCells(0).Text, aCells(1).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsStdFooter     'cf_ReportText_StdReportFooter
                        LineObj = New cPrintDocLine
                        ' A dashed block like the cash totals case. The opening dashes and the
                        ' footer are added here, and the closing dashes are added after the
                        ' Select.
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        ' In Visual Basic an upper bound of 2 gives three slots. Each slot is
                        ' filled from the matching cell. A missing cell is caught and becomes an
                        ' empty string, so a one-cell row gives one filled field and two blanks.
                        Dim aStrFooters(2) As String
                        Dim a As Integer
                        For a = 0 To aStrFooters.Length - 1
                            Try
                                aStrFooters(a) = aCells(a).Text
                            Catch ex As Exception
                                aStrFooters(a) = String.Empty
                            End Try
                        Next
                        LineObj = New cPrintDocLine
                        ' The standard footer gets the currency symbol. The tidy footer below does
                        ' not, and puts the quantity on the right.
                        LineObj.AddStdReportFooter(szCurr, aStrFooters(0), aStrFooters(1), aStrFooters(2))
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        LineObj = New cPrintDocLine
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsTidyStdFooter     'cf_ReportText_StdReportFooter
                        LineObj = New cPrintDocLine
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        ' The same three-slot fill as the standard footer, with the same fallback
                        ' to empty text for missing cells.
                        Dim aStrFooters(2) As String
                        Dim a As Integer
                        For a = 0 To aStrFooters.Length - 1
                            Try
                                aStrFooters(a) = aCells(a).Text
                            Catch ex As Exception
                                aStrFooters(a) = String.Empty
                            End Try
                        Next
                        LineObj = New cPrintDocLine
                        LineObj.AddStdReportFooterQtyOnRight(aStrFooters(0), aStrFooters(1), aStrFooters(2))
                        alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder))
                        LineObj = New cPrintDocLine
                        LineObj.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsStdHeaderJustifyLeftBold    'cf_ReportText_StdReportHeader
                        LineObj = New cPrintDocLine
                        ' Null cells were already replaced with empty cell data above, so in
                        ' practice this check always takes the first branch.
                        If aCells(0) IsNot Nothing Then
                            LineObj.AddStdReportHeader(aCells(0).Text)
                        Else
                            LineObj.AddStdReportHeader(String.Empty)
                        End If

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsStdDetail4Col    'cf_ReportText_StdReportDetail4Col
                        LineObj = New cPrintDocLine
                        Dim sField1 As String = String.Empty
                        Dim sField2 As String = String.Empty
                        Dim sField3 As String = String.Empty
                        Dim sField4 As String = String.Empty
                        ' Cells beyond the fourth are ignored. Any missing
                        ' field stays empty, so two cells give fields 1 and 2 and leave 3 and 4
                        ' blank.
                        If aCells.Length = 1 Then
                            sField1 = aCells(0).Text
                        End If
                        If aCells.Length = 2 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                        End If
                        If aCells.Length = 3 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                            sField3 = aCells(2).Text
                        End If
                        If aCells.Length >= 4 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                            sField3 = aCells(2).Text
                            sField4 = aCells(3).Text
                        End If
                        LineObj.AddStdReportDetail4Col(szCurr, sField1, sField2, sField3, sField4)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsStdDetail    'cf_ReportText_StdReportDetail
                        LineObj = New cPrintDocLine
                        Dim sField1 As String = String.Empty
                        Dim sField2 As String = String.Empty
                        Dim sField3 As String = String.Empty
                        ' Cells after the third are ignored. With one cell only the first field is
                        ' set and the other two stay empty.
                        If aCells.Length = 1 Then
                            sField1 = aCells(0).Text
                        End If
                        If aCells.Length = 2 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                        End If
                        If aCells.Length >= 3 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                            sField3 = aCells(2).Text
                        End If
                        LineObj.AddStdReportDetail(szCurr, sField1, sField2, sField3)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportsTidyStdDetail    'cf_ReportText_StdReportDetail
                        LineObj = New cPrintDocLine
                        Dim sField1 As String = String.Empty
                        Dim sField2 As String = String.Empty
                        Dim sField3 As String = String.Empty
                        ' Filled the same way as the standard detail. This variant omits the
                        ' currency symbol and places the quantity on the right.
                        If aCells.Length = 1 Then
                            sField1 = aCells(0).Text
                        End If
                        If aCells.Length = 2 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                        End If
                        If aCells.Length >= 3 Then
                            sField1 = aCells(0).Text
                            sField2 = aCells(1).Text
                            sField3 = aCells(2).Text
                        End If
                        LineObj.AddStdReportDetailQtyOnRight(sField1, sField2, sField3)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.ReportText     'Text file to print like Reports
                        LineObj = New cPrintDocLine
                        ' Text-file reports reuse the journal detail layout with three cells and
                        ' the currency symbol. The row needs at least three cells.
                        LineObj.AddTextJournalReportDetail(szCurr, aCells(0).Text, aCells(1).Text, aCells(2).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.rawDataLine
                        LineObj = New cPrintDocLine
                        ' The first cell's text is passed through as a raw line with no column
                        ' layout.
                        LineObj.AddRawDataLine(aCells(0).Text)

                    Case CustomControl.ReportViewLine.enumPrinterLineTypes.todo      'in periodtotals report will serve as a page break control
                End Select

                ' This shared step adds the single line for most cases, and the closing dash line
                ' for the multi-line cases.
                If LineObj IsNot Nothing Then
                    alJournalPrintedLines.Add(LineObj.JournalLine(JournalLineOrder)) 'doesn't add extra line feeds
                End If
            End If
        Next

        ' All collected lines are saved in one call as a manual journal entry of Report type,
        ' tagged with this till and the current clerk. If any row fails during formatting, the
        ' exception leaves the method before this point, so no partial entry is written.
        EposDatabase.cJournalFile.AddJournalEntryArray(gblOptions.szAppPath, alJournalPrintedLines, _
                                                       EposDatabase.cTransaction.eManualJournalTypes.Report, _
                                                       objThisEcr, objCurrentClerk, True, Nothing, 0, 0)
    End Sub


End Class
