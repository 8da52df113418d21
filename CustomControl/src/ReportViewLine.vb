''' <summary>
''' Holds one line of a report as plain settings with no behaviour of its own: the texts of its
''' columns, how each is aligned, the font, colour and image to draw it with, and two kinds of line,
''' LineType and PrinterLineType. Each property starts at a value that reads as unset: an empty
''' column array, an empty font name, a size of -1 and Color.Empty.
''' </summary>
Public Class ReportViewLine
    ' None, a line of text, is what a line is unless marked a dashes line.
    Public Enum enumLineTypes
        None
        DashesLine
        DashLine
    End Enum

    ''' <summary>
    ''' Members without a value count on from the one before, so TEXT is 0 and eprinterDetailsLine
    ''' is 14. The explicit 16 and 19 leave 15 and 18 without a name.
    ''' </summary>
    Public Enum enumPrinterLineTypes
        TEXT
        eNormalLine
        ePlainTextLine
        ptText
        ptSpacer
        ptAllergen
        eNormal
        eSkipLine
        eTextCentered
        eTwoColumn
        eprinterCancelledLine
        eprinterTotalLine
        eprinterBlankLine
        eprinterHeading
        eprinterDetailsLine
        ''' <summary>
        ''' eText and, further down, Normal take the values of TEXT and eNormal (0 and 6), so each
        ''' pair compares equal and either name can be used.
        ''' </summary>
        eText = TEXT
        eCentreNormal10Bold = 16
        eNormal8
        Normal = eNormal
        ''' <summary>
        ''' Members from here count up from 19, so TADetail is 20 and each later one is one more
        ''' than the last.
        ''' </summary>
        Clerk = 19
        TADetail
        Blank
        ReportSubTitle
        ReportDescriptionThenValue
        ReportTotals
        ReadyBlockTotals
        CashDecHeadings
        Totals
        RVItem
        InvDateTransNoLine
        OpenTracksDetail1Line
        CentralRetLine
        ServiceEFTPOSDataLine1
        ServiceEFTPOSDataLine2
        ServiceEFTPOSDataLine3
        ClosedTables1Line
        ClosedTables2Line
        OpenTracksDetail2Line
        OpenTracksDetail3Line
        OpenTracksDetail4Line
        MainHeadingLine
        ReportTitleTime
        ReportTitleDateTime
        StdReportDetailQty_2Val
        StdReportFooter
        StdReportFooterQtyOnRight
        StdReportHeader
        StdReportDetail4Col
        StdReportDetail3Col
        StdReportDetailQtyOnRight
        TextJournalDetailLine
        RawDataLine
        StdReportTotals
        ReportTitleDate
        eDotted
        eCentre
        eReportTitle
        SingleLineGap
        TAClerkDescJobCode
        Fixed162Col
        TADetailsLine
        CashDeclarationTotalsAndDashes
        CashDeclarationTotalsNoDashes
        CashDeclarationsHead
        NormalItem
        DateTransNo
        OpenTracksDetailLine1
        AutoCalcLine
        ClosedTablesLine
        ClosedTablesTitleLine
        OpenTracksDetailLine2
        OpenTracksDetailLine3
        OpenTracksDetailLine4
        ReportHeading
        ReportOffsetTitle
        Report2TitleLine
        ReportsStdFooter
        ReportsTidyStdFooter
        ReportsStdHeaderJustifyLeftBold
        ReportsStdDetail4Col
        ReportsStdDetail
        ReportsTidyStdDetail
        ReportText
        todo
        eBold
    End Enum

    ''' <summary>
    ''' Starts as TEXT, the member whose value is 0.
    ''' </summary>
    Public Property PrinterLineType As enumPrinterLineTypes
    Public Property LineType As enumLineTypes
    Public Property OverrideCurrencySymbol As String = String.Empty
    ''' <summary>The texts of the columns, first column first.</summary>
    Public Property Columns As String() = New String() {}
    ''' <summary>How each column is aligned; a column without one uses its ReportViewCol's alignment.</summary>
    Public Property Alignments As StringAlignment()
    Public Property FontName As String = String.Empty
    ''' <summary>
    ''' -1 is a size no font can have.
    ''' </summary>
    Public Property FontSize As Single = -1
    Public Property FontStyle As FontStyle = FontStyle.Regular
    Public Property Colour As Color = Color.Empty
    Public Property IsHeading As Boolean
    Public Property Underline As Object
    Public Property Image As Image
    Public Property ImageCol As Integer
    Public Property ImageRect As Rectangle
End Class
