' Fills a cPrinterConfig with the layout for a 22-character printer. A few base widths are worked
' out from iFullWidth first, then MaxWidth is set, and then SetColWidth is called once for each
' column of each line type. Each call names the line type, the column number starting at 1, and
' that column's width. Flexible columns are written as iFullWidth minus the fixed columns beside
' them, so the full-width rule holds as long as iFullWidth and MaxWidth agree. The change line is
' the only layout that calls MakeEven, and it has to compute that result before it can size its
' columns.
Imports PosLink.cPrinterConfig.ePrinterCommands 'Need this so Enums can be resolved without prefix
Imports PosLink.cPrintDocLine

Partial Public Class cPrintDocument

#Region "Printer Configuration - 22 Column"

    ''' <summary>
    ''' Fills objConfig with the column widths for every line type on a 22-character printer.
    ''' Columns are numbered from 1. A line type's widths mostly add up to iFullWidth, so when one
    ''' column is widened its neighbour has to shrink by the same amount.
    ''' </summary>
    Private Sub SetUp22WidthPrinter(ByRef objConfig As cPrinterConfig)

        'Predefine the common columns that will be used (using an overall width of 22)
        Dim iFullWidth As Integer = 22
        ' The / operator returns a Double, which is converted to Integer with banker's rounding.
        ' 22 / 2 gives exactly 11, but an odd full width such as 23 would give 11.5, which rounds
        ' to 12.
        Dim iHalfWidth As Integer = iFullWidth / 2
        ' Width of the narrow lead column that starts item, total, media, tax and time-attendance
        ' lines.
        Dim iQtyWidth As Integer = 2
        ' Standard value column width. Total, subtotal, bill total and media lines double it to
        ' 12.
        Dim iNumWidth As Integer = 6
        ' Used only by the two standard report detail layouts, which each have two 8-character
        ' value columns.
        Dim iValueWidth As Integer = 8
        Dim iOneThirdWidth As Integer = iFullWidth / 4

        ' Must stay equal to iFullWidth, because every full-width column below is sized from
        ' iFullWidth, not from MaxWidth.
        objConfig.MaxWidth = 22
        'Predefine all the various line types
        objConfig.SetColWidth(eLineType.eDefault, 1, iFullWidth)
        ' Line types with a single column take the whole 22 characters.
        objConfig.SetColWidth(eLineType.eKPFooterLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eKPCategoryLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eCorrectionRefundLine, 1, iFullWidth)
        ' 10 + 10 = 20, two characters short of the full width.
        objConfig.SetColWidth(eLineType.eGarlarexVoucher, 1, 10)
        objConfig.SetColWidth(eLineType.eGarlarexVoucher, 2, 10)
        objConfig.SetColWidth(eLineType.eRawDataLine, 1, iFullWidth)
        ' A blank line is given just one column of width 1.
        objConfig.SetColWidth(eLineType.eBlankLine, 1, 1)
        ' 17 + 5 = 22, so both columns fill the line.
        objConfig.SetColWidth(eLineType.eHeaderLineClerkTillDesc, 1, 17)
        objConfig.SetColWidth(eLineType.eHeaderLineClerkTillDesc, 2, iFullWidth - 17)
        ' 22 - 10 = 12 for column 1, then a fixed 10 for column 2. Only column 1 changes if
        ' iFullWidth changes.
        objConfig.SetColWidth(eLineType.eStockCountItem, 1, iFullWidth - 10)
        objConfig.SetColWidth(eLineType.eStockCountItem, 2, 10)
        ' 22 - 12 = 10, then 12 for column 2.
        objConfig.SetColWidth(eLineType.eKPClerkAndTime, 1, iFullWidth - 12)
        objConfig.SetColWidth(eLineType.eKPClerkAndTime, 2, 12)
        ' 22 - 9 = 13, then 9 for column 2.
        objConfig.SetColWidth(eLineType.eHeaderLineDateTrans, 1, iFullWidth - 9)
        objConfig.SetColWidth(eLineType.eHeaderLineDateTrans, 2, 9)
        objConfig.SetColWidth(eLineType.eHeaderLineText, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eDuplicateReceiptLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eGiftReceiptLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eFooterLineText, 1, iFullWidth)
        ' Item line column 1 is the 2-character lead. Column 3 is the 6-character value.
        objConfig.SetColWidth(eLineType.eItemLine, 1, iQtyWidth)
        ' 2 + 14 + 6 = 22: quantity, description, then value.
        objConfig.SetColWidth(eLineType.eItemLine, 2, iFullWidth - iQtyWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eItemLine, 3, iNumWidth)
        objConfig.SetColWidth(eLineType.ePrintTestLine, 1, iFullWidth)
        ' 2 + 20 fills the line, which is why columns 3 to 7 below are zero.
        objConfig.SetColWidth(eLineType.eKPItemLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eKPItemLine, 2, iFullWidth - iQtyWidth)
        ' Columns 1 and 2 already use all 22 characters, so columns 3 to 7 get no width on this
        ' printer.
        objConfig.SetColWidth(eLineType.eKPItemLine, 3, 0)
        objConfig.SetColWidth(eLineType.eKPItemLine, 4, 0)
        objConfig.SetColWidth(eLineType.eKPItemLine, 5, 0)
        objConfig.SetColWidth(eLineType.eKPItemLine, 6, 0)
        objConfig.SetColWidth(eLineType.eKPItemLine, 7, 0)
        ' 22 - 6 = 16 for the instruction text, then a 6-character column 2.
        objConfig.SetColWidth(eLineType.eDeliveryInstructionLine, 1, iFullWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eDeliveryInstructionLine, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.eAddTextWrapLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eFullDashesLine, 1, iFullWidth)
        ' 2 + 20 fills the line, with column 2 taking everything after the lead column.
        objConfig.SetColWidth(eLineType.ePartDashesLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.ePartDashesLine, 2, iFullWidth - iQtyWidth)
        ' eTotalLine, eSubTotalLine, eBillTotalLine and eMediaLine all use the same 2/8/12 split,
        ' so each of them changes in step if iQtyWidth or iNumWidth changes.
        objConfig.SetColWidth(eLineType.eTotalLine, 1, iQtyWidth)
        ' 22 - 2 - 12 leaves 8 characters for the description beside a 12-character value column.
        objConfig.SetColWidth(eLineType.eTotalLine, 2, iFullWidth - iQtyWidth - iNumWidth * 2)
        ' Twice iNumWidth, so 12 characters for the amount.
        objConfig.SetColWidth(eLineType.eTotalLine, 3, iNumWidth * 2)
        ' Same lead column as eTotalLine, but the value column is only 6, which leaves more room
        ' for the description.
        objConfig.SetColWidth(eLineType.eOtherTotalLine, 1, iQtyWidth)
        ' 22 - 6 - 2 leaves 14 characters for the description.
        objConfig.SetColWidth(eLineType.eOtherTotalLine, 2, iFullWidth - iNumWidth - iQtyWidth)
        objConfig.SetColWidth(eLineType.eOtherTotalLine, 3, iNumWidth)
        ' Same 2/8/12 split as eTotalLine.
        objConfig.SetColWidth(eLineType.eSubTotalLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eSubTotalLine, 2, iFullWidth - iQtyWidth - iNumWidth * 2)
        objConfig.SetColWidth(eLineType.eSubTotalLine, 3, iNumWidth * 2)
        ' 2 + 20, with no separate value column on this line.
        objConfig.SetColWidth(eLineType.eTotalToPayLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eTotalToPayLine, 2, iFullWidth - iQtyWidth)
        ' Same 2/8/12 split as eTotalLine.
        objConfig.SetColWidth(eLineType.eBillTotalLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eBillTotalLine, 2, iFullWidth - iQtyWidth - iNumWidth * 2)
        objConfig.SetColWidth(eLineType.eBillTotalLine, 3, iNumWidth * 2)
        ' Same 2/8/12 split as eTotalLine.
        objConfig.SetColWidth(eLineType.eMediaLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eMediaLine, 2, iFullWidth - iQtyWidth - iNumWidth * 2)
        objConfig.SetColWidth(eLineType.eMediaLine, 3, iNumWidth * 2)
        objConfig.SetColWidth(eLineType.eLoyaltyName, 1, iFullWidth)
        ' 22 - 10 = 12, then a fixed 10 for column 2.
        objConfig.SetColWidth(eLineType.eRoomSummary, 1, iFullWidth - 10)
        objConfig.SetColWidth(eLineType.eRoomSummary, 2, 10)
        ' 2 + 20, the same as eTotalToPayLine.
        objConfig.SetColWidth(eLineType.eMediaGuestLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eMediaGuestLine, 2, iFullWidth - iQtyWidth)
        ' Two 6-character point columns leave 10 characters for the first column.
        objConfig.SetColWidth(eLineType.eLoyaltyPoints, 1, iFullWidth - iNumWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eLoyaltyPoints, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.eLoyaltyPoints, 3, iNumWidth)
        ' Same 2/14/6 split as eOtherTotalLine.
        objConfig.SetColWidth(eLineType.eLoyaltyCardPoints, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eLoyaltyCardPoints, 2, iFullWidth - iNumWidth - iQtyWidth)
        objConfig.SetColWidth(eLineType.eLoyaltyCardPoints, 3, iNumWidth)
        ' 22 - 15 leaves 7 characters for the first column.
        objConfig.SetColWidth(eLineType.eReport4Cols, 1, iFullWidth - 5 - 5 - 5) '1 char additional spacing before the next column
        ' Columns 2 to 4 are fixed at 5 each. Only column 1 follows iFullWidth.
        objConfig.SetColWidth(eLineType.eReport4Cols, 2, 5)
        objConfig.SetColWidth(eLineType.eReport4Cols, 3, 5)
        objConfig.SetColWidth(eLineType.eReport4Cols, 4, 5)
        ' 22 - 12 = 10. The 12 taken away here is the two 6-character columns that follow.
        objConfig.SetColWidth(eLineType.eOpenTracksLine1, 1, iFullWidth - 12)
        objConfig.SetColWidth(eLineType.eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(eLineType.eOpenTracksLine1, 3, 6)
        ' Same 10/6/6 split as eOpenTracksLine1.
        objConfig.SetColWidth(eLineType.eOpenTracksLine2, 1, iFullWidth - 12)
        objConfig.SetColWidth(eLineType.eOpenTracksLine2, 2, 6)
        objConfig.SetColWidth(eLineType.eOpenTracksLine2, 3, 6)
        objConfig.SetColWidth(eLineType.eOpenTracksLine3, 1, iFullWidth)
        ' Leaves only 2 characters for column 1 beside the 20-character column.
        objConfig.SetColWidth(eLineType.eOpenTracksLine4, 1, iFullWidth - 20)
        objConfig.SetColWidth(eLineType.eOpenTracksLine4, 2, 20)
        objConfig.SetColWidth(eLineType.eClosedTablesHeaderLine, 1, iFullWidth)
        ' A fixed 16, then 22 - 16 = 6 for column 2.
        objConfig.SetColWidth(eLineType.eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(eLineType.eClosedTablesDetailLine, 2, iFullWidth - 16)
        ' A fixed 10, then 12 for column 2.
        objConfig.SetColWidth(eLineType.eSignatureLine, 1, 10)
        objConfig.SetColWidth(eLineType.eSignatureLine, 2, iFullWidth - 10)
        ' 10 + 12, the same as eSignatureLine.
        objConfig.SetColWidth(eLineType.eReportOffsetHeadingLine, 1, 10)
        objConfig.SetColWidth(eLineType.eReportOffsetHeadingLine, 2, iFullWidth - 10)
        ' 10 + 12.
        objConfig.SetColWidth(eLineType.eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(eLineType.eReport2TitleLine, 2, iFullWidth - 10)
        ' 16 + 6.
        objConfig.SetColWidth(eLineType.eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(eLineType.eFixed16ThenValue, 2, iFullWidth - 16)
        ' 22 - 8 - 8 = 6 for column 1.
        objConfig.SetColWidth(eLineType.eStdReportDetail, 1, iFullWidth - iValueWidth - iValueWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail, 2, iValueWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail, 3, iValueWidth)
        ' 22 - 2 - 8 - 8 = 4 for column 1. Column 2 is the 2-character quantity, followed by two
        ' 8-character values.
        objConfig.SetColWidth(eLineType.eStdReportDetail_1Qty_2Val, 1, iFullWidth - iQtyWidth - iValueWidth - iValueWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail_1Qty_2Val, 2, iQtyWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail_1Qty_2Val, 3, iValueWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail_1Qty_2Val, 4, iValueWidth)
        ' All four columns are 6 wide except column 2, which takes the 4 left over.
        objConfig.SetColWidth(eLineType.eStdReportDetail4Col, 1, iNumWidth)
        ' Three 6-character columns leave 22 - 18 = 4 characters for column 2.
        objConfig.SetColWidth(eLineType.eStdReportDetail4Col, 2, iFullWidth - iNumWidth - iNumWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail4Col, 3, iNumWidth)
        objConfig.SetColWidth(eLineType.eStdReportDetail4Col, 4, iNumWidth)
        ' 22 - 2 - 10 = 10 for column 2, between the 2-character lead and a fixed 10-character
        ' column 3.
        objConfig.SetColWidth(eLineType.eTextJournalLine, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eTextJournalLine, 2, iFullWidth - iQtyWidth - 10)
        objConfig.SetColWidth(eLineType.eTextJournalLine, 3, 10)
        ' 22 - 6 = 16, then a 6-character value.
        objConfig.SetColWidth(eLineType.eDescriptionLeftValueRight, 1, iFullWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eDescriptionLeftValueRight, 2, iNumWidth)
        ' Table, track and tab lines are each a single full-width column.
        objConfig.SetColWidth(eLineType.eTableLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eTrackNumberLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eTabLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eWebOrderLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eRoomNoLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eImage, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eQRCode, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eRollNextLabel, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.ePLULabelTextLine, 1, iFullWidth)
        ' 15 + 6 = 21, leaving one character of this line outside both columns.
        objConfig.SetColWidth(eLineType.ePluLabelDescPriceLine, 1, iFullWidth - 7)
        objConfig.SetColWidth(eLineType.ePluLabelDescPriceLine, 2, 6)
        ' iHalfWidth is exactly 11 here, so this line splits 11 + 11.
        objConfig.SetColWidth(eLineType.eTableLineWithCovers, 1, iHalfWidth)
        objConfig.SetColWidth(eLineType.eTableLineWithCovers, 2, iFullWidth - iHalfWidth)
        ' 11 + 11, the same as eTableLineWithCovers.
        objConfig.SetColWidth(eLineType.eTabLineWithCovers, 1, iHalfWidth)
        objConfig.SetColWidth(eLineType.eTabLineWithCovers, 2, iFullWidth - iHalfWidth)
        objConfig.SetColWidth(eLineType.eEFTReceiptLine1, 1, iFullWidth)
        ' 11 - 4 = 7 and 11 + 4 = 15, which together still make 22.
        objConfig.SetColWidth(eLineType.eEFTReceiptLine2, 1, iHalfWidth - 4)
        objConfig.SetColWidth(eLineType.eEFTReceiptLine2, 2, iHalfWidth + 4)
        ' Single full-width columns for bill number, covers, seat area, delivery location, track
        ' name and voucher lines.
        objConfig.SetColWidth(eLineType.eBillNoLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eCoversLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eSeatAreaLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eDeliveryLocationLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eTrackNameLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eVoucherLine, 1, iFullWidth)
        ' eRawNoConvert also takes a single full-width column.
        objConfig.SetColWidth(eLineType.eRawNoConvert, 1, iFullWidth)

        ' Column 2 is worked out from whatever MakeEven returns for the 14 passed in, so the three
        ' change columns always add up to iFullWidth.
        Dim iChangeWidth As Integer = MakeEven(iFullWidth - iQtyWidth - iNumWidth)
        ' MakeEven is passed 22 - 2 - 6 = 14. Column 2 below is derived from its result.
        objConfig.SetColWidth(eLineType.eChangeLine, 1, iQtyWidth)
        ' Column 2 can only stay at zero or above if MakeEven returns no more than 20.
        objConfig.SetColWidth(eLineType.eChangeLine, 2, iFullWidth - (iQtyWidth + iChangeWidth))
        objConfig.SetColWidth(eLineType.eChangeLine, 3, iChangeWidth)
        ' Same 2/14/6 split as eItemLine.
        objConfig.SetColWidth(eLineType.eTaxItem, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eTaxItem, 2, iFullWidth - iQtyWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eTaxItem, 3, iNumWidth)
        ' Same 2/14/6 split as eTaxItem.
        objConfig.SetColWidth(eLineType.eDRSItem, 1, iQtyWidth)
        objConfig.SetColWidth(eLineType.eDRSItem, 2, iFullWidth - iQtyWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eDRSItem, 3, iNumWidth)
        ' Three 6-character value columns leave 4 characters for the first column.
        objConfig.SetColWidth(eLineType.eTaxItemNew, 1, iFullWidth - iNumWidth * 3)
        objConfig.SetColWidth(eLineType.eTaxItemNew, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.eTaxItemNew, 3, iNumWidth)
        objConfig.SetColWidth(eLineType.eTaxItemNew, 4, iNumWidth)
        ' Must keep the same widths as eTaxItemNew, column for column, so each heading column is
        ' as wide as the value column under it.
        objConfig.SetColWidth(eLineType.eTaxHeaderNew, 1, iFullWidth - iNumWidth * 3)
        objConfig.SetColWidth(eLineType.eTaxHeaderNew, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.eTaxHeaderNew, 3, iNumWidth)
        objConfig.SetColWidth(eLineType.eTaxHeaderNew, 4, iNumWidth)
        ' 11 + 11.
        objConfig.SetColWidth(eLineType.eGivexHeader, 1, iHalfWidth)
        objConfig.SetColWidth(eLineType.eGivexHeader, 2, iFullWidth - iHalfWidth)
        ' 22 - 6 = 16, then a 6-character column 2.
        objConfig.SetColWidth(eLineType.ePlayLinkGuestLine, 1, iFullWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.ePlayLinkGuestLine, 2, iNumWidth)
        ' 22 - 12 = 10, then two 6-character columns.
        objConfig.SetColWidth(eLineType.ePlayLinkGuestCheckinLine, 1, iFullWidth - iNumWidth * 2)
        objConfig.SetColWidth(eLineType.ePlayLinkGuestCheckinLine, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.ePlayLinkGuestCheckinLine, 3, iNumWidth)
        ' A fixed 12, then 10 for column 2.
        objConfig.SetColWidth(eLineType.eItemCountLine, 1, 12)
        objConfig.SetColWidth(eLineType.eItemCountLine, 2, iFullWidth - 12)
        ' 16 + 6.
        objConfig.SetColWidth(eLineType.eTextValueLine, 1, iFullWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eTextValueLine, 2, iNumWidth)
        ' The value column is 10 wide, leaving 12 characters for the text.
        objConfig.SetColWidth(eLineType.eAdjustmentSavingLine, 1, iFullWidth - (iNumWidth + 4))
        ' iNumWidth + 4 = 10 for the value.
        objConfig.SetColWidth(eLineType.eAdjustmentSavingLine, 2, iNumWidth + 4)
        objConfig.SetColWidth(eLineType.eVatNoLine, 1, iFullWidth)
        objConfig.SetColWidth(eLineType.eLoyaltyMessageLine, 1, iFullWidth)
        ' The 2-character lead column for time-attendance lines.
        objConfig.SetColWidth(eLineType.eTAClerkDescJobCode, 1, iQtyWidth)
        ' 22 - 2 - 12 leaves 8 characters between the 2-character first column and the
        ' 12-character last column.
        objConfig.SetColWidth(eLineType.eTAClerkDescJobCode, 2, iFullWidth - iQtyWidth - 12)
        ' A fixed 12 for column 3, which does not follow iNumWidth.
        objConfig.SetColWidth(eLineType.eTAClerkDescJobCode, 3, 12)
        ' VB's / returns a Double that is then converted to Integer. 22 / 3 is 7.33, which becomes
        ' 7, so these three columns total 21 rather than 22.
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine1, 1, iFullWidth / 3)
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine1, 2, iFullWidth / 3)
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine1, 3, iFullWidth / 3)
        ' 7 + 7 + 7, the same rounding as eServiceEFTDataLine1.
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine2, 1, iFullWidth / 3)
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine2, 2, iFullWidth / 3)
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine2, 3, iFullWidth / 3)
        ' 22 / 2 gives exactly 11, so both halves together fill the line.
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine3, 1, iFullWidth / 2)
        objConfig.SetColWidth(eLineType.eServiceEFTDataLine3, 2, iFullWidth / 2)
        ' 22 - 6 - 6 = 10, then two 6-character columns.
        objConfig.SetColWidth(eLineType.eReportTitle_TwoValues, 1, iFullWidth - iNumWidth - iNumWidth)
        objConfig.SetColWidth(eLineType.eReportTitle_TwoValues, 2, iNumWidth)
        objConfig.SetColWidth(eLineType.eReportTitle_TwoValues, 3, iNumWidth)
        ' 12, then 22 - 12 - 6 = 4 for column 2, then iNumWidth for column 3.
        objConfig.SetColWidth(eLineType.eTADetailsLine, 1, 12)
        objConfig.SetColWidth(eLineType.eTADetailsLine, 2, iFullWidth - 12 - iNumWidth)
        objConfig.SetColWidth(eLineType.eTADetailsLine, 3, iNumWidth)
        ' Report subheadings span the full width.
        objConfig.SetColWidth(eLineType.eReportSubHeadingLine, 1, iFullWidth)
        ' Uses a literal 6 rather than iNumWidth. The two are equal now, but this split would not
        ' follow if iNumWidth were changed.
        objConfig.SetColWidth(eLineType.eReportDescriptionThenValue, 1, iFullWidth - 6)
        objConfig.SetColWidth(eLineType.eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

End Class
