' Fills a cPrinterConfig with the column layout for a printer that prints 38 characters per line.
' Each cPrintDocLine line type gets a set of widths keyed by a 1-based column number. The method
' works only on the configuration passed in: it records the maximum width, then calls SetColWidth
' once for each column of each line type. Widths are built from a few local sizes, so the columns
' of most multi-column line types add up to exactly 38. The free-text column usually takes
' whatever the fixed numeric columns leave, so changing one size moves that column rather than
' pushing the line past 38.
Imports System
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.Drawing
Imports Newtonsoft.Json


Partial Public Class cPrintDocument

    ''' <summary>
    ''' objConfig is passed ByRef, but only its members are changed here and the reference is never
    ''' replaced. The caller therefore finds every width on the same configuration instance it
    ''' passed in.
    ''' </summary>
    Private Sub SetUp38WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' This is the one source for the line width. Nearly every layout below subtracts fixed
        ' columns from it, so the remainder column absorbs any change to the total.
        Dim intWidth As Integer = 38

        ' The / operator gives a Double, which VB converts on assignment to Integer. 38 / 2 is
        ' exactly 19, so two half-width columns make 38 with nothing left over.
        Dim intHalfWidth As Integer = intWidth / 2
        ' 38 / 4 is 9.5. The implicit conversion to Integer rounds a half to the even neighbour,
        ' giving 10 rather than 9.
        Dim intQuarterWidth As Integer = intWidth / 4
        ' These named sizes feed the layouts below: 4 for a short leading column, 6 and 8 for
        ' short values, and 10 for larger report numbers. Editing one of them resizes every line
        ' type built from it, and the remainder columns shrink or grow to match.
        Dim intTinyWidth As Integer = 4
        Dim intLittleWidth As Integer = 6
        Dim intSmallWidth As Integer = 8
        Dim intBigNumberWidth As Integer = 10

        ' Size up column 1 smaller by default, and more for the quantity
        Dim intItemDefaultQty1Col As Integer = intTinyWidth
        Dim intItemDefaultQty2Col As Integer = intSmallWidth
        ' The description width is the remainder, 38 - 4 - 8 = 26. The variable named Qty3Col is
        ' placed in column 2 below and Qty2Col in column 3, so the order across the paper is 4,
        ' 26, 8.
        Dim intItemDefaultQty3Col As Integer = intWidth - intItemDefaultQty1Col - intItemDefaultQty2Col

        ' This holds the same value as intWidth but as a separate literal. Both must change
        ' together to keep the maximum and the layouts in step.
        objConfig.MaxWidth = 38

        ' Single-column line types get the full width, so their one column spans the whole printed
        ' line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, intWidth)

        ' Two fixed 10-character columns are set here, using 20 of the 38 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, intWidth)
        ' A blank line carries no text, so one column of width 1 is enough.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

        ' The fixed 17-character first column leaves 38 - 17 = 21 for the second, so the pair
        ' fills the line exactly.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, intWidth - 17)

        ' The value column is fixed at 10 and the description takes the remaining 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, intWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

        ' The time column is fixed at 12, leaving 26 for the clerk column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, intWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        ' The second column is fixed at 9, leaving 29 for the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, intWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, intWidth)

        ' The three item columns total 4 + 26 + 8 = 38. The 4-character leading column matches the
        ' one used by total, tax and kitchen item lines below.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, intItemDefaultQty1Col) ' Quantity
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, intItemDefaultQty3Col) ' Description
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, intItemDefaultQty2Col) ' Value

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, intWidth)

        ' Columns 1 and 2 make 4 + 34 = 38 and fill the line. Columns 3 to 7 are set to 0 so they
        ' take no share of the width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, intWidth - intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        ' The second column is fixed at 8, leaving 38 - 8 = 30 for the instruction text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, intWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, intSmallWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, intWidth)
        ' The 4-character lead and the 34-character remainder mirror the first column of item
        ' lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, intWidth - intTinyWidth)

        ' Size up column 1 smaller by default, and more for the quantity
        Dim intTotalDefault1Col As Integer = intTinyWidth
        ' The middle column is 38 - 4 - 8 - 8 = 18, and column 3 joins two small widths into 16,
        ' so the line totals 4 + 18 + 16 = 38.
        Dim intTotalDefault2Col As Integer = intWidth - intTotalDefault1Col - intSmallWidth - intSmallWidth
        Dim intTotalDefault3Col As Integer = intSmallWidth + intSmallWidth
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, intTotalDefault1Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, intTotalDefault2Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, intTotalDefault3Col)

        Dim intOtherTotalDefault1Col As Integer = intTinyWidth
        ' The middle column is 38 - 8 - 4 = 26, which gives 4 + 26 + 8, the same split as an item
        ' line.
        Dim intOtherTotalDefault2Col As Integer = intWidth - intSmallWidth - intTinyWidth
        Dim intOtherTotalDefault3Col As Integer = intSmallWidth
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, intOtherTotalDefault1Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, intOtherTotalDefault2Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, intOtherTotalDefault3Col)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, intTinyWidth)
        ' Subtotals use the same 4, 18, 16 split as total lines, so their values fall in the same
        ' right-hand columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, intWidth - intTinyWidth - intSmallWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, intSmallWidth + intSmallWidth)

        ' The 4-character lead leaves 34 for the rest of the line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, intWidth - intTinyWidth)

        Dim intBillTotalDefault1Col As Integer = intTinyWidth
        ' Bill totals use the same arithmetic: 4, then 38 - 4 - 16 = 18, then 16.
        Dim intBillTotalDefault2Col As Integer = intWidth - intBillTotalDefault1Col - intSmallWidth - intSmallWidth
        Dim intBillTotalDefault3Col As Integer = intSmallWidth + intSmallWidth
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, intBillTotalDefault1Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, intBillTotalDefault2Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, intBillTotalDefault3Col)

        Dim intMediaTotalDefault1Col As Integer = intTinyWidth
        ' Media lines repeat the 4, 18, 16 split. Total, subtotal, bill total and media lines
        ' therefore all share a 16-character right-hand column.
        Dim intMediaTotalDefault2Col As Integer = intWidth - intMediaTotalDefault1Col - intSmallWidth - intSmallWidth
        Dim intMediaTotalDefault3Col As Integer = intSmallWidth + intSmallWidth
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, intMediaTotalDefault1Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, intMediaTotalDefault2Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, intMediaTotalDefault3Col)

        ' The 4-character lead leaves 34 for the guest text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, intWidth - intTinyWidth)

        ' The first column is fixed at 20, leaving 18.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, intWidth - 20)

        ' The first column is fixed at 8, leaving 30 for the identifier.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, intWidth - 8)

        ' Fixed columns of 11 and 7 leave 38 - 11 - 7 = 20 for the middle column, for a total of
        ' 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, intWidth - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, intWidth)
        ' The value column is fixed at 10, leaving 28 for the first column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, intWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        ' Two 8-character value columns leave 38 - 16 = 22 for the first column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, intWidth - intSmallWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, intSmallWidth)

        ' The middle column is 38 - 8 - 4 = 26, giving 4 + 26 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, intWidth - intSmallWidth - intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, intSmallWidth)

        ' Three fixed 6-character columns leave 38 - 18 = 20 for the first column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, intWidth - 6 - 6 - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

        ' Two 6-character columns leave 38 - 12 = 26 for the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, intWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

        ' A 10-character and a 6-character column leave 38 - 16 = 22 for the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, intWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, intWidth)

        ' The 16-character second column leaves 22 for the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, intWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)


        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, intWidth)
        ' A 16-character first column leaves 22 for the second.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, intWidth - 16)

        ' Signature, offset-heading and report-title lines all use a 10-character first column
        ' with 28 after it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, intWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, intWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, intWidth - 10)

        ' A 16-character first column leaves 22 for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, intWidth - 16)


        ' NEW 38 widths
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, intWidth - intBigNumberWidth - intBigNumberWidth) ' was 13 + 10 + 10
        ' With intBigNumberWidth at 10, the first column is 38 - 10 - 10 = 18, so the three
        ' columns total 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, intBigNumberWidth) ' was 10
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, intBigNumberWidth) ' was 10


        ' NEW 38 widths
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, intWidth - 7 - intBigNumberWidth - intBigNumberWidth) ' was 13 + 10 + 10
        ' The first column is 38 - 7 - 10 - 10 = 11, so the four columns total 11 + 7 + 10 + 10 =
        ' 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7) ' was 10
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, intBigNumberWidth) ' was 10
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, intBigNumberWidth) ' was 10

        'Layout for currency suggestion report
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, intSmallWidth)
        ' Three 8-character columns leave 38 - 24 = 14, giving 8 + 14 + 8 + 8 = 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, intWidth - intSmallWidth - intSmallWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, intSmallWidth)

        ' New 22 and 38 col both
        ' eTextJournalLine
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, intTinyWidth)
        ' The middle column is 38 - 4 - 10 = 24, giving 4 + 24 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, intWidth - intTinyWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)


        ' eDescriptionLeftValueRight
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, intWidth - intSmallWidth)
        ' The 8-character value column follows a description of 38 - 8 = 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, intSmallWidth)


        ' Identifier lines such as table, track, tab and room lines each get a single full-width
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, intWidth)

        ' Image and QR code lines also get one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, intWidth)

        'Roll Next
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, intWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, intWidth)

        ' A 6-character price column leaves 32 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, intWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Both halves are 19. The second is written as the remainder, so the pair would still
        ' total the line width if intWidth were odd.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, intHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, intWidth - intHalfWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, intHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, intWidth - intHalfWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, intWidth)
        ' The 15 + 23 split puts the column boundary 4 characters left of centre, and the two
        ' columns still total 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, intHalfWidth - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, intHalfWidth + 4)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, intWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, intWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, intWidth)

        ' MakeEven is applied to 38 - (4 + 8) = 26. That adjusted value goes to column 3, and
        ' column 2 gets what remains after it and the 4-character first column. Whatever MakeEven
        ' returns, the three columns still total 38.
        Dim intChangeDefault2Col As Integer = MakeEven(intWidth - (intTinyWidth + intSmallWidth))
        Dim intChangeDefault1Col As Integer = intTinyWidth
        Dim intChangeDefault3Col As Integer = intWidth - (intChangeDefault1Col + intChangeDefault2Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, intChangeDefault1Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, intChangeDefault3Col)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, intChangeDefault2Col)

        ' The middle column is 38 - 4 - 8 = 26, the same split that the next line type uses.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, intWidth - intTinyWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, intSmallWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, intTinyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, intWidth - intTinyWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, intSmallWidth)

        ' Three 8-character columns leave 38 - 24 = 14 for the first. The tax header below uses
        ' identical widths, so its headings sit directly over these values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, intWidth - (intSmallWidth * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, intSmallWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, intWidth - (intSmallWidth * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, intSmallWidth)


        ' The two columns split the line evenly at 19 and 19.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, intHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, intWidth - intHalfWidth)

        ' The 8-character value column leaves 30 for the guest text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, intWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, intSmallWidth)

        ' Two 8-character columns leave 22 for the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, intWidth - intSmallWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, intSmallWidth)

        ' 16 more generic
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 16)
        ' A 16-character first column leaves 22 for the second.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, intWidth - 16)

        ' The 8-character value column leaves 30 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, intWidth - intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, intSmallWidth)

        ' The value column is 8 + 4 = 12, leaving 38 - 12 = 26 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, intWidth - (intSmallWidth + 4))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, intSmallWidth + 4)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, intWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, intWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, intTinyWidth)
        ' The middle column is 38 - 4 - 16 = 18, giving 4 + 18 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, intWidth - intTinyWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        ' Two types of EFT data line 1
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, intWidth / 3)
        ' 38 / 3 is 12.666…, and it is passed here as a Double. Column 3 is computed as 38 - 2 *
        ' CInt(12.666…) = 38 - 26 = 12, which is the remainder after two 13-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, intWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, intWidth - 2 * CInt(intWidth / 3))

        ' The second EFT data line uses the same three-way split as the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, intWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, intWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, intWidth - 2 * CInt(intWidth / 3))

        ' The two columns split the line evenly at 19 and 19.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, intHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, intHalfWidth)

        ' Two 8-character value columns leave 38 - 16 = 22 for the title.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, intWidth - intSmallWidth - intSmallWidth) ' was 21 before
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, intSmallWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, intSmallWidth)

        'New Table Assist PrintJob
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12) ' was 16
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12) ' was 4
        ' The third column is 38 - 16 - 8 = 14. Because 16 + 8 equals the 12 + 12 of the first two
        ' columns, the three still total 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, intWidth - 16 - 8)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, intWidth)

        ' The 6-character value column leaves 38 - 6 = 32 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, intWidth - intLittleWidth) ' was 21 before
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, intLittleWidth)
    End Sub

End Class
