' Fills a cPrinterConfig with the column layout for a printer 24 characters wide. Each SetColWidth
' call takes a cPrintDocLine line type, a 1-based column index and a width in characters. Most
' widths come from a few local constants, and a middle or left column takes whatever is left after
' the fixed columns. That way most line types add up to exactly 24. MaxWidth is set on the same
' config object, and the object is passed ByRef so the caller's instance receives every setting.
Option Strict Off
Option Explicit On

Imports PosLink
Imports System.Drawing.Printing
Imports EposComms
Imports EposDatabase

Namespace Global.PosLink
Partial Public Class cPrintDocument

#Region " Lookups and Config "

    ''' <summary>
    ''' Only mutates objConfig and returns nothing. Each line type gets its widths through a plain
    ''' sequence of SetColWidth calls, and no call depends on another, so their order does not
    ''' matter.
    ''' </summary>
    Private Sub SetUp24WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' Every derived width below is computed from this value, but the fixed literals such as
        ' 10, 12, 16, 17 and 20 do not scale with it. If this value shrank, remainder columns like
        ' eTADetailsLine column 3 (max_width - 24) would go to zero or below.
        Dim max_width As Integer = 24

        ' The / operator divides as Double, and CInt rounds the result. 24 / 2 gives exactly 12.0,
        ' so no rounding takes place here.
        Dim half_max_width As Integer = CInt(max_width / 2)

        ' This 6-character width is mostly used for right-hand value columns, and it is doubled to
        ' 12 for total-style lines.
        Dim double_icon_width As Integer = 6
        ' This 2-character width is mostly used for the narrow leading column that sits ahead of a
        ' description.
        Dim single_icon_width As Integer = 2
        ' Only the eStdReportDetail line types use this width, as their value columns.
        Dim report_value_width As Integer = 8

        Dim quarter_max_width As Integer = CInt(max_width / 4)

        ' The literal matches max_width. The column widths are derived from max_width, while this
        ' property is assigned on its own, so the two need to stay equal.
        objConfig.MaxWidth = 24

        'Text line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, max_width)

        'Remember to fix the cursors in the document class if any of these are changed 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, max_width)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, max_width)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, max_width)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        ' The two voucher columns are fixed at 10 each, which gives 20 in total rather than the
        ' full 24.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

        'Raw data Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, max_width)

        'Blank line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

        'Extreme header desc, clerk and till no 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
        ' Clerk/till description gets 17 and the remainder is 24 - 17 = 7.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, max_width - 17)

        'Stock Count Item
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, max_width - 10)
        ' The stock count description gets 24 - 10 = 14, which leaves 10 for the count.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

        'Extreme KP footer, clerk and time 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, max_width - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        'Extreme header date and transaction number 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, max_width - 9)
        ' Date gets 24 - 9 = 15 and the transaction number gets 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

        'Header Text
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, max_width)

        'Duplicate receipt line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, max_width)

        'Gift Receipt Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, max_width)

        'Footer line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, max_width)

        'Item line left  description right 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, single_icon_width)
        ' Worked total: 2 + (24 - 2 - 6 = 16) + 6 = 24. This leaves the description the space
        ' between the leading column and the value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, max_width - single_icon_width - double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, double_icon_width)

        'Print Test 
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, max_width)

        'KP Item 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, single_icon_width)
        ' The description takes everything after the 2-character lead, 22 characters. Columns 3 to
        ' 7 below are registered with width 0, so the KP item line defines seven columns that take
        ' no space.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, max_width - single_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        'Delivery instruction 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, max_width - double_icon_width)
        ' Instruction text gets 24 - 6 = 18 and the trailing column gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, double_icon_width)

        'Add text with wrap 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, max_width)

        'Full Dashes 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, max_width)

        'Part Dashes 
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, single_icon_width)
        ' The part dashes line uses the same 2 + 22 split as the KP item line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, max_width - single_icon_width)

        'Totals
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, single_icon_width)
        ' Total: 2 + (24 - 2 - 12 = 10) + 12. The value column is twice the usual width, so the
        ' description is left with only 10 characters.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, max_width - single_icon_width - (double_icon_width * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, double_icon_width * 2)

        'Other Totals
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, single_icon_width)
        ' Uses the same 2 + 16 + 6 split as the item line, not the 12-wide value column of
        ' eTotalLine.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, max_width - double_icon_width - single_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, double_icon_width)

        'Sub Totals
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, single_icon_width)
        ' Subtotals repeat the eTotalLine split of 2 + 10 + 12.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, max_width - single_icon_width - (double_icon_width * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, double_icon_width * 2)

        'Total to pay 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, single_icon_width)
        ' Only two columns are defined here, 2 and 22, so total to pay has no separate value
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, max_width - single_icon_width)

        'Bill totals 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, single_icon_width)
        ' Bill totals use the 2 + 10 + 12 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, max_width - single_icon_width - (double_icon_width * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, double_icon_width * 2)

        'Media totals 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, single_icon_width)
        ' Media lines also use 2 + 10 + 12, so they align with total lines on the page.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, max_width - single_icon_width - (double_icon_width * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, double_icon_width * 2)

        'Loyalty Name 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, max_width)

        'Room summary 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, max_width - 10)
        ' Room summary splits into 14 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        'Guest Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, single_icon_width)
        ' The guest line splits into 2 + 22, the same as the KP item lead.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, max_width - single_icon_width)

        'Loyalty cardholder , dollar ,points
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, max_width - double_icon_width - double_icon_width)
        ' The name gets 24 - 6 - 6 = 12, followed by two 6-character value columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, double_icon_width)

        'Loyalty card , cpoints
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, single_icon_width)
        ' Card points use 2 + 16 + 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, max_width - double_icon_width - single_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, double_icon_width)

        'Reports 
        'day_values(), week_days(), Qty, Total
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, max_width - 5 - 5 - 5)
        ' The label column gets 24 - 15 = 9, and three 5-character columns follow it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 5)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 5)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 5)

        ' Open Tracks
        ' Line 1 : Title , Sold ,Remaining
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, max_width - (6 + 6))
        ' The title gets 24 - 12 = 12, then the sold and remaining columns get 6 each.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)
        ' Line 2 : Description , Price, Sold, Remaining
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, max_width - (6 + 6))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)
        ' Line 3 : Customer Name [max width]
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, max_width)
        ' Line 4 : Header text , narrative ( 20 spaces)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, max_width - 20)
        ' The header text gets 24 - 20 = 4, and the 20-character narrative column fills the rest.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)

        'Closed Tables 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, max_width)
        ' The closed-table detail line starts with a fixed 16-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        ' The remainder after 16 is 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, max_width - (16))

        'Signature 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        ' Signature: the label gets 10 and the line gets the remaining 14.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, max_width - 10)

        'Report Offset Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        ' The offset heading uses the same 10 + 14 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, max_width - 10)

        'Sale Summary 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        ' The report title uses 10 + 14.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, max_width - 10)

        'Day summary
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        ' As the name says, the first column is fixed at 16, leaving 8 for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, max_width - 16)

        'Totals Liability, Dollars, Count
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, max_width - report_value_width - report_value_width)
        ' Worked split: 24 - 8 - 8 = 8 for the description, followed by two 8-character values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, report_value_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, report_value_width)

        'Stadard report detail with 1 qty and 2 values 
        'Previous Sold, Previous Sold, Today/Period Sold, Today/Period Sold
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, max_width - 7 - report_value_width - report_value_width)
        ' With a 7-character quantity and two 8-character values, column 1 gets 24 - 7 - 8 - 8 =
        ' 1. At this printer width the description therefore has a single character.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, report_value_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, report_value_width)

        'Std report detail 4 col 
        'x = Entry press, Combined Total, Entry Release, Difference
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, double_icon_width)
        ' Column 2 gets 24 - 6 - 6 - 6 = 6, so all four columns come out at 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, max_width - double_icon_width - double_icon_width - double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, double_icon_width)

        'Text Journal Line 
        '-/+ , Header text, Amount
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, single_icon_width)
        ' Journal line: 2 for the sign, 24 - 2 - 10 = 12 for the text and 10 for the amount.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, max_width - single_icon_width - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

        'Description   value right 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, max_width - double_icon_width)
        ' Description gets 18 and the value gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, double_icon_width)

        'Table Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, max_width)

        'Track number 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, max_width)

        ' Tab Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, max_width)

        ' Web Order Number Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, max_width)

        ' Room Number Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, max_width)

        'Image 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, max_width)

        'QR Code 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, max_width)

        ' The roll-next label uses a single full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, max_width)

        ' PLU Label Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, max_width)

        ' PLU Label Line description price
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, max_width - 7)
        ' Description gets 24 - 7 = 17 and the price column gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        'Table Line and covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, half_max_width)
        ' Splits into two halves of 12 using half_max_width. Column 2 is calculated as a
        ' remainder, so the pair always sums to max_width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, max_width - half_max_width)

        'Tab Line and covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, half_max_width)
        ' The tab line uses the same 12 + 12 halves as the table line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, max_width - half_max_width)

        'EFT Receipt
        'Terminal ID:12345
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, max_width)
        'MERCH ID:    12345 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, half_max_width - 4)
        ' Merchant line: the label gets 12 - 4 = 8 and the value gets 12 + 4 = 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, half_max_width + 4)

        ' Hospitality 
        ' Bill No.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, max_width)
        ' Covers
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, max_width)
        ' Up To seat , seats 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, max_width)
        ' Delivery Location
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, max_width)
        ' Hospitality Track
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, max_width)
        ' Voucher 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, max_width)

        ' Raw Data 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, max_width)

        ' CHANGE Line 
        ' CHANGE  12345.34
        Dim col_last_width As Integer = MakeEven(max_width - single_icon_width - double_icon_width)
        ' MakeEven receives 24 - 2 - 6 = 16. Column 2 is whatever is left after columns 1 and 3,
        ' so the three widths total max_width whatever MakeEven returns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, single_icon_width)
        ' If MakeEven returns 16, this evaluates to 24 - (2 + 16) = 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, max_width - (single_icon_width + col_last_width))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, col_last_width)

        ' Tax Item
        ' Description                TX 12.50 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, single_icon_width)
        ' The tax item reuses the item line split of 2 + 16 + 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, max_width - single_icon_width - double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, double_icon_width)

        ' DRS Item 
        ' Description [nbsp] DRS 5.03 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, single_icon_width)
        ' The DRS item uses the same 2 + 16 + 6 split, so its amount lines up with item and tax
        ' amounts.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, max_width - single_icon_width - double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, double_icon_width)

        ' Tax Item New
        ' Nett         AMT        Tax  (eg:  9.09    9.10    0.01)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, max_width - (double_icon_width * 3))
        ' Column 1 gets 24 - 18 = 6, and the three 6-character amount columns follow it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, double_icon_width)

        ' Tax Header New 
        ' Description                RATE  NETT   TAX
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, max_width - (double_icon_width * 3))
        ' The header matches eTaxItemNew at 6 + 6 + 6 + 6, so the header titles sit above their
        ' amounts.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, double_icon_width)

        'Givex Header 
        '  Givex Number  : GFT.EGIFT
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, half_max_width)
        ' Splits into 12 + 12 with half_max_width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, max_width - half_max_width)

        ' PlayLink Guest line
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, max_width - double_icon_width)
        ' The guest name gets 18 and the trailing column gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, double_icon_width)

        ' PlayLink Guest and checkin line
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, max_width - (double_icon_width * 2))
        ' Column 1 gets 24 - 12 = 12, followed by two 6-character columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, double_icon_width)

        ' Item Count Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 12)
        ' The count line splits into 12 + 12.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, max_width - 12)

        ' Text|Value Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, max_width - double_icon_width)
        ' Text gets 18 and the value gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, double_icon_width)

        ' Saving Line 
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, max_width - (double_icon_width + 4))
        ' The saving value column is widened to 6 + 4 = 10, which leaves 14 for the text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, double_icon_width + 4)

        ' The VAT number and loyalty message lines each use a single full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, max_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, max_width)

        ' TA Clerk Desc Job Code Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, single_icon_width)
        ' Splits into 2, then 24 - 2 - 12 = 10, then 12.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, max_width - single_icon_width - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 12)

        'Service EFT Data Line 1
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(max_width / 3))
        ' CInt(24 / 3) gives 8, so the three columns total 24. For widths not divisible by 3, each
        ' column is rounded separately, so the total can differ from max_width. For example, 32
        ' would give 11 each, 33 in all.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(max_width / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, CInt(max_width / 3))

        ' Service EFT Data Line 2
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(max_width / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(max_width / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, CInt(max_width / 3))

        ' Service EFT Data Line 3
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(max_width / 2))
        ' CInt(24 / 2) gives 12 for each of the two columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, CInt(max_width / 2))

        'Daily Summary : Cash Total      Value  Count
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, max_width - double_icon_width - double_icon_width)
        ' Title gets 24 - 12 = 12, and the value and count columns get 6 each.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, double_icon_width)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, double_icon_width)

        ' The first two columns are fixed at 12 each, which together consume the full 24.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        ' At this width the third column works out to 24 - 24 = 0.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, max_width - 24)

        ' RMS Report Sub Heading Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, max_width)

        'RMS Report Title and value Line
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, max_width - 6)
        ' The description gets 18 and the value gets 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

End Class
End Namespace
