' Sets the column layout a cPrinterConfig uses for a 40-wide line: a maximum width, then the width
' of each numbered column for each line type. The method only writes into the config it is given
' and reads nothing back from it, so the result depends only on the local width values declared at
' its top. Most multi-column layouts give fixed widths to the right-hand value columns and pass
' whatever is left to the description column, which keeps each row's total equal to the line
' width. As part of a partial class, it calls MakeEven, which is declared in another part of
' cPrintDocument.
Option Strict Off
Option Explicit On
Imports System.Drawing.Imaging
Imports ESCPOS_Commands

Partial Public Class cPrintDocument
#Region "MISC Template setups"

    ''' <summary>
    ''' Fills objConfig in place with a column width for each line type and 1-based column number.
    ''' Every layout is built from lngWidth so that its columns add up to it. One exception is
    ''' eGarlarexVoucher, whose two columns total 20. Another is the EFT service data lines, which total
    ''' 39.
    ''' </summary>
    Private Sub SetUp40WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' Base width for almost every layout below. Changing it reflows the derived columns, but
        ' not the literal widths such as 20, 16, 12, 10 or 9, and not MaxWidth, which is set
        ' separately.
        Dim lngWidth As Integer = 40

        'for some we just want half the width
        Dim lngHalfWidth As Integer = lngWidth \ 2
        ' Like the half width, this uses integer division: 40 \ 4 = 10. With a base width not
        ' divisible by 4, the remainder would be dropped.
        Dim lngQuarterWidth As Integer = lngWidth \ 4
        ' Width of a single money or quantity column. Total, subtotal, bill and media lines double
        ' it to 16 for their value column.
        Dim lngValueWidth As Integer = 8

        ' Narrow leading column shared by the total, media, tax, dashes and loyalty-card lines, so
        ' their second columns all start at the same position.
        Dim lngMediaLineTypeWidth As Integer = 4
        ' Item lines reuse the same narrow width for their count. Item rows and total rows
        ' therefore both start their second column at position 5.
        Dim lngItemCountWidth As Integer = lngMediaLineTypeWidth

        ' Width of the right-hand columns on report-style lines. For example, eReport4Cols gives
        ' 40 - 3 * 10 = 10 to its first column and 10 to each of the other three.
        Dim lngSecondValueColWidth As Integer = 10

        ' Upper bound for a printed row. The multi-column layouts below add up to it; for example
        ' eItemLine uses 4 + 28 + 8 = 40.
        objConfig.MaxWidth = 40

        ' Single-column line types take the whole width as column 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, lngWidth)
        'rich loyalty
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)
        'end rich loyalty
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, lngWidth)
        ' A blank line gets a single column only 1 wide, not the full width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 20)
        ' Written as lngWidth - 20 so the pair always sums to the base width: 20 + 20 = 40 here.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, lngWidth - 20)
        ' With a 10-wide second column, the first column gets 40 - 10 = 30.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, lngWidth - lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, lngSecondValueColWidth)
        ' A 9-wide right column leaves 31 for the left column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, lngWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)
        ' A 12-wide right column leaves 28 for the left column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, lngWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, lngItemCountWidth)
        ' The middle description column takes what the count and value columns leave: 40 - 4 - 8 =
        ' 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, lngWidth - lngItemCountWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, lngMediaLineTypeWidth)
        ' Subtracts lngItemCountWidth, which equals lngMediaLineTypeWidth. Column 2 is therefore
        ' 36, and columns 1 and 2 already fill all 40 positions.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, lngWidth - lngItemCountWidth)
        ' Columns 3 to 7 are zero wide, so every position of an eKPItemLine belongs to columns 1
        ' and 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, lngWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, lngWidth)
        ' The partial dashes line is split 4 and 36, matching the narrow first column of the total
        ' and media lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, lngWidth - lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, lngMediaLineTypeWidth)
        ' The value column is doubled to 16, leaving 40 - 4 - 16 = 20 for the label. Subtotal,
        ' bill total and media lines use the same split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, lngMediaLineTypeWidth)
        ' Other totals keep a single 8-wide value column, so the label gets 28 instead of the 20
        ' given on eTotalLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, lngWidth - lngValueWidth - lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, lngValueWidth * 2)

        ' Only two columns here: 4 and 36, with no separate value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, lngWidth - lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, lngValueWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, lngMediaLineTypeWidth)
        ' Guest media lines also drop the value column, leaving 36 after the narrow first column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, lngWidth - lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, lngWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, lngWidth - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' The room statement is 11 + (40 - 11 - 7 = 22) + 7 = 40.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, lngWidth - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, lngWidth)
        ' Subtracts the literal 10, which equals lngSecondValueColWidth. If only one of the two
        ' changes, the columns no longer sum to lngWidth.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, lngWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, lngSecondValueColWidth)
        ' Two 8-wide value columns leave 24 for the first column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, lngWidth - lngValueWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, lngMediaLineTypeWidth)
        ' 4 + (40 - 8 - 4 = 28) + 8 = 40, the same shape as eOtherTotalLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, lngWidth - lngValueWidth - lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, lngWidth - lngSecondValueColWidth - lngSecondValueColWidth - lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, lngSecondValueColWidth)

        ' The two 10-wide value columns are literals, and column 1 subtracts their 20 to keep the
        ' row at 40.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, lngWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, lngWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, lngWidth - 20)
        ' The last open-tracks line splits 20 and 20.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)

        'alwasy print using this config normal print with a large font
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, lngWidth)
        ' A fixed 16 for the first column leaves 24 for the second.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, lngWidth - 16)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        ' A 10-wide first column leaves 30. The two report heading lines below use the same split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, lngWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, lngWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, lngWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, lngWidth - 16)
        ' Two 10-wide value columns leave 20 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, lngWidth - lngSecondValueColWidth - lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, lngSecondValueColWidth)

        ' A 7-wide quantity and two 10-wide values leave 40 - 7 - 20 = 13 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, lngWidth - 7 - lngSecondValueColWidth - lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, lngSecondValueColWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, lngValueWidth)
        ' The wide column sits second, between 8-wide columns: 8 + 16 + 8 + 8 = 40.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, lngWidth - lngValueWidth - lngValueWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, lngValueWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, lngMediaLineTypeWidth)
        ' 4 + 26 + 10 = 40.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, lngWidth - lngMediaLineTypeWidth - lngSecondValueColWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, lngSecondValueColWidth)

        ' Description gets 32, value 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, lngWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, lngValueWidth)

        'up to the whole width
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, lngWidth)
        ' Images and QR codes are also given one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, lngWidth)
        ' A 6-wide price column leaves 34 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, lngWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        'For now
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, lngHalfWidth)
        ' Column 2 is lngWidth - lngHalfWidth rather than lngHalfWidth, so the pair fills the line
        ' even for an odd base width. Here both are 20.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, lngWidth - lngHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, lngHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, lngWidth - lngHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, lngWidth)
        ' Moves 4 positions from the left half to the right: 16 and 24.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, lngHalfWidth - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, lngHalfWidth + 4)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, lngWidth)

        ' MakeEven is applied to 40 - 4 - 8 = 28. Column 2 then takes whatever columns 1 and 3
        ' leave, so the three widths add to 40 whatever value MakeEven returns.
        Dim lngChangeValueWidth As Integer = MakeEven(lngWidth - lngMediaLineTypeWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, lngWidth - (lngMediaLineTypeWidth + lngChangeValueWidth))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, lngChangeValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, lngMediaLineTypeWidth)
        ' Tax items and the following item type reuse the item-line split: 4, 28, 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, lngMediaLineTypeWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, lngWidth - lngMediaLineTypeWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, lngValueWidth)

        ' Three 8-wide value columns leave 16 for the first column. The header line gets identical
        ' widths, so its titles sit over the values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, lngWidth - (lngValueWidth * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, lngWidth - (lngValueWidth * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, lngValueWidth)

        'special lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, lngHalfWidth)
        ' Two halves of 20, with the second taken as the remainder of the first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, lngWidth - lngHalfWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, lngWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, lngValueWidth)

        ' 24 + 8 + 8 = 40.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, lngWidth - (lngValueWidth * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, lngValueWidth)

        ' A literal 21 for the label leaves 19 for the count.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 21)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, lngWidth - 21)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, lngWidth - (lngValueWidth))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, lngValueWidth)
        ' The saving column is 4 wider than a normal value column (12), leaving 28 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, lngWidth - (lngValueWidth + 4))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, lngValueWidth + 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, lngWidth)


        'TA data
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, lngMediaLineTypeWidth)
        ' 4 for the first column, 16 for the third, and 40 - 4 - 16 = 20 between them.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, lngWidth - lngMediaLineTypeWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        'EFT SERVICES
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, lngWidth \ 3)
        ' Each column is 40 \ 3 = 13 by integer division. The remainder of 1 is not given to any
        ' column, which is why these rows total 39.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, lngWidth \ 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, lngWidth \ 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, lngWidth \ 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, lngWidth \ 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, lngWidth \ 3)
        ' The third EFT data line uses two halves and does fill all 40 positions.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, lngHalfWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, lngHalfWidth)

        ' Same shape as eLoyaltyPoints: 24, 8, 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, lngWidth - lngValueWidth - lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, lngValueWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, lngValueWidth)

        'Time attendance
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' The third column takes the remainder after two fixed 12-wide columns: 40 - 24 = 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, lngWidth - 24)

        'report subheading (took it out of javascript so in future if it ever has other lines to be worked out by number of chars in the line it will just fall into the cycle of things)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, lngWidth)
        ' A 6-wide value column leaves 34 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, lngWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region
End Class
