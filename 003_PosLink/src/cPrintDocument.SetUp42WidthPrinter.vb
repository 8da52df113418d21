' Records a 42-character printer layout on the cPrinterConfig it is given: a maximum line width,
' then the width of each numbered column for each printed line type. The widths come from a few
' local values (a printer width of 42, a 4-wide leading column and a 9-wide value column) and from
' literals. The widest column of a line is usually worked out as 42 minus the other columns. The
' method only calls SetColWidth and sets MaxWidth on objConfig, keeps no state of its own, and
' sets no line type and column pair twice.
Imports EposDBV3.EposTable
Imports System.Drawing
Imports System.Windows.Forms
Imports EposDBV3
Partial Public Class cPrintDocument

#Region "Old Sub for Settings"

#Region "42 Column Printers"
    ''' <summary>
    ''' Fills objConfig with the column widths for every printed line type on a 42-character
    ''' printer. Apart from eGarlarexVoucher (10 + 10) and eBlankLine (1), the widths given for each
    ''' line type add up to 42, so widening one column means taking the same amount from another
    ''' column of that line type.
    ''' </summary>
    Private Sub SetUp42WidthPrinter(ByRef objConfig As cPrinterConfig)
        ' Most derived widths below subtract from this base; for example, the first column of
        ' eHeaderLineDateTrans is 42 - 9 = 33.
        Dim intPrinterWidth As Integer = 42
        ' Width of one value column. eOtherTotalLine, eTaxItem, eDRSItem and eTextValueLine take
        ' one of these (9), and the eTaxItemNew and eTaxHeaderNew lines take three (27).
        Dim iAmount As Integer = 9
        ' 42 / 2 is exactly 21, so no rounding happens on this conversion.
        Dim intHalfWidth As Integer = intPrinterWidth / 2
        ' Width of the narrow leading column shared by item, dash, total, media, change, tax and
        ' DRS lines, so the second column of each of these starts after the same 4 characters.
        Dim iSmallCol As Integer = 4
        Dim i10Col As Integer = 10
        ' VB's / operator returns a Double, and 42 / 4 is 10.5; converting that to Integer rounds
        ' half to even, so this holds 10, not 11.
        Dim iOneQtr As Integer = intPrinterWidth / 4
        ' Format Line
        objConfig.MaxWidth = 42
        ' Several widths below, like MaxWidth above, use the literal 42 instead of
        ' intPrinterWidth, so changing intPrinterWidth alone would not resize every line type.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, intPrinterWidth)
        ' Single-column line types give the full printer width to column 1, so their text has the
        ' whole line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, intPrinterWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, intPrinterWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, intPrinterWidth)

        ' These two columns cover 20 of the 42 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, intPrinterWidth)

        ' A single column of width 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

        ' 20 for column 1 and 42 - 20 = 22 for column 2. eDepositTakenStatementLine uses the same
        ' 20/22 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, intPrinterWidth - 20)

        ' 42 - 10 = 32 for column 1 and 10 for column 2. eRoomSummary uses the same 32/10 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, intPrinterWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

        ' 42 - 9 = 33 and 9. eDeliveryInstructionLine, ePlayLinkGuestLine and
        ' eDescriptionLeftValueRight give the same 33/9 split, and eTextValueLine reaches it
        ' through iAmount.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, intPrinterWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

        ' 42 - 12 = 30 for column 1, leaving 12 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, intPrinterWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, intPrinterWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, 42)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, 42)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, iSmallCol)
        ' 42 - 4 - 9 = 29 for column 2, between the 4-wide column 1 and the 9-wide column 3.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, intPrinterWidth - iSmallCol - 9)
        ' The literal 9 equals iAmount, so this column matches the single value column of
        ' eOtherTotalLine and eTaxItem.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, 9)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, intPrinterWidth)

        ' Column 1 is the same 4 wide as on eItemLine, and column 2 is 42 - 4 = 38.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, intPrinterWidth - iSmallCol)
        ' Columns 3 to 7 get zero width; columns 1 and 2 already cover the full 42 (4 + 38).
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, intPrinterWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, 9)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, intPrinterWidth)


        ' Dashed Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, 42)
        ' A 4 + 38 split, the same as eKPItemLine, eTotalToPayLine and eMediaGuestLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, intPrinterWidth - iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, iSmallCol)
        ' Column 3 is two amounts wide (9 * 2 = 18), leaving 42 - 4 - 18 = 20 for column 2. The
        ' subtotal, bill total and media lines use the same split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, intPrinterWidth - iSmallCol - (iAmount * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, iAmount * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, iSmallCol)
        ' Only one amount wide here: 4 + 29 + 9 = 42.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, intPrinterWidth - iAmount - iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, intPrinterWidth - iSmallCol - (iAmount * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, iAmount * 2)
        ' Only two columns, 4 and 42 - 4 = 38, unlike the three-column total lines around it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, intPrinterWidth - iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, intPrinterWidth - iSmallCol - (iAmount * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, iAmount * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, intPrinterWidth - iSmallCol - (iAmount * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, iAmount * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, iSmallCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, intPrinterWidth - iSmallCol)
        ' The same 20/22 split as eHeaderLineClerkTillDesc.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, intPrinterWidth - 20)

        ' 8 for column 1 and 42 - 8 = 34 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, intPrinterWidth - 8)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' 42 - 11 - 7 = 24 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, intPrinterWidth - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, 42)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, intPrinterWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        ' 42 - 18 = 24 for column 1, leaving two 9-wide columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, intPrinterWidth - 18)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, 4)
        ' 42 - 9 - 4 = 29, written with literals; it matches the eItemLine split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, 42 - 9 - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, 9)
        ' 42 - 30 = 12 for column 1, leaving three 10-wide columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, intPrinterWidth - 10 - 10 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 10)

        'Cafe Cash / Open Tracks
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, 22)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, 22)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, 42)
        ' 22 + 20 = 42, so column 1 lines up with column 1 of the first two Open Tracks lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, 22)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)
        'Closed Tables
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, 42)
        ' 16 and 42 - 16 = 26. eFixed16ThenValue uses the same split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, 42 - 16)
        ' 10 and 42 - 10 = 32. The offset heading line and the report title line below use the
        ' same split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, 42 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, 42 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, 42 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, 42 - 16)
        ' 42 - 20 = 22 for column 1, then two 10-wide columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, 42 - 10 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, 10)
        ' 42 - 7 - 10 - 10 = 15 for column 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, 42 - 7 - 10 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, iAmount)
        ' 42 - 27 = 15, the wide column here is column 2; columns 1, 3 and 4 are each 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, intPrinterWidth - iAmount - iAmount - iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, iAmount)
        ' 4 + 28 + 10 = 42, where column 2 is 42 - 4 - 10 = 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, 42 - 4 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)
        ' The same 33/9 split as eHeaderLineDateTrans, but written with literals.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, 42 - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, 9)
        ' Each remaining single-column type takes the full 42 in column 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, 42)
        ' 36 + 6 = 42, both given as literals, so this split does not follow intPrinterWidth.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Each half is 42 / 2 = 21, passed as the Double result of /.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, intPrinterWidth / 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, intPrinterWidth / 2)
        ' The same 21/21 split as eTableLineWithCovers.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, intPrinterWidth / 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, intPrinterWidth / 2)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, intPrinterWidth)
        ' Splits the width off-centre, 21 - 4 = 17 and 21 + 4 = 25, still totalling 42.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, (intPrinterWidth / 2) - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, (intPrinterWidth / 2) + 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, intPrinterWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, 42)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, 42)

        ' 42 - 4 - 9 = 29 goes through MakeEven. Column 2 takes whatever is left after columns 1
        ' and 3, so the three columns total 42 whatever value MakeEven returns.
        Dim iChangeWidth As Integer = MakeEven(intPrinterWidth - iSmallCol - iAmount)
        ' Column 1 stays 4 wide, like the other lines that lead with iSmallCol.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, iSmallCol)
        ' The parentheses subtract both columns from 42: if MakeEven returns w, column 2 gets 42 -
        ' (4 + w) = 38 - w.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, intPrinterWidth - (iSmallCol + iChangeWidth))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, iChangeWidth)

        ' The same 4/29/9 layout as eItemLine, so tax rows line up with item rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, iSmallCol)

        ' 42 - 4 - 9 = 29, the same as column 2 of eItemLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, intPrinterWidth - iSmallCol - iAmount)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, iAmount)

        ' eDRSItem repeats the eTaxItem layout exactly: 4, 29 and 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, iSmallCol)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, intPrinterWidth - iSmallCol - iAmount)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, iAmount)


        ' 42 - 27 = 15 for column 1. eTaxHeaderNew below uses the same split, so the two line
        ' types align column for column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, intPrinterWidth - (iAmount * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, intPrinterWidth - (iAmount * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, iAmount)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, intPrinterWidth / 2)
        ' Column 2 is the remainder after column 1, 42 - 21 = 21.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, intPrinterWidth - (intPrinterWidth / 2))

        ' 42 - 9 = 33 for column 1 and 9 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, intPrinterWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, 9)
        ' 42 - 18 = 24 for column 1 plus two 9-wide columns, the same layout as eLoyaltyPoints.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, intPrinterWidth - 18)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, 9)

        ' The literal 21 equals half the width, and column 2 gets 42 - 21 = 21.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 21)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, intPrinterWidth - 21)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, intPrinterWidth - iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, iAmount)

        ' 42 - 9 - 4 = 29 for column 1, and 9 + 4 = 13 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, intPrinterWidth - iAmount - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, iAmount + 4)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, 42)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, 42)

        ' ABC  4(JobCode) 16(String)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, 4)
        ' 42 - 4 - 16 = 22 for column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, intPrinterWidth - 4 - 16)
        ' Column 3 is fixed at 16 and column 2 absorbs the rest, so the three columns total 42.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        ' 42 / 3 is exactly 14, so the three columns total 42.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, intPrinterWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, intPrinterWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, intPrinterWidth / 3)

        ' The same three 14-wide columns as eServiceEFTDataLine1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, intPrinterWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, intPrinterWidth / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, intPrinterWidth / 3)

        ' Two columns of 42 / 2 = 21 each.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, intPrinterWidth / 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, intPrinterWidth / 2)

        ' 42 - 18 = 24 for column 1, then two 9-wide value columns. The totals match
        ' eLoyaltyPoints, but here they are derived from iAmount.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, intPrinterWidth - (iAmount + iAmount))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, iAmount)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, iAmount)


        ' Because winform change now all the printer model cell width will be depend on 42 ColumnSetup.  it can't have different cell width structure like this called eTADetailsLine line

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' Column 3 takes the rest, 42 - 12 - 12 = 18.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, intPrinterWidth - 12 - 12)

        ' because of 42 width printer

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, 42)

        ' because of 42  width printer
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, 42 - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub
#End Region

#End Region

End Class
