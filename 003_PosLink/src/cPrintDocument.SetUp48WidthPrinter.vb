' Sets up a 48-character printer configuration. MaxWidth is set to 48 first, then SetColWidth is
' called for each line type and column number, with columns counted from 1. Widths come from a few
' local constants and some literal numbers. In most multi-column rows, one column is computed as
' 48 minus the others, so the row fills the line exactly. Rows that print related values share the
' same split, so their columns stack under each other. The method changes only the passed
' configuration and keeps no state of its own.
Imports System.Drawing.Printing


Partial Public Class cPrintDocument


#Region "Paper Width Options"

    ''' <summary>
    ''' Fills objConfig with the column widths for every line type on a 48-character printer. Each
    ''' multi-column row is built so its widths add up to MaxWidth. A flexible column takes whatever
    ''' the fixed columns leave, so it shrinks or grows with MAX_CHARS_ONE_LINE.
    ''' </summary>
    Private Sub SetUp48WidthPrinter(ByRef objConfig As cPrinterConfig)
        ' Every full-width and flexible column is derived from this. Literal widths further down
        ' (20, 16, 12, 11, 10, 9, 7, 6) stay fixed, so a smaller line width must still exceed the
        ' literals in each row.
        Dim MAX_CHARS_ONE_LINE As Integer = 48
        ' VB "/" gives a Double, so CInt converts it back. For 48 this is exactly 24.
        Dim MAX_CHARS_TWO_EQUAL As Integer = CInt(MAX_CHARS_ONE_LINE / 2)
        ' Used as the width of most right-hand value columns, not only times.
        Dim TIME_WIDTH As Integer = 8
        ' Width of the leading quantity column in item, total, media, loyalty card and tax rows.
        ' SHORT_QTY below copies it, so changing this moves all of those rows together.
        Dim QUANTITY_WIDTH As Integer = 4
        ' Used for the two voucher columns, the value columns of both standard report detail rows
        ' and the last column of the text journal line.
        Dim CURRENCY_WIDTH As Integer = 10
        Dim ONE_QUATER As Integer = CInt(MAX_CHARS_ONE_LINE / 4)

        ' Set to the same 48 that the column sums below are checked against.
        objConfig.MaxWidth = MAX_CHARS_ONE_LINE
        ' Single-column types take the whole 48 characters, and only column 1 is set for them
        ' here.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, MAX_CHARS_ONE_LINE)
        ' Two currency columns, 20 characters in all, instead of the full 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, CURRENCY_WIDTH)
        ' Raw data is one full-width column, like the default line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, MAX_CHARS_ONE_LINE)
        ' A blank line gets one column of width 1 rather than the full width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)
        ' 20 + 28 = 48. The first column is a literal 20, and the second takes the remainder.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, MAX_CHARS_ONE_LINE - 20)
        'Multi column types
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, MAX_CHARS_ONE_LINE - 10)
        ' With column 1 above, 38 + 10 = 48. The literal 10 is not tied to CURRENCY_WIDTH, so
        ' changing that constant leaves this row alone.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)
        ' 36 + 12 = 48, a fixed 12-character right column after a flexible first one.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, MAX_CHARS_ONE_LINE - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)
        ' 39 + 9 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, MAX_CHARS_ONE_LINE - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)
        ' Header text, duplicate, gift and footer rows are each one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, MAX_CHARS_ONE_LINE)
        ' Item rows start with the 4-character quantity column. Column 3 uses TIME_WIDTH as the
        ' value width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, QUANTITY_WIDTH)
        ' 4 + 36 + 8 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, MAX_CHARS_ONE_LINE)
        ' Only two columns carry text: 4 for the quantity, then 44 for the rest. This differs from
        ' the three-column item line above.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH)
        ' Columns 3 to 7 get zero width, so columns 1 and 2 (4 + 44) take the whole line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)
        ' 40 + 8 = 48. The instruction text is followed by an 8-character right column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, MAX_CHARS_ONE_LINE)
        ' The 4-character first column matches the quantity column of the item and total rows. The
        ' second column takes the other 44.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH)
        ' Total rows use a 16-character value column, twice TIME_WIDTH, rather than the item
        ' line's 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, QUANTITY_WIDTH)
        ' 4 + 28 + 16 = 48. SubTotal, BillTotal and Media lines use the same split, so their value
        ' columns line up.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, QUANTITY_WIDTH)
        ' 4 + 36 + 8 = 48, the same split as the item line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, MAX_CHARS_ONE_LINE - TIME_WIDTH - QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, TIME_WIDTH)
        ' Shares the total line's three widths column for column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, TIME_WIDTH * 2)
        ' Only two columns here, 4 + 44 = 48, so this total row has no separate 16-character value
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, TIME_WIDTH * 2)
        ' 4 + 44 = 48, the same two-column split as the total-to-pay line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH)
        ' 20 + 28 = 48, the same split as the clerk and till header line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, MAX_CHARS_ONE_LINE - 20)
        ' 8 + 40 = 48. The 8 is a literal, so it does not follow TIME_WIDTH if that constant
        ' changes.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, MAX_CHARS_ONE_LINE - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' 11 + 30 + 7 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, MAX_CHARS_ONE_LINE - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, MAX_CHARS_ONE_LINE)
        ' 38 + 10 = 48, the same split as the stock count item.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, MAX_CHARS_ONE_LINE - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)
        ' 32 + 8 + 8 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, TIME_WIDTH)
        ' 4 + 36 + 8 = 48, the item line's split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, MAX_CHARS_ONE_LINE - TIME_WIDTH - QUANTITY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, TIME_WIDTH)
        'Report Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, MAX_CHARS_ONE_LINE - 11 - 11 - 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 11)

        ' 28 + 10 + 10 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, MAX_CHARS_ONE_LINE - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 10)
        ' Repeats the first open tracks line's 28 + 10 + 10 split, so its columns sit under that
        ' line's columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, MAX_CHARS_ONE_LINE - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, MAX_CHARS_ONE_LINE)
        ' 28 + 20 = 48. Column 1 matches the other open tracks lines, and column 2 spans their two
        ' 10-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, MAX_CHARS_ONE_LINE - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, MAX_CHARS_ONE_LINE)
        ' 16 + 32 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, MAX_CHARS_ONE_LINE - 16)

        ' Signature, offset heading and second title lines all use a literal 10-character first
        ' column and 38 for the rest.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, MAX_CHARS_ONE_LINE - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, MAX_CHARS_ONE_LINE - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, MAX_CHARS_ONE_LINE - 10)
        ' 16 + 32 = 48, the same split as the closed tables detail line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, MAX_CHARS_ONE_LINE - 16)
        ' 28 + 10 + 10 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, MAX_CHARS_ONE_LINE - CURRENCY_WIDTH - CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, CURRENCY_WIDTH)
        ' 21 + 7 + 10 + 10 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, MAX_CHARS_ONE_LINE - 7 - CURRENCY_WIDTH - CURRENCY_WIDTH)
        ' A 7-character quantity column, wider than QUANTITY_WIDTH, sits between the description
        ' and the two currency columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, TIME_WIDTH)
        ' 8 + 24 + 8 + 8 = 48. The description sits in column 2, not column 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, MAX_CHARS_ONE_LINE - TIME_WIDTH - TIME_WIDTH - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, QUANTITY_WIDTH)
        ' 4 + 34 + 10 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - CURRENCY_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, CURRENCY_WIDTH)
        ' 40 + 8 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, TIME_WIDTH)

        ' Table, track number, tab, web order, room, image and QR code lines each get one
        ' full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, MAX_CHARS_ONE_LINE)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, MAX_CHARS_ONE_LINE)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, MAX_CHARS_ONE_LINE)
        ' 42 + 6 = 48: a flexible first column, then a literal 6-character second column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, MAX_CHARS_ONE_LINE - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)
        ' Split into two halves of 24. Column 2 is computed as the remainder, so the row still
        ' sums to 48 if the half were rounded.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, MAX_CHARS_TWO_EQUAL)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, MAX_CHARS_ONE_LINE - MAX_CHARS_TWO_EQUAL)
        ' The same 24 + 24 split as the table line with covers above.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, MAX_CHARS_TWO_EQUAL)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, MAX_CHARS_ONE_LINE - MAX_CHARS_TWO_EQUAL)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, MAX_CHARS_ONE_LINE)
        ' Unequal halves, 20 + 28 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, MAX_CHARS_TWO_EQUAL - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, MAX_CHARS_TWO_EQUAL + 4)

        ' Bill number, covers, seat area, delivery location and track name are each one full-width
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, MAX_CHARS_ONE_LINE)

        'Define 1 column
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, MAX_CHARS_ONE_LINE)

        ' Same value as QUANTITY_WIDTH.
        Dim SHORT_QTY As Integer = QUANTITY_WIDTH
        ' 48 - 4 - 8 = 36.
        Dim CHANGE_VALUE_WIDTH As Integer = MAX_CHARS_ONE_LINE - SHORT_QTY - TIME_WIDTH
        ' The change line's column 3 uses MakeEven applied to 36, not 36 itself. Columns 2 and 3
        ' below both read this value.
        Dim CHANGE_VALUE_EVEN_WIDTH As Integer = MakeEven(CHANGE_VALUE_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, SHORT_QTY)
        ' Column 2 takes whatever columns 1 and 3 leave. The row therefore sums to 48 whatever
        ' MakeEven returns, as long as that is no more than 44.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, MAX_CHARS_ONE_LINE - (SHORT_QTY + CHANGE_VALUE_EVEN_WIDTH))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, CHANGE_VALUE_EVEN_WIDTH)

        ' 4 + 36 + 8 = 48, the item line's split, so tax values sit under item values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, SHORT_QTY)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, MAX_CHARS_ONE_LINE - SHORT_QTY - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, TIME_WIDTH)

        ' The same 4 + 36 + 8 split as the item and tax rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, SHORT_QTY)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, MAX_CHARS_ONE_LINE - SHORT_QTY - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, TIME_WIDTH)

        ' 24 + 8 + 8 + 8 = 48. eTaxHeaderNew below uses the same widths, so headings sit over
        ' their values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, TIME_WIDTH)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, TIME_WIDTH)

        'Givex Gift Cards
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, MAX_CHARS_TWO_EQUAL)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, MAX_CHARS_ONE_LINE - MAX_CHARS_TWO_EQUAL)

        'Playlink
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, TIME_WIDTH)
        ' 32 + 8 + 8 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, TIME_WIDTH)

        ' 23 + 25 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 23)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, MAX_CHARS_ONE_LINE - 23)

        ' 40 + 8 = 48, the same split as the description-then-value line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, TIME_WIDTH)

        ' 36 + 12 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, MAX_CHARS_ONE_LINE - (TIME_WIDTH + 4))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, TIME_WIDTH + 4)

        ' The VAT number and loyalty message are full-width single columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, MAX_CHARS_ONE_LINE)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, MAX_CHARS_ONE_LINE)

        ' The last column here is a literal 16, which equals TIME_WIDTH * 2 today but does not
        ' change with it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, QUANTITY_WIDTH)
        ' 4 + 28 + 16 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, MAX_CHARS_ONE_LINE - QUANTITY_WIDTH - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        'SERVICE Payment Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, MAX_CHARS_ONE_LINE / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, MAX_CHARS_ONE_LINE / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, MAX_CHARS_ONE_LINE / 3)
        ' Uses the same three 16-character columns as the first line, so its values sit under that
        ' line's values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, MAX_CHARS_ONE_LINE / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, MAX_CHARS_ONE_LINE / 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, MAX_CHARS_ONE_LINE / 3)
        ' 48 / 2 gives two columns of 24, converted implicitly like the thirds above.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, MAX_CHARS_ONE_LINE / 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, MAX_CHARS_ONE_LINE / 2)

        ' 32 + 8 + 8 = 48.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, MAX_CHARS_ONE_LINE - TIME_WIDTH - TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, TIME_WIDTH)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, TIME_WIDTH)

        ' Two fixed 12-character columns come first, so only the third column changes with the
        ' line width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' 12 + 12 + 24 = 48. The last column takes the remainder.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, MAX_CHARS_ONE_LINE - 12 - 12)

        ' The report sub-heading is one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, MAX_CHARS_ONE_LINE)
        ' 42 + 6 = 48, the same split as the PLU label price line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, MAX_CHARS_ONE_LINE - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

End Class
