' Builds the column layout for a 33-character-wide receipt printer by filling a cPrinterConfig
' passed in by the caller. It sets the overall MaxWidth, then calls SetColWidth once per column
' for each cPrintDocLine line type, numbering the columns from 1. Most layouts fix the narrow
' columns (quantity, prices, times) and give the description column the remaining width, so each
' row adds up to the 33-character width. Because the remainder columns are written as
' ciPrinterWidth minus the fixed ones, changing the width constant resizes the description columns
' and leaves the fixed ones as they are.
Imports System.Drawing.Printing
Imports PosLink.cReportData
Imports PosLink.cPrintDocument
Imports PosLink.cPrinters
Imports System.Net.Mail
Imports System.Drawing

Partial Public Class cPrintDocument

#Region " Variables "

    ''' <summary>
    ''' Character count per printed line for this layout. SetUp33WidthPrinter uses it as its working
    ''' width and writes it into MaxWidth.
    ''' </summary>
    Private Const DEFAULT_PRINTER_WIDTH_33 As Integer = 33


#End Region

#Region " Properties "

#End Region

#Region " Methods "

#Region " Column/Row Widths "

#Region "33"
    ''' <summary>
    ''' Writes into the config object it is given rather than creating a new one, so the caller's
    ''' cPrinterConfig holds the layout once this returns. It has no branches, and every line type
    ''' it touches gets its widths from constants or from fixed arithmetic on them.
    ''' </summary>
    Private Sub SetUp33WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' Every derived width below is computed from this value, so changing
        ' DEFAULT_PRINTER_WIDTH_33 moves all the remainder columns together.
        Const ciPrinterWidth As Integer = DEFAULT_PRINTER_WIDTH_33
        ' 33 / 2 is the Double 16.5, and CInt rounds halves to the nearest even number, so this
        ' evaluates to 16, not 17. The split layouts that use it give the extra character to their
        ' second column (16 + 17).
        Const iPrinterWidthHalf As Integer = CInt(ciPrinterWidth / 2)
        ' Standard width of a price or value column. Several layouts use it twice (16) for totals,
        ' or three times (24) for the tax grids.
        Const iColTwoWidthPrice As Integer = 8
        ' Narrow leading column, 4 characters, shared by item, total, media and journal layouts as
        ' the first column.
        Const iColOneWidth As Integer = 4
        Const iColTaxCodeWidth As Integer = 10
        ' CInt(33 / 4) = CInt(8.25) = 8.
        Const iColVatNoWidth As Integer = CInt(ciPrinterWidth / 4)

        'max no of chars on printer (coloumns)
        objConfig.MaxWidth = ciPrinterWidth

        'Lines of data
        'Description width
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, ciPrinterWidth)

        ' These line types have a single column and take the whole width. Column 1 at
        ' ciPrinterWidth is the pattern for plain text rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, ciPrinterWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, ciPrinterWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, ciPrinterWidth)
        'Garlarex Voucher
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        ' Both columns are fixed at 10, so this layout spans 20 of the 33 characters no matter
        ' what the printer width is.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)
        'raw data
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, ciPrinterWidth)

        'Blank line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)
        'Headers - clerk, till, description
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
        ' Header columns are 17 and 33 - 17 = 16 characters wide.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, ciPrinterWidth - 17)
        'Stock count item
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, ciPrinterWidth - 10)
        ' The item text gets 23 characters, and the last 10 are kept for the right-hand value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)
        'Headers - kp clerk and time
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, ciPrinterWidth - 12)
        ' 21 + 12. The right-hand column is fixed at 12 and the left one takes whatever is left.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)
        'Header Date Transtime
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, ciPrinterWidth - 9)
        ' 24 + 9. The 9-character second column is fixed, and the first absorbs any change in
        ' width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)
        'Header - Text
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, ciPrinterWidth)
        'Duplicate receipt line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, ciPrinterWidth)
        'Gift receipt line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, ciPrinterWidth)
        'Footer - Text
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, ciPrinterWidth)

        'Items
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, iColOneWidth)
        ' Description column = 33 - 4 - 8 = 21, so an item row is laid out as 4 + 21 + 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, ciPrinterWidth - iColOneWidth - iColTwoWidthPrice)
        ' Price column, 8 characters, the same width as the price columns on the tax and DRS item
        ' rows so their values line up.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, iColTwoWidthPrice)
        'Print test line (inc checks for printer char count)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, ciPrinterWidth)
        'KP items
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, iColOneWidth)
        ' Quantity column 4 plus text column 29 fills the line, so the columns that follow get
        ' nothing.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, ciPrinterWidth - iColOneWidth)
        ' Columns 3 to 7 are registered with width 0. The KP item type therefore has seven columns
        ' defined, but only the first two take any printed space.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)                                                          'added for kp events icols
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        'Delivery instructions lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, ciPrinterWidth - iColTwoWidthPrice)
        ' Instruction text 25 + value 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, iColTwoWidthPrice)
        'Additional text/wrap lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, ciPrinterWidth)

        'Dashes lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, ciPrinterWidth)
        ' Two columns, 4 + 29. The same split as KP items, so the dashes can start after the
        ' quantity column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, iColOneWidth)
        ' 33 - 4 = 29.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, ciPrinterWidth - iColOneWidth)

        'Total lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, iColOneWidth)
        ' 33 - (4 + 16) = 13 characters for the label. The value column is a double price width so
        ' that larger totals fit.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, ciPrinterWidth - (iColOneWidth + (iColTwoWidthPrice * 2)))
        ' Double price width, 16, so a total row is 4 + 13 + 16 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, iColTwoWidthPrice * 2)
        'Refunds lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, iColOneWidth)
        ' 33 - (8 + 4) = 21. This has the same shape as an item row, not the wider total row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, ciPrinterWidth - (iColTwoWidthPrice + iColOneWidth))
        ' Single price width, 8, so refund amounts line up under item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, iColTwoWidthPrice)

        ' The same 4 / 13 / 16 split as eTotalLine, so subtotal and total values line up.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, iColOneWidth)
        ' 33 - (4 + 16) = 13.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, ciPrinterWidth - (iColOneWidth + (iColTwoWidthPrice * 2)))
        ' 16 characters for the subtotal value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, iColTwoWidthPrice * 2)
        'Total to pay
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, iColOneWidth)
        ' Only two columns, 4 + 29. No separate value column is defined for this line type.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, ciPrinterWidth - iColOneWidth)

        'Bill Totals.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, iColOneWidth)
        ' Bill totals use the same 4 / 13 / 16 layout as the other total rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, ciPrinterWidth - (iColOneWidth + (iColTwoWidthPrice * 2)))
        ' 16-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, iColTwoWidthPrice * 2)

        'Media Lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, iColOneWidth)
        ' Media rows also split 4 / 13 / 16, so tender amounts line up with totals.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, ciPrinterWidth - (iColOneWidth + (iColTwoWidthPrice * 2)))
        ' Double price width for the media amount.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, iColTwoWidthPrice * 2)
        ' The guest variant drops the value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, iColOneWidth)
        ' 4 + 29, matching eTotalToPayLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, ciPrinterWidth - iColOneWidth)

        'Deposit Taken Statement line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        ' 20 + 13. The fixed 20-character label column leaves 13 characters for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, ciPrinterWidth - 20)

        'TaxID Nos
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        ' 8-character label, 25 characters for the tax ID itself.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, ciPrinterWidth - 8)

        'Room Statement Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        ' 33 - 11 - 7 = 15 for the middle column, giving 11 + 15 + 7.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, ciPrinterWidth - 11 - 7)
        ' The fixed 7-character right-hand column closes the room statement row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

        'Loyalty Name Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, ciPrinterWidth)

        'Room summary
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, ciPrinterWidth - 10)
        ' 23 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        'loyalty card points
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, ciPrinterWidth - iColTwoWidthPrice - iColTwoWidthPrice)
        ' 33 - 8 - 8 = 17 for the label, followed by two 8-character value columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, iColTwoWidthPrice)
        ' 17 + 8 + 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, iColTwoWidthPrice)

        'Lp standard
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, iColOneWidth)
        ' 33 - 8 - 4 = 21. The same shape as an item row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, ciPrinterWidth - iColTwoWidthPrice - iColOneWidth)
        ' 8-character points column, in the same place as item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, iColTwoWidthPrice)

        'Report lines
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, ciPrinterWidth - 18)
        ' Three 6-character numeric columns take 18 characters, leaving 15 for the label (15 + 6 +
        ' 6 + 6).
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
        ' The 6-character numeric columns here are narrower than a price column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
        ' Fourth column, 6 characters. The row totals 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

        ' 21 + 6 + 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, ciPrinterWidth - 12)
        ' Two fixed 6-character columns follow the label.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        ' Together the two 6-character columns take 12 characters, which is what was subtracted
        ' above.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

        ' 33 - 16 = 17, leaving room for a 10-character and a 6-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, ciPrinterWidth - 16)
        ' 17 + 10 + 6 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        ' Final 6-character column of the second open-tracks row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

        ' The third open-tracks row is one full-width text column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, ciPrinterWidth)

        ' 17 + 16. This row has a wider second column than the other open-tracks rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, ciPrinterWidth - 16)
        ' Fixed at 16, the same as the double price width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)

        'LN 25202 - 25321 - added closed tables
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, ciPrinterWidth)

        ' 16-character first column and 17 for the rest.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        ' 33 - 16 = 17.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, ciPrinterWidth - 16)

        ' Signature rows split 10 + 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        ' 33 - 10 = 23 characters are left for the signing area.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, ciPrinterWidth - 10)

        ' Offset headings indent by a fixed 10 characters, and the text uses the remaining 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        ' 33 - 10 = 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, ciPrinterWidth - 10)
        'Report 2 title line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        ' The same 10 + 23 split as the offset heading.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, ciPrinterWidth - 10)

        'fix16 then value
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        ' Fixed 16-character label and a 17-character value, as the line type name describes.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, ciPrinterWidth - 16)

        ' 33 - 10 - 10 = 13 for the description, then two 10-character value columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, ciPrinterWidth - 10 - 10)
        ' 13 + 10 + 10 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, 10)
        ' Second 10-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, 10)

        ' 33 - 7 - 10 - 10 = 6. The description column here is only 6 characters wide because the
        ' quantity and two value columns take 27.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, ciPrinterWidth - 7 - 10 - 10)
        ' 7-character quantity column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        ' First of two 10-character value columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, 10)
        ' 6 + 7 + 10 + 10 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, 10)

        ' Four-column detail: 8, then the remainder, then 8 and 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, 8)
        ' 33 - 24 = 9 for the second column, so the row is 8 + 9 + 8 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, ciPrinterWidth - 8 - 8 - 8)
        ' Third column, 8 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, 8)
        ' Last 8-character column, completing 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, 8)

        'text journal line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, iColOneWidth)
        ' 33 - 4 - 10 = 19, giving journal rows a 4 + 19 + 10 layout.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, ciPrinterWidth - iColOneWidth - 10)
        ' The value column is fixed at 10, wider than a price column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

        'desc left value right line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, ciPrinterWidth - iColTwoWidthPrice)
        ' 25 + 8: description on the left, value in a price-width column on the right.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, iColTwoWidthPrice)

        'table line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, ciPrinterWidth)

        'track number line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, ciPrinterWidth)

        'tab line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, ciPrinterWidth)

        'web order line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, ciPrinterWidth)

        'room number line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, ciPrinterWidth)

        'images
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, ciPrinterWidth)

        'QR codes
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, ciPrinterWidth)
        ' Roll-next-label rows take the full width as one column, like the QR code rows above.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, ciPrinterWidth)

        'PLU label text line
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, ciPrinterWidth)

        ' 27 + 6 on label prints, so the description gets most of the line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, ciPrinterWidth - 6)
        ' 6-character price column for labels.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        'table line with covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, iPrinterWidthHalf)
        ' 33 - 16 = 17, so the second half gets the character lost when 16.5 was rounded down.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, ciPrinterWidth - iPrinterWidthHalf)

        'tab line with covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, iPrinterWidthHalf)
        ' The same 16 + 17 split as the table line with covers.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, ciPrinterWidth - iPrinterWidthHalf)

        'EFT Receipt line 1
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, ciPrinterWidth)

        ' 16 - 4 = 12, which shifts the split four characters left of centre.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, iPrinterWidthHalf - 4)
        ' 16 + 4 = 20, so 12 + 20 = 32. This row is one character short of the full width because
        ' the half-width constant was rounded down.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, iPrinterWidthHalf + 4)

        'bill number
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, ciPrinterWidth)

        'covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, ciPrinterWidth)

        'seat/area with covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, ciPrinterWidth)

        'delivery location
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, ciPrinterWidth)

        'track name
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, ciPrinterWidth)

        ' Voucher rows are one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, ciPrinterWidth)

        'raw data line with no convert 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, ciPrinterWidth)

        'change line 
        Dim icolCahnge3Width As Integer = MakeEven(ciPrinterWidth - iColOneWidth - iColTwoWidthPrice)
        ' Change rows start with the shared 4-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, iColOneWidth)
        ' Column 2 is whatever is left after columns 1 and 3, so the three columns always add up
        ' to 33 whatever MakeEven returns for column 3.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, ciPrinterWidth - (iColOneWidth + icolCahnge3Width))
        ' Column 3 uses the value MakeEven derives from the item row's description width, 33 - 4 -
        ' 8 = 21.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, icolCahnge3Width)

        'TaxItem
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, iColOneWidth)
        ' Tax item rows use the item row layout, 4 + 21 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, ciPrinterWidth - iColOneWidth - iColTwoWidthPrice)
        ' 8-character amount column, in line with item prices.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, iColTwoWidthPrice)

        'DRS Item
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, iColOneWidth)   'These two are the same
        ' DRS item rows repeat the item and tax item split of 4 + 21 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, ciPrinterWidth - iColOneWidth - iColTwoWidthPrice)
        ' 8-character price column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, iColTwoWidthPrice)

        'New Tax Item for Utax region
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, ciPrinterWidth - (iColTwoWidthPrice * 3))
        ' First of three price-width columns. 9 + 8 + 8 + 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, iColTwoWidthPrice)
        ' Second 8-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, iColTwoWidthPrice)
        ' Third 8-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, iColTwoWidthPrice)

        'New Heading tax line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, ciPrinterWidth - (iColTwoWidthPrice * 3))
        ' First heading column, 8 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, iColTwoWidthPrice)
        ' Second heading column, 8 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, iColTwoWidthPrice)
        ' Third heading column, 8 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, iColTwoWidthPrice)

        'LN - 27875 - center Givex header
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, iPrinterWidthHalf)
        ' 16 + 17, the same half-width split used for the covers lines.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, ciPrinterWidth - iPrinterWidthHalf)

        'LN - 27485 Playlink Guest Line

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, ciPrinterWidth - iColTwoWidthPrice)
        ' 25 + 8: guest text, then a price-width value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, iColTwoWidthPrice)

        'LN - 28265 Playlink Guest and Checkin Line

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, ciPrinterWidth - (iColTwoWidthPrice * 2))
        ' 33 - 16 = 17, followed by two 8-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, iColTwoWidthPrice)
        ' 17 + 8 + 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, iColTwoWidthPrice)

        ' 16-character label, 17 characters for the count.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 16)
        ' 33 - 16 = 17.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, ciPrinterWidth - 16)

        ' 25 + 8, the same as the description-left, value-right row.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, ciPrinterWidth - iColTwoWidthPrice)
        ' 8-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, iColTwoWidthPrice)

        ' 33 - (8 + 4) = 21. The value column is widened by 4 characters beyond a normal price.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, ciPrinterWidth - (iColTwoWidthPrice + 4))
        ' 12-character saving amount, so 21 + 12 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, iColTwoWidthPrice + 4)

        ' VAT number rows take one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, ciPrinterWidth)

        ' Loyalty messages take one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, ciPrinterWidth)

        ' LN - 33133 T&A Clerk Desc and job code
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, iColOneWidth)
        ' 33 - 4 - 16 = 13 for the clerk description, between a 4-character lead column and a
        ' 16-character job code.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, ciPrinterWidth - iColOneWidth - 16)
        ' 4 + 13 + 16 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        ' CInt(33 / 3) = 11, so three equal columns exactly fill the line. These widths are
        ' calculated at run time, not held in constants.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(ciPrinterWidth / 3))
        ' Second 11-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(ciPrinterWidth / 3))
        ' Third 11-character column: 11 + 11 + 11 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, CInt(ciPrinterWidth / 3))

        ' The second EFT data row uses the same three 11-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(ciPrinterWidth / 3))
        ' Second 11-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(ciPrinterWidth / 3))
        ' Third 11-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, CInt(ciPrinterWidth / 3))

        ' CInt(33 / 2) rounds 16.5 to 16, so each half is 16 characters and the two columns cover
        ' 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(ciPrinterWidth / 2))
        ' Second 16-character half.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, CInt(ciPrinterWidth / 2))

        ' 33 - 8 - 8 = 17 for the title, followed by two price-width values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, ciPrinterWidth - iColTwoWidthPrice - iColTwoWidthPrice)
        ' First 8-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, iColTwoWidthPrice)
        ' 17 + 8 + 8 = 33.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, iColTwoWidthPrice)

        ' Two fixed 12-character columns come first, and the third takes the rest.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        ' Second 12-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' 33 - 24 = 9 characters left for the last column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, ciPrinterWidth - 24)

        ' Sub-headings take the full width as one column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, ciPrinterWidth)

        ' 27 + 6: a description followed by a narrow 6-character value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, ciPrinterWidth - 6)
        ' 6-character value column, the same width as the numeric columns on the four-column
        ' report rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub
#End Region


#End Region

#End Region

End Class
