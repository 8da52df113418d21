' Fills a cPrinterConfig with the column layout for a 36-character receipt printer.
' SetUp36WidthPrinter first sets the maximum width to 36. It then calls SetColWidth once per line
' type and column, numbering columns from 1. Most layouts give their last or middle column
' whatever is left after subtracting the fixed columns from 36, so each line fills the width
' exactly. The config object is changed in place, and nothing is returned.
Partial Public Class cPrintDocument

#Region "Printer Config Control"
    '--- Set up printer sections, column widths and totals ---
    '+++ 36 width receipt printer +++
    Private Sub SetUp36WidthPrinter(ByRef objConfig As cPrinterConfig)

        '\\ constants -- sizes for various fields
        Dim Oh36WideHalfCol As Integer = 36 / 2
        ' The 8-character value column is used by item lines (column 3) and by delivery
        ' instruction lines (column 2).
        Dim ohDecimalsCol As Integer = 8
        ' The 4-character quantity column is used by item lines and part-dash lines.
        Dim ohQtyCol As Integer = 4
        ' The 10-character column is used for both voucher columns and for the value column of
        ' stock count lines.
        Dim ohMediaDetailColSize As Integer = 10
        Dim quarterCol As Integer = CInt(36 / 4)


        ' Every width below is written against this 36, so a different paper width needs its own
        ' setup method rather than a change to this value alone.
        objConfig.MaxWidth = 36

        ' Line types with one column take the whole width in column 1, the first column index.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, 36)

        ' Kitchen footer and category lines are single full-width columns, like the default.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, 36)
        ' Both voucher columns take the media detail size, 10 characters each.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, ohMediaDetailColSize)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, ohMediaDetailColSize)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, 36)
        ' A blank line still gets one column, of width 1.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

        ' The clerk/till label takes 17 and the remainder takes 19, for 36 in total.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17) '//clerk/till text e.g. 'T01 Clerk:'
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, 36 - 17)  '//rest of clerk/till text

        ' Stock count lines split 26 for the item and 10 for the count, using the media detail
        ' size.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, 36 - ohMediaDetailColSize)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, ohMediaDetailColSize)

        ' Kitchen clerk/time lines take 24 for the clerk and 12 for the time.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, 36 - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

        ' The transaction number gets 27 characters, leaving 9 for the date-time.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, 36 - 9)  '//trans-no
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)  '//date-time

        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, 36)

        ' Item lines are quantity 4 + description 24 + value 8 = 36. Changing ohQtyCol or
        ' ohDecimalsCol resizes only the description column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, ohQtyCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, 36 - ohQtyCol - ohDecimalsCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, ohDecimalsCol)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, 36)

        ' Column 1 is the literal 4 while column 2 subtracts ohQtyCol, so these sum to 36 only
        ' while ohQtyCol is 4. Columns 3 to 7 are set explicitly to width 0, so only the first two
        ' take space.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, 36 - ohQtyCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        ' Delivery instructions take 28 for text and 8 for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, 36 - ohDecimalsCol) '//reduced col2 so values are right justified
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, ohDecimalsCol)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, 36)
        ' Part-dash lines mirror the quantity column: 4 then 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, ohQtyCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, 36 - ohQtyCol)

        ' Total, subtotal, bill total and media lines share one shape: 4 + 16 + 16 = 36. The value
        ' column is double the 8-character width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, 36 - 4 - (8 * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, 8 * 2)
        ' Other total lines use a single-width value column: 4 + 24 + 8 = 36.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, 36 - 8 - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, 36 - 4 - (8 * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, 8 * 2)
        ' Total-to-pay lines have only two columns: 4 and 32.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, 36 - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, 36 - 4 - (8 * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, 8 * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, 36 - 4 - (8 * 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, 8 * 2)
        ' Media guest lines likewise use two columns, 4 and 32, with no value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, 36 - 4)
        ' Deposit statements take 20 for text and 16 for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 36 - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, 16)

        ' The tax ID label takes 8 and the ID takes 28.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, 36 - 8)

        ' Room statements are label 11 + room number 18 + charge code 7 = 36.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)  '//"ROOM#" etc
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, 36 - 11 - 7) '//room no
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)   '//7 digits for Oracle room charge code

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, 36)

        ' Room summaries split 26 and 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, 36 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

        ' Loyalty points lines are 20 + 8 + 8. Card point lines follow the other-total shape, 4 +
        ' 24 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, 36 - 8 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, 36 - 8 - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, 8)

        ' Four-column reports give the description 18 and each of the three value columns 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, 36 - 6 - 6 - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, 36 - 6 - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, 36 - 6 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, 36 - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, 36)
        ' Closed table details take 16 then 20. Signature lines take 10 then 26.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, 36 - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, 36 - 10)

        ' Offset report headings and report-2 title lines both indent by 10, leaving 26.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, 36 - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, 36 - 10)

        ' A fixed 16-character label leaves 20 for the value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, 36 - 16)

        ' The standard report detail line is 16 + 10 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, 36 - 10 - 10)    '//report 3 default
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, 10)

        ' With a quantity column, the description shrinks to 9: 9 + 7 + 10 + 10 = 36.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, 36 - 7 - 10 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, 10)

        ' Four-column detail lines are 8 + 12 + 8 + 8 = 36, with the second column taking the
        ' remainder.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, 36 - 8 - 8 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, 8)

        ' Text journal lines are 4 + 22 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, 4)  '//reduced to allow for longer descriptions
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, 36 - 4 - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

        ' A description on the left takes 28 and a right-hand value takes 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, 36 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, 8)

        ' Table, track, tab and web order lines each use one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, 36)
        ' Image, QR code and label-roll line types are also given one 36-character column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, 36)

        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, 36)
        ' PLU label description/price lines split 30 and 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, 36 - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Oh36WideHalfCol comes from 36 / 2, a Double 18 stored in an Integer, so both columns are
        ' 18.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, Oh36WideHalfCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, 36 - Oh36WideHalfCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, Oh36WideHalfCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, 36 - Oh36WideHalfCol)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, Oh36WideHalfCol - 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, Oh36WideHalfCol + 4)

        ' Bill number, covers, seat area, location, track name, voucher and raw lines are single
        ' full-width columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, 36)

        ' MakeEven receives 36 - 4 - 8 = 24. Column 2 is computed as 36 minus 4 minus whatever it
        ' returns. The three change-line columns therefore total 36 for any result from 0 to 32.
        Dim totalOnLine As Integer = MakeEven(36 - 4 - 8) '//arbitrary part of total line to make even so nice in the middle ( quick fudge)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, 36 - (4 + totalOnLine))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, totalOnLine)

        ' Here 36 - 12 is the same remainder as 36 - 4 - 8, so tax lines are 4 + 24 + 8 = 36.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, 36 - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, 8)

        ' DRS item lines copy the tax item shape exactly.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, 4)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, 36 - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, 8)
        ' By precedence, 36 - 8 * 3 is 36 - 24 = 12, giving 12 + 8 + 8 + 8 for new-style tax
        ' items.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, 36 - 8 * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, 8)

        ' The new-style tax header uses the same four widths as its items, so headings sit over
        ' their values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, 36 - 8 * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, 8)

        ' The gift card header splits evenly, 18 and 18.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, Oh36WideHalfCol)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, 36 - Oh36WideHalfCol)

        ' Guest lines take 28 for text and 8 for a value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, 36 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, 8)

        ' Check-in lines are 20 + 8 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, 36 - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, 8)

        ' Item count lines use a 16-character label and a 20-character value.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, 36 - 16)

        ' Text/value lines split 28 and 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, 36 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, 8)

        ' Adjustment saving lines give the value 12, leaving 24 for text.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, 36 - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, 12)

        ' VAT number and loyalty message lines are single full-width columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, 36)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, 36)

        ' Time-attendance clerk lines are 4 + 16 + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, 4)  '//reduced col2 so values are right justified
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, 36 - 4 - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        '///XML 3 Col Service Data
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(36 / 3))
        ' CInt(36 / 3) is exactly 12, so the three-column service data lines are 12 + 12 + 12.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(36 / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, CInt(36 / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(36 / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(36 / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, CInt(36 / 3))

        '///XML 2 Col Service Data  (amex, diners, linkly, etc)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(36 / 2))
        ' The two-column service data line is 18 + 18.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, CInt(36 / 2))

        ' Report titles with two values use 20 + 8 + 8.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, 36 - 8 - 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, 8)

        ' Time-attendance detail lines are three 12-character columns. Here the remainder goes to
        ' the last column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, 36 - 12 - 12)

        ' Report sub-headings take the full width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, 36)

        '//weekly analysis report
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, 36 - 6)
        ' The description takes 30, leaving a 6-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)
    End Sub
#End Region

End Class
