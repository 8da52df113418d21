' Fills a printer configuration with the column layout for a 47-character receipt line. It first
' sets MaxWidth to 47, then calls SetColWidth once per column for each line type of cPrintDocLine,
' passing the line type, a column number starting at 1 and a width in characters. The widths come
' from a few shared measures: a 9-character price column, a 4-character leading column, a
' 10-character quantity column and a rounded half line of 24. Most rows therefore add up to
' exactly the line width. The method only writes into the config object it receives and reads
' nothing back from it.
Imports System.Environment
Imports System.Drawing.Printing
Imports System.Drawing.Imaging

Partial Public Class cPrintDocument

#Region "Set Column Default Column Widths (Supporting 47 Char receipt printer)"

    ''' <summary>
    ''' Every width is written straight into objConfig through MaxWidth and SetColWidth. A row with
    ''' several columns is described by one SetColWidth call per column number.
    ''' </summary>
    Private Sub SetUp47WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' Nearly every width below is either this value or this value minus the fixed columns next
        ' to it. Changing it rescales those derived columns. Literal widths such as 20, 12, 16,
        ' 10, 7 and 6 stay fixed, so the rows that use them would need checking by hand.
        Dim intLineWidth As Integer = 47

        'These will be reused over and over
        Dim intTPriceWidth As Integer = 9
        ' CInt rounds half to even, so 47 / 2 = 23.5 becomes 24, not 23. Rows split with this
        ' value give 24 characters to the left column and 47 - 24 = 23 to the right.
        Dim intHalfLineWidth As Integer = CInt(intLineWidth / 2)
        ' This 4-character width is the first column of item, total, media, tax and journal rows.
        Dim intFewSpacesWidth As Integer = 4
        ' Quantity columns are 10 wide. For example, stock count rows get 37 + 10 and standard
        ' report detail rows get 27 + 10 + 10.
        Dim intQtyWidth As Integer = 10
        ' CInt(47 / 4) is CInt(11.75), which rounds to 12.
        Dim intQuarterLineWidth As Integer = CInt(intLineWidth / 4)


        'Now, set the column widths

        objConfig.MaxWidth = intLineWidth

        'Full width columns
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, intLineWidth)
        ' Single-column rows span the whole 47-character line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, intLineWidth)
        ' The two voucher columns are fixed at 10 each. That totals 20 characters, not the line
        ' width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, intLineWidth)
        ' The blank line has one column, 1 character wide.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)
        ' Header row split 20 / 27. The second column is written as the line width minus the
        ' first, a pattern used throughout so each row totals MaxWidth.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, intLineWidth - 20)
        ' Stock count rows give the description 47 - 10 = 37 and the quantity column 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, intLineWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, intQtyWidth)
        ' Kitchen clerk-and-time rows give 35 to the first column and 12 to the second.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, intLineWidth - 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)
        ' Date and transaction header rows split 38 / 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, intLineWidth - 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, intLineWidth)


        objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, intLineWidth)
        ' Item rows are 4 + 34 + 9 = 47. The middle width is derived from the other two, so
        ' changing the price width keeps the row at full width.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, intLineWidth)

            ' Kitchen item rows are 4 + 43. Columns 3 to 7 are set explicitly to 0, so all seven
            ' columns together still total 47.
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, intFewSpacesWidth)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, intLineWidth - intFewSpacesWidth)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
            objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

        ' Delivery instruction rows split 38 / 9, with the price-width column on the right.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, intLineWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, intLineWidth)
        ' Partial dash rows keep the 4-character leading column and give the remaining 43 to the
        ' second column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, intLineWidth - intFewSpacesWidth)
        ' Total rows use a double-width 18-character value column: 4 + (47 - 4 - 18 = 25) + 18 =
        ' 47. Subtotal, bill total and media rows below repeat this exact split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, intTPriceWidth * 2)
        ' Other totals use the single 9-character price column instead, giving 4 + 34 + 9, the
        ' same as item rows.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, intLineWidth - intTPriceWidth - intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, intTPriceWidth * 2)
        ' The total-to-pay row has only two columns, 4 + 43, and no separate value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, intLineWidth - intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, intTPriceWidth * 2)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, intLineWidth - intFewSpacesWidth)
        ' Deposit statement rows split 20 / 27, the same as the clerk and till header.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, intLineWidth - 20)
        ' Tax ID rows split 8 / 39.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, intLineWidth - 8)
        ' Room statement rows are 11 + (47 - 11 - 7 = 29) + 7.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, intLineWidth - 11 - 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)


        'For NewBook

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, intLineWidth)
        ' Room summary rows split 37 / 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, intLineWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)
        ' Loyalty points rows give the first column 47 - 9 - 9 = 29, followed by two 9-character
        ' value columns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, intLineWidth - intTPriceWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, intTPriceWidth)

        ' Loyalty card points rows follow the item-row pattern of 4 + 34 + 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, intLineWidth - intTPriceWidth - intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, intTPriceWidth)

        ' Four-column report rows give the first column the remainder, 47 - 33 = 14, and three
        ' 11-character columns follow it.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, intLineWidth - 11 - 11 - 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 11)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 11)

        ' The first two open-track rows share the split 27 + 10 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, intLineWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, intLineWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 10)

        ' The third open-track row is a single full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, intLineWidth)

        ' The fourth open-track row splits 27 / 20.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, intLineWidth - 20)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, intLineWidth)

        ' Closed-table detail rows have a fixed 16-character first column and give the other 31
        ' characters to the second.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, intLineWidth - 16)

        ' Signature rows and the two report heading rows below all split 10 / 37.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, intLineWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, intLineWidth - 10)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, intLineWidth - 10)


        ' Fixed-16 rows have a 16-character first column and a 31-character value column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, intLineWidth - 16)

        ' Standard report detail rows are 27 + 10 + 10, with the description taking what the two
        ' quantity columns leave.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, intLineWidth - intQtyWidth - intQtyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, intQtyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, intQtyWidth)

        ' With one 7-character column and two quantity columns, the description gets 47 - 7 - 20 =
        ' 20, giving 20 + 7 + 10 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, intLineWidth - 7 - intQtyWidth - intQtyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, intQtyWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, intQtyWidth)

        ' In this four-column detail row the wide column is second: 9 + (47 - 27 = 20) + 9 + 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, intLineWidth - intTPriceWidth - intTPriceWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, intTPriceWidth)

        ' Journal text rows are 4 + 33 + 10.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, intLineWidth - intFewSpacesWidth - 10)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

        ' Description-left, value-right rows split 38 / 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, intLineWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, intTPriceWidth)

        ' Table, tab, web order, room number, image and QR code rows are all given one full-width
        ' column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, intLineWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, intLineWidth)
        ' Label rows with a description and price split 41 / 6.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, intLineWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

        ' Table and tab rows with covers use the rounded half line, giving 24 + 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, intHalfLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, intLineWidth - intHalfLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, intHalfLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, intLineWidth - intHalfLineWidth)

        ' The first EFT receipt row is a single full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, intLineWidth)
        ' Moves 4 characters from the left half to the right, giving widths of 20 and 27.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, intHalfLineWidth - 4)
        ' The second column is written as the line width minus the first, so the pair still totals
        ' 47 if the 4-character shift is changed.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, intLineWidth - (intHalfLineWidth - 4))
        ' Bill number, covers, seat area, delivery location, track name, voucher and raw rows each
        ' use one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, intLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, intLineWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, intLineWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, intLineWidth)


        'Column division columns
        Dim intChangeColumn2 As Integer = MakeEven(intLineWidth - intFewSpacesWidth - intTPriceWidth)
        ' MakeEven is given 47 - 4 - 9 = 34. Column 2 is whatever remains after column 1 and
        ' column 3, so the three widths total 47 whatever value MakeEven returns.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, intLineWidth - (intFewSpacesWidth + intChangeColumn2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, intChangeColumn2)

        ' Tax item rows and the rows below them follow the item-row split of 4 + 34 + 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, intTPriceWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, intLineWidth - intFewSpacesWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, intTPriceWidth)

        ' The newer tax rows are 20 + 9 + 9 + 9. The header row below uses identical widths, so
        ' its headings line up over the values.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, intLineWidth - intTPriceWidth * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, intTPriceWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, intLineWidth - intTPriceWidth * 3)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, intTPriceWidth)

        ' This header uses the rounded half line, giving 24 / 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, intHalfLineWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, intLineWidth - intHalfLineWidth)

        ' The guest row splits 38 / 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, intLineWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, intTPriceWidth)

        ' The guest check-in row is 29 + 9 + 9, the same as loyalty points.
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, intLineWidth - intTPriceWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, intTPriceWidth)

        ' Item count rows split 23 / 24. This is the reverse of the 24 / 23 split from the rounded
        ' half line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 23)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, intLineWidth - 23)


        ' Text-and-value rows split 38 / 9.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, intLineWidth - intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, intTPriceWidth)

        ' The saving value column is 9 + 4 = 13 wide, which leaves 34 for the description.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, intLineWidth - (intTPriceWidth + intFewSpacesWidth))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, intTPriceWidth + intFewSpacesWidth)

        ' VAT number and loyalty message rows use one full-width column.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, intLineWidth)

        objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, intLineWidth)

        ' Clerk, description and job code rows are 4 + (47 - 4 - 16 = 27) + 16.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, intFewSpacesWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, intLineWidth - intFewSpacesWidth - 16)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

        'For ServiceEFT Data
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(intLineWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(intLineWidth / 3))
        ' CInt(47 / 3) rounds 15.67 up to 16, so the first two columns are 16 each. The third
        ' column takes the remainder, 47 - 32 = 15, so the row still totals 47.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, intLineWidth - 2 * CInt(intLineWidth / 3))

        ' The second service EFT row repeats the 16 + 16 + 15 split.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(intLineWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(intLineWidth / 3))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, intLineWidth - 2 * CInt(intLineWidth / 3))

        ' CInt(47 / 2) rounds 23.5 to the even value 24, so the first column is 24 wide and the second 23.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(intLineWidth / 2))
        objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, intLineWidth - CInt(intLineWidth / 2))


        'For Report Data
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, intLineWidth - intTPriceWidth - intTPriceWidth)
        ' Report titles with two values are 29 + 9 + 9, with the title taking what the two
        ' price-width columns leave.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, intTPriceWidth)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, intTPriceWidth)

        'For TA Details

        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
        ' Time and attendance detail rows are 12 + 12 + (47 - 24 = 23).
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, intLineWidth - 12 - 12)


        ' For Fixed Report Output
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, intLineWidth)
        ' Fixed report rows give the description 41 characters and the value the last 6. The
        ' subheading above spans the full line.
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, intLineWidth - 6)
        objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

End Class
