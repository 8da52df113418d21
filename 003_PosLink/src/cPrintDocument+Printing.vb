' Fills one printer configuration with the column layout of every line type for a 32-character
' printer: it sets MaxWidth, then makes one SetColWidth call per column, passing the line type,
' the column number and a width. The widths come from the local lngWidth and a few fixed sizes,
' and most layouts define one column as lngWidth minus the others so that the row totals 32. The
' calls write to objConfig and never read back from it, so their order does not change the result.
' The only other call is MakeEven, whose result sizes the change line. objConfig is changed only
' through its members and is never reassigned, so the caller's reference still points at the same
' object afterwards.
Partial Public Class cPrintDocument

    ''' <summary>
    ''' Sets the column widths for every line type on a 32-character printer. Column numbers start
    ''' at 1. Most layouts keep the fixed columns and make one text column take the rest, so each
    ''' line adds up to lngWidth.
    ''' </summary>
    Private Sub SetUp32WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' The remainder columns below are computed from lngWidth. Changing it resizes them, while
        ' every literal and the small and tiny sizes stay fixed.
        Dim lngWidth As Integer = 32
        ' CInt is exact here because 32 divides evenly by 2 and by 4. A width that doesn't divide
        ' evenly would be rounded, not truncated.
        Dim lngColWidthMedium As Integer = CInt(lngWidth / 2) '16 chars
        ' A fixed literal that is not derived from lngWidth. On a different width the 8-wide value
        ' columns keep their size and only the remainder columns change.
        Dim lngColWidthSmall As Integer = 8
        ' A fixed 4-character leading column, used as column 1 on item, total, media and similar
        ' lines. Like the small width it does not follow lngWidth.
        Dim lngColWidthTiny As Integer = 4
        ' Report detail lines use this value for their value columns, not lngColWidthSmall, so
        ' those columns are 10 wide rather than 8.
        Dim lngOverridenColWidthForDRS As Integer = 10
        Dim lngColWidthQuarter As Integer = CInt(lngWidth / 4) '8 chars 

        ' MaxWidth is a literal, not lngWidth. If the printer width changes, both this value and
        ' lngWidth must change, or the column sums below stop matching MaxWidth.
        objConfig.MaxWidth = 32

        ' Single-column line types get lngWidth as column 1, so their text can use the whole row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, lngWidth)

        ' The two voucher columns are fixed at 10 each, 20 in total. Neither depends on lngWidth,
        ' so a change of width leaves them unchanged.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

        ' A raw data line is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, lngWidth)

        ' A blank line has a single column 1 character wide.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

        ' 17 + 15 = 32. Only the first column is fixed.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, lngWidth - 17)

        ' The stock count item is 22 + 10 = 32, with the last 10 characters kept for the count.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, lngWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

        ' The clerk-and-time line is 20 + 12 = 32, with the fixed 12 in column 2.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, lngWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        ' 23 + 9 = 32. The date takes the rest.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, lngWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)
        ' The header text line is one column of the full 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, lngWidth)

        ' Item line column 1 is the tiny width, 4 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, lngColWidthTiny)
        ' Item line is 4 + 20 + 8 = 32. The middle column shrinks if the tiny or small width
        ' grows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, lngWidth - lngColWidthTiny - lngColWidthSmall)
        ' Item line column 3 is the small width, 8, which is the value column that column 2's
        ' remainder makes room for.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, lngColWidthSmall)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, lngWidth)

        ' The kitchen item line is split 4 + 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, lngWidth - lngColWidthTiny)
        ' Columns 3 to 7 are set to zero, so columns 1 and 2 (4 + 28) take all 32 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        ' The delivery instruction line is 24 + 8, with the text taking what the 8-wide column
        ' leaves.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, lngWidth - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, lngColWidthSmall)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, lngWidth)

        ' Part-dashes is split 4 + 28, matching the tiny first column of item and total lines,
        ' while full-dashes is one 32 column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, lngWidth - lngColWidthTiny)

        ' Total line column 1 is 4 wide, the same as the item line, so the leading columns line
        ' up.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, lngColWidthTiny)
        ' Total line is 4 + 12 + 16 = 32. The amount column is twice the small width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, lngWidth - lngColWidthTiny - (lngColWidthSmall * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, lngColWidthSmall * 2)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, lngColWidthTiny)
        ' 4 + 20 + 8 = 32, the same split as an item line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, lngWidth - lngColWidthSmall - lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, lngColWidthSmall)

        ' The subtotal line uses the same 4 + 12 + 16 split as the total line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, lngWidth - lngColWidthTiny - (lngColWidthSmall * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, lngColWidthSmall * 2)

        ' The total-to-pay line has only two columns, 4 + 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, lngWidth - lngColWidthTiny)

        ' The bill total line repeats the 4 + 12 + 16 total layout.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, lngWidth - lngColWidthTiny - (lngColWidthSmall * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, lngColWidthSmall * 2)

        ' Media lines use the 4 + 12 + 16 total layout, so media amounts sit under the total
        ' amounts.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, lngWidth - lngColWidthTiny - (lngColWidthSmall * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, lngColWidthSmall * 2)

        ' The guest media line is 4 + 28 with no amount column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, lngWidth - lngColWidthTiny)

        ' The deposit statement line is 20 + 12, with the fixed 20 first.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, lngWidth - 20)

        ' The tax ID line is 8 + 24. The 8 is a literal, not lngColWidthSmall, so it stays 8 if
        ' the small width changes.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, lngWidth - 8)

        ' Room statement column 1 is a fixed 11. Column 2 is the remainder and column 3 is a fixed
        ' 7.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' Room statement line is 11 + 14 + 7 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, lngWidth - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

        ' The loyalty name line uses one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, lngWidth)

        ' The room summary is 22 + 10 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, lngWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        ' 32 - 8 - 8 leaves 16 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, lngWidth - lngColWidthSmall - lngColWidthSmall)
        ' Loyalty points columns 2 and 3 are each the small width, 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, lngColWidthSmall)

        ' The loyalty card points line uses the item line split, 4 + 20 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, lngWidth - lngColWidthSmall - lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, lngColWidthSmall)

        ' 32 - 18 leaves 14 for the first column, followed by three 6-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, lngWidth - 6 - 6 - 6)
        ' The three value columns are literal 6s, not taken from the small width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

        ' 20 + 6 + 6 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, lngWidth - 12)
        ' The two 6-wide columns here make up the 12 that column 1 leaves.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

        ' 16 + 10 + 6 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, lngWidth - 16)
        ' A fixed 10 followed by a fixed 6 make up the 16 that column 1 leaves.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, lngWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)

        ' The closed tables header is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, lngWidth)

        ' The closed tables detail line is 16 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, lngWidth - 16)

        ' The signature, offset heading and report title lines all use a 10 + 22 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, lngWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, lngWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, lngWidth - 10)

        ' The fixed-16-then-value line is 16 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, lngWidth - 16)

        ' 32 - 10 - 10 leaves 12 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, lngWidth - lngOverridenColWidthForDRS - lngOverridenColWidthForDRS)
        ' The two value columns use the overridden width of 10, which makes up the 20 that column
        ' 1 leaves.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, lngOverridenColWidthForDRS)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, lngOverridenColWidthForDRS)

        ' 32 - 7 - 10 - 10 leaves 5 for the description, followed by 7 for quantity and 10 for
        ' each of the two values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, lngWidth - 7 - lngOverridenColWidthForDRS - lngOverridenColWidthForDRS)
        ' The quantity column is a fixed 7, between the 5-wide description and the two 10-wide
        ' values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, lngOverridenColWidthForDRS)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, lngOverridenColWidthForDRS)

        ' Column 1 uses the small width, and the remainder column 2 comes out equal to it at this
        ' width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, lngColWidthSmall)
        ' 8 + 8 + 8 + 8. The second column gets 32 - 24 = 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, lngWidth - lngColWidthSmall - lngColWidthSmall - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, lngColWidthSmall)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, lngColWidthTiny)
        ' 4 + 18 + 10 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, lngWidth - lngColWidthTiny - 10)
        ' The journal value column is a fixed 10, not the small width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

        ' Description-left-value-right is 24 + 8, with the value in the last 8 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, lngWidth - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, lngColWidthSmall)

        ' Table, track number, tab, web order and room number lines are each one full-width
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, lngWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, lngWidth)

        ' Image and QR code lines get one full-width column like text lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, lngWidth)

        ' The roll-next label and PLU label text lines each use one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, lngWidth)

        ' The PLU label description and price line is 26 + 6, with the price in a fixed 6 at the
        ' end.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, lngWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Half-and-half split: 16 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, lngColWidthMedium)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, lngWidth - lngColWidthMedium)

        ' The tab-with-covers line matches the table-with-covers 16 + 16 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, lngColWidthMedium)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, lngWidth - lngColWidthMedium)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, lngWidth)

        ' Medium width shifted by 4 gives 12 + 20 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, lngColWidthMedium - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, lngColWidthMedium + 4)

        ' Bill number, covers, seat area, delivery location, track name, voucher and raw
        ' no-convert lines are each one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, lngWidth)

        ' The argument here is 32 - 4 - 8 = 20. Column 2 of eChangeLine takes whatever MakeEven
        ' leaves, so the three change-line columns add up to lngWidth whatever value MakeEven
        ' returns.
        Dim lngColWidth3IfFoundin4Col As Integer = MakeEven(lngWidth - lngColWidthTiny - lngColWidthSmall)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, lngColWidthTiny)
        ' Column 2 is the remainder, so the line keeps its full width when column 3 comes back
        ' even.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, lngWidth - (lngColWidthTiny + lngColWidth3IfFoundin4Col))
        ' Column 3 gets the MakeEven result.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, lngColWidth3IfFoundin4Col)

        ' The tax item line uses the item line split, 4 + 20 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, lngWidth - lngColWidthTiny - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, lngColWidthSmall)

        ' DRS item lines use the same 4 + 20 + 8 split as item lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, lngColWidthTiny)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, lngWidth - lngColWidthTiny - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, lngColWidthSmall)

        ' 32 - 24 leaves 8, so each of the four tax columns is 8 wide.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, lngWidth - (lngColWidthSmall * 3))
        ' The three tax value columns are each the small width, 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, lngColWidthSmall)

        ' Kept the same as eTaxItemNew so that headings sit over their tax values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, lngWidth - (lngColWidthSmall * 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, lngColWidthSmall)

        ' The Givex header is 16 + 16, with column 1 at the medium width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, lngColWidthMedium)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, lngWidth - lngColWidthMedium)

        ' The guest line is 24 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, lngWidth - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, lngColWidthSmall)

        ' The guest check-in line is 16 + 8 + 8, with the text taking what the two small columns
        ' leave.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, lngWidth - (lngColWidthSmall * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, lngColWidthSmall)

        ' 15 + 17 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 15)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, lngWidth - 15)
        ' The text-value line is 24 + 8, the same as description-left-value-right.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, lngWidth - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, lngColWidthSmall)

        ' 20 + 12 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, lngWidth - (lngColWidthSmall + 4))
        ' The saving column is the small width plus 4, which gives 12.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, lngColWidthSmall + 4)

        ' The VAT number and loyalty message lines are each one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, lngWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, lngWidth)

        ' The job code line starts with the tiny 4-wide column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, lngColWidthTiny)
        ' 4 + 12 + 16 = 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, lngWidth - lngColWidthTiny - 16)
        ' The last column is a fixed 16, twice the small width but written as a literal.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        ' The "/" operator divides as Double and CInt rounds to the nearest whole number, so
        ' CInt(32 / 3) turns 10.67 into 11. The first two columns get 11 and the third takes
        ' the remaining 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(lngWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(lngWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, lngWidth - (CInt(lngWidth / 3) * 2))

        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(lngWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(lngWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, lngWidth - (CInt(lngWidth / 3) * 2))

        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(lngWidth / 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, CInt(lngWidth / 2))

        ' The report title with two values is 16 + 8 + 8, the same as the loyalty points layout.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, lngWidth - lngColWidthSmall - lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, lngColWidthSmall)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, lngColWidthSmall)

        ' 12 + 12 + 8 = 32. The last column is whatever the two fixed 12s leave.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' The last column is lngWidth minus 24, so it is the only one that follows a change of
        ' width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, lngWidth - 24)

        ' The report subheading is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, lngWidth)

        ' The report description-then-value line is 26 + 6, the same as the PLU description and
        ' price line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, lngWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

End Class
