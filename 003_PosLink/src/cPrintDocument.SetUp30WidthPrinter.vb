' Builds the column layout for a printer whose lines are 30 characters wide by filling the
' cPrinterConfig passed in. It first sets MaxWidth, then calls SetColWidth once for each pair of
' line type and column number, with columns numbered from 1. Most layouts give the narrow columns
' fixed widths (quantity 4, price 8, value 10) and give the rest of the 30 to one flexible column,
' so the columns of such a line add up to exactly 30. A few layouts use literal widths that do not
' add up to 30. The only other member of the class it calls is MakeEven, for the change line.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Partial Public Class cPrintDocument

    ''' <summary>
    ''' Each width is a character count for one numbered column of one line type. Every flexible
    ''' column is written as MAX_WIDTH minus its fixed neighbours, which keeps the columns of those
    ''' lines summing to 30. Where two widths on a line are both written as literals, such as 17 and
    ''' MAX_WIDTH - 17, both must be edited together or the line no longer fits.
    ''' </summary>
    Private Sub SetUp30WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' MAX_WIDTH is the printed line length. Changing it reflows every layout that subtracts
        ' from it. Layouts built only from literals keep their size, for example the two
        ' 10-character voucher columns and the single column of the blank line.
        Const MAX_WIDTH As Integer = 30
        ' Integer division with "\" gives exactly 15 here. With an odd width such as 31 it would
        ' truncate to 15, and the pairs written as HALF_WIDTH and MAX_WIDTH - HALF_WIDTH would get
        ' 15 and 16, which still sum to the full line.
        Const HALF_WIDTH As Integer = MAX_WIDTH \ 2
        ' The standard price column is 8 characters wide. Total-style lines double it to 16, and
        ' the newer tax lines use three of them for 24.
        Const PRICE_COL_WIDTH As Integer = 8
        ' The quantity column is 4 characters wide and is the first column of the item, total,
        ' media, tax and discount lines.
        Const QTY_COL_WIDTH As Integer = 4
        ' The value column is 10 characters wide and is used by the journal, open-tracks and
        ' quantity-plus-two-values report layouts.
        Const VAL_COL_WIDTH As Integer = 10
        ' "/" produces the Double 7.5, and CInt rounds halves to the nearest even number, so the
        ' result is 8, not the 7 that "\" would give.
        Dim QUARTER_WIDTH As Integer = CInt(MAX_WIDTH / 4)

        ' MaxWidth holds the same 30 that every relative width below is computed from, so the
        ' configured line length and the column sums agree.
        objConfig.MaxWidth = MAX_WIDTH

        ' Normal Text
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, MAX_WIDTH)

        ' KP Documents
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, MAX_WIDTH)
        ' Unlike most layouts, the voucher line uses two literal columns of 10, which totals 20
        ' rather than 30. It does not change if MAX_WIDTH changes.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, MAX_WIDTH)

        ' default 12cpi cols
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)
        ' The clerk/till header splits 17 + 13 = 30. The 17 appears as a literal in both calls.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, MAX_WIDTH - 17)

        ' Stockitem and Price
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, MAX_WIDTH - 10)
        ' The stock count line splits 20 + 10. Column 2 holds a 10-character right-hand field, and
        ' column 1 takes the remainder.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

        ' Clerk and Time
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, MAX_WIDTH - 12)
        ' The clerk and time line splits 18 + 12, with the 12 written literally in both calls.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        ' Date and Trans number
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, MAX_WIDTH - 9)
        ' The date and transaction number line splits 21 + 9, leaving 9 characters for the
        ' transaction number.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

        ' Header Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, MAX_WIDTH)

        ' Item Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, QTY_COL_WIDTH)
        ' The item line works out as quantity 4 + description (30 - 4 - 8 = 18) + price 8 = 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, MAX_WIDTH - QTY_COL_WIDTH - PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, PRICE_COL_WIDTH)

        ' Print Test Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, MAX_WIDTH)

        ' KP Item Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, QTY_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, MAX_WIDTH - QTY_COL_WIDTH)
        ' Columns 3 to 7 of the kitchen item line are registered with width 0. Only the quantity
        ' column (4) and the text column (26) take up the 30 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        ' Delivery Instruction Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, MAX_WIDTH - PRICE_COL_WIDTH)
        ' The delivery instruction line splits 22 + 8, with the price-width column on the right.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, PRICE_COL_WIDTH)

        ' Add Text Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, MAX_WIDTH)

        ' Dashes Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, MAX_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, QTY_COL_WIDTH)
        ' The partial dashes line keeps the 4-character quantity column, so its dashes span only
        ' the remaining 26 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, MAX_WIDTH - QTY_COL_WIDTH)

        ' Total Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, QTY_COL_WIDTH)
        ' The total line is 4 + (30 - 4 - 16 = 10) + 16 = 30. The double-width value column leaves
        ' only 10 characters for the label.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, MAX_WIDTH - QTY_COL_WIDTH - (PRICE_COL_WIDTH * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, PRICE_COL_WIDTH * 2)

        ' Other Total Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, QTY_COL_WIDTH)
        ' The other-total line uses a single price width: 4 + 18 + 8. This is the same split as
        ' the item line, so its values line up under item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, MAX_WIDTH - PRICE_COL_WIDTH - QTY_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, PRICE_COL_WIDTH)

        ' Sub-total Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, QTY_COL_WIDTH)
        ' The sub-total line uses the same 4 + 10 + 16 split as the total line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, MAX_WIDTH - QTY_COL_WIDTH - (PRICE_COL_WIDTH * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, PRICE_COL_WIDTH * 2)

        ' Total To Pay Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, QTY_COL_WIDTH)
        ' The total-to-pay line has only two columns, quantity 4 and the remaining 26.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, MAX_WIDTH - QTY_COL_WIDTH)

        ' Total Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, QTY_COL_WIDTH)
        ' The bill total line also uses the 4 + 10 + 16 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, MAX_WIDTH - QTY_COL_WIDTH - (PRICE_COL_WIDTH * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, PRICE_COL_WIDTH * 2)

        ' Media Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, QTY_COL_WIDTH)
        ' The media line uses the 4 + 10 + 16 split, so tender amounts align with the totals above
        ' them.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, MAX_WIDTH - QTY_COL_WIDTH - (PRICE_COL_WIDTH * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, PRICE_COL_WIDTH * 2)

        ' Media Line with Guest Name
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, QTY_COL_WIDTH)
        ' The media line with guest name splits 4 + 26.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, MAX_WIDTH - QTY_COL_WIDTH)

        ' Deposit Taken Statement Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        ' The deposit statement line splits 20 + 10, with the 20 written as a literal in both
        ' calls.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, MAX_WIDTH - 20)

        ' Tax ID
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        ' The tax ID line splits 8 + 22. Its 8 is a literal, not PRICE_COL_WIDTH, so changing the
        ' price width does not move it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, MAX_WIDTH - 8)

        ' Room Statement Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' The room statement line splits 11 + (30 - 11 - 7 = 12) + 7 = 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, MAX_WIDTH - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

        ' Loyalty Name Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, MAX_WIDTH)

        ' RoomSummary
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, MAX_WIDTH - 10)
        ' The room summary splits 20 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        ' Loyalty Points
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, MAX_WIDTH - PRICE_COL_WIDTH - PRICE_COL_WIDTH)
        ' The loyalty points line is (30 - 8 - 8 = 14) + 8 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, PRICE_COL_WIDTH)

        ' Loyalty Card and Points
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, QTY_COL_WIDTH)
        ' The loyalty card line splits 4 + 18 + 8, matching the item line columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, MAX_WIDTH - PRICE_COL_WIDTH - QTY_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, PRICE_COL_WIDTH)

        ' Report Data four columns
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, MAX_WIDTH - 6 - 6 - 6)
        ' The four-column report line gives its first column 30 - 18 = 12, followed by three
        ' 6-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

        ' Table Table/Clerk    Open Covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, MAX_WIDTH - 12)
        ' The first open-tracks line is 18 + 6 + 6. The 12 subtracted in column 1 is the two 6s
        ' written as a literal.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

        ' The second open-tracks line is 14 + 10 + 6 = 30. The literal 16 equals VAL_COL_WIDTH +
        ' 6, so changing VAL_COL_WIDTH alone would break the sum.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, MAX_WIDTH - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, VAL_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

        ' The third open-tracks line is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, MAX_WIDTH)

        ' Tab/Clerk    Open Orders slip
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, MAX_WIDTH - 16)
        ' The open orders slip line splits 14 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)

        ' Closed Tables header line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, MAX_WIDTH)

        ' Closed Tables details
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        ' The closed tables detail line splits 16 + 14.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, MAX_WIDTH - 16)

        ' Signature Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        ' The signature line splits 10 + 20.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, MAX_WIDTH - 10)

        ' Report Offset Heading Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        ' The report offset heading splits 10 + 20, indenting column 2 by 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, MAX_WIDTH - 10)

        ' Report 2 Title Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        ' The report title line uses the same 10 + 20 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, MAX_WIDTH - 10)

        ' 16 chars then a value
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        ' The fixed-16 line splits 16 + 14.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, MAX_WIDTH - 16)

        ' Item Report
        Const ReportValueWidth As Integer = 10
        ' The report detail line is three equal columns of 10: description 30 - 20 = 10, then two
        ' 10-character values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, MAX_WIDTH - ReportValueWidth - ReportValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, ReportValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, ReportValueWidth)

        ' This layout gives only 30 - 7 - 10 - 10 = 3 characters to the description. Column 1
        ' would become negative if MAX_WIDTH dropped below 27.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, MAX_WIDTH - 7 - VAL_COL_WIDTH - VAL_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, VAL_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, VAL_COL_WIDTH)

        ' Item Report   No Total
        Const ReportNoTotalValueWidth As Integer = 8
        ' In this layout the description is column 2, not column 1: 8 + (30 - 24 = 6) + 8 + 8 =
        ' 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, ReportNoTotalValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, MAX_WIDTH - ReportNoTotalValueWidth - ReportNoTotalValueWidth - ReportNoTotalValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, ReportNoTotalValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, ReportNoTotalValueWidth)

        ' Text Journal Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, QTY_COL_WIDTH)
        ' The text journal line splits 4 + (30 - 4 - 10 = 16) + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, MAX_WIDTH - QTY_COL_WIDTH - VAL_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, VAL_COL_WIDTH)

        ' Description Followed By Value and Right Aligned
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, MAX_WIDTH - PRICE_COL_WIDTH)
        ' The description-and-value line splits 22 + 8, with the value right-hand.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, PRICE_COL_WIDTH)

        ' Table Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, MAX_WIDTH)

        ' Track Number Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, MAX_WIDTH)

        ' Tab Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, MAX_WIDTH)

        ' Reference number line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, MAX_WIDTH)

        ' Room number line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, MAX_WIDTH)

        ' Image
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, MAX_WIDTH)
        ' QRCode
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, MAX_WIDTH)

        ' Printer Control Commands
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, MAX_WIDTH)
        ' PLU label text is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, MAX_WIDTH)
        ' Desc & Price Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, MAX_WIDTH - 6)
        ' The PLU description and price line splits 24 + 6, so the price here is narrower than
        ' PRICE_COL_WIDTH.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Table Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, HALF_WIDTH)
        ' The table line with covers splits into two halves, 15 + 15.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, MAX_WIDTH - HALF_WIDTH)

        ' Tab Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, HALF_WIDTH)
        ' The tab line with covers uses the same 15 + 15 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, MAX_WIDTH - HALF_WIDTH)

        ' Merchant Receipt Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, MAX_WIDTH)
        ' The second EFT receipt line is shifted off centre: 15 - 4 = 11 and 15 + 4 = 19, which
        ' still sum to 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, HALF_WIDTH - 4)
        ' Adding the same 4 that column 1 loses keeps the pair at MAX_WIDTH.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, HALF_WIDTH + 4)
        ' Bill No Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, MAX_WIDTH)
        ' Covers Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, MAX_WIDTH)
        ' Seat/Area Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, MAX_WIDTH)
        ' Delivery Location Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, MAX_WIDTH)
        ' Track Name Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, MAX_WIDTH)
        ' Voucher Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, MAX_WIDTH)

        ' No convert Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, MAX_WIDTH)

        'change (cash/card tendered)
        Dim ChangeValueColWidth As Integer = MakeEven(MAX_WIDTH - QTY_COL_WIDTH - PRICE_COL_WIDTH)
        ' ChangeValueColWidth is MakeEven applied to 30 - 4 - 8 = 18. Column 2 is then 30 - (4 +
        ' ChangeValueColWidth), so the three columns sum to 30 whatever MakeEven returns, as long
        ' as it is at most 26. If it returns 18, column 2 gets 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, QTY_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, MAX_WIDTH - (QTY_COL_WIDTH + ChangeValueColWidth))
        ' The value column uses the MakeEven result, not PRICE_COL_WIDTH, which makes the change
        ' amount wider than item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, ChangeValueColWidth)

        ' Tax Items lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, QTY_COL_WIDTH)
        ' The tax item line uses the item-line split 4 + 18 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, MAX_WIDTH - QTY_COL_WIDTH - PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, PRICE_COL_WIDTH)

        ' Discount Surcharge Service Items lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, QTY_COL_WIDTH)
        ' The discount, surcharge and service line also uses 4 + 18 + 8, so adjustments align with
        ' item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, MAX_WIDTH - QTY_COL_WIDTH - PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, PRICE_COL_WIDTH)

        ' Tax Items lines New
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, MAX_WIDTH - (PRICE_COL_WIDTH * 3))
        ' The new tax item line leaves 30 - 24 = 6 characters for the label before three
        ' 8-character values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, PRICE_COL_WIDTH)

        ' Tax Header lines New
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, MAX_WIDTH - (PRICE_COL_WIDTH * 3))
        ' The new tax header uses the same 6 + 8 + 8 + 8, so the headings sit over the tax item
        ' columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, PRICE_COL_WIDTH)

        ' Givex Header Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, HALF_WIDTH)
        ' The Givex header splits into halves, 15 + 15.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, MAX_WIDTH - HALF_WIDTH)

        ' Play Link lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, MAX_WIDTH - PRICE_COL_WIDTH)
        ' The guest line splits 22 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, PRICE_COL_WIDTH)

        ' The check-in line is 14 + 8 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, MAX_WIDTH - (PRICE_COL_WIDTH * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, PRICE_COL_WIDTH)

        ' The item count line splits 15 + 15, with the 15 written as a literal rather than
        ' HALF_WIDTH.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 15)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, MAX_WIDTH - 15)

        ' The text-value line splits 22 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, MAX_WIDTH - PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, PRICE_COL_WIDTH)

        ' price adjustment line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, MAX_WIDTH - (PRICE_COL_WIDTH + 4))
        ' The adjustment saving line widens the value to 8 + 4 = 12, leaving 18 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, PRICE_COL_WIDTH + 4)

        ' vat no line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, MAX_WIDTH)

        ' Loyalty Message 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, MAX_WIDTH)

        ' Time and Attendance 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, QTY_COL_WIDTH)
        ' The time and attendance line splits 4 + (30 - 4 - 16 = 10) + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, MAX_WIDTH - QTY_COL_WIDTH - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        ' Service EFT Data 1
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(MAX_WIDTH / 3))
        ' CInt(30 / 3) is exactly 10, and three 10s give 30. For a width not divisible by 3, such
        ' as 32, each third rounds to 11 and the total becomes 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(MAX_WIDTH / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, CInt(MAX_WIDTH / 3))

        ' The second service EFT line uses the same three rounded thirds of 10 each.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(MAX_WIDTH / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(MAX_WIDTH / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, CInt(MAX_WIDTH / 3))

        ' CInt(30 / 2) gives 15 twice. For an odd width such as 31, 15.5 rounds to 16, and both
        ' halves together would give 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(MAX_WIDTH / 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, CInt(MAX_WIDTH / 2))

        ' The report title with two values is 14 + 8 + 8, matching the loyalty points columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, MAX_WIDTH - PRICE_COL_WIDTH - PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, PRICE_COL_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, PRICE_COL_WIDTH)

        ' The details line is 12 + 12 + (30 - 24 = 6). Only column 3 follows MAX_WIDTH.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, MAX_WIDTH - 24)

        ' The report sub-heading is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, MAX_WIDTH)

        ' Report Description Then Value
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, MAX_WIDTH - 6)
        ' The report description-then-value line splits 24 + 6, the same as the PLU description
        ' and price line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

End Class
