' Fills a printer configuration with the column layout for a printer whose line is 27 wide. The
' method sets the configuration's MaxWidth, then calls SetColWidth once per column. Each call
' names a line type, a column number counted from 1, and that column's width. For most line types,
' the label column is worked out as whatever is left after the fixed columns, so the widths add up
' to 27. All changes go through the passed object's own members, and the caller's reference is
' never replaced.
Partial Public Class cPrintDocument
#Region "setup column widths for each line type"


    ''' <summary>
    ''' Every width here comes from the local constants, not from objConfig.MaxWidth. Changing the
    ''' printer width therefore means changing MAX_WIDTH, so that every derived column follows.
    ''' Columns are assigned in ascending order for each line type. This keeps the left-to-right
    ''' order readable when widths are adjusted.
    ''' </summary>
    Private Sub SetUp27WidthPrinter(ByRef objConfig As cPrinterConfig)


        Const MAX_WIDTH = 27

        ' 27 / 2 gives the Double 13.5. CInt rounds a half to the nearest even integer, so
        ' HALF_WIDTH is 14. Layouts split in halves below therefore come out as 14 and 13.
        Const HALF_WIDTH As Integer = CInt(MAX_WIDTH / 2)
        ' Fixed widths for the numeric and marker columns. The text columns next to them absorb
        ' the rest of the line, so a change here shrinks or grows the description, not the total.
        Const TAX_DRS_RATE_WIDTH As Integer = 6
        Const TAX_DRS_VALUE_WIDTH As Integer = 6
        Const REPORT_VALUE_WIDTH As Integer = 8
        Const TIME_WIDTH As Integer = 6
        Const SIGN_WIDTH As Integer = 2
        Const QTY_WIDTH As Integer = 2
        Const VALUE_WIDTH As Integer = 6

        ' Only members of objConfig are called inside the With block. The ByRef parameter is never
        ' reassigned.
        With objConfig
            ' This is stored for the config's users. The SetColWidth calls below do not read it
            ' back.
            .MaxWidth = MAX_WIDTH


            ' Single-column line types get the full width of 27.
            .SetColWidth(cPrintDocLine.eLineType.eDefault, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
            .SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

            .SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, MAX_WIDTH)
            ' A blank line is registered with one column of width 1 rather than the full line.
            .SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

            ' The left part is 17 and the right part is 27 - 17 = 10. Stock count lines use the
            ' same 17/10 split through 27 - 10.
            .SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
            .SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, MAX_WIDTH - 17)

            .SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, MAX_WIDTH - 10)
            .SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

            ' The clerk/time split is 15 and 12. The date/transaction header that follows is 18
            ' and 9.
            .SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, MAX_WIDTH - 12)
            .SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

            .SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, MAX_WIDTH - 9)
            .SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

            .SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, MAX_WIDTH)

            ' The item line has a quantity of 2, a description of 27 - 2 - 6 = 19 and a trailing
            ' 6-wide column. That totals 27.
            .SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, QTY_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, MAX_WIDTH - QTY_WIDTH - TIME_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, TIME_WIDTH)


            .SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, MAX_WIDTH)

            ' The kitchen item line uses 2 + 25. Columns 3 to 7 are registered with width 0, so
            ' the line still totals 27 while those columns exist with no space.
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, QTY_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, MAX_WIDTH - QTY_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
            .SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

            ' The instruction text gets 27 - 6 = 21 and the value gets 6.
            .SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, MAX_WIDTH - VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, VALUE_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, MAX_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, MAX_WIDTH)
            ' The part-dash line keeps the same 2-wide leading column as the total lines. The
            ' dashes take the other 25.
            .SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, MAX_WIDTH - SIGN_WIDTH)

            ' Total lines use a 2-wide sign and a value column of VALUE_WIDTH * 2 = 12. That
            ' leaves 27 - 2 - 12 = 13 for the label. Subtotal, bill total and media lines repeat
            ' this 2/13/12 layout.
            .SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, MAX_WIDTH - SIGN_WIDTH - VALUE_WIDTH * 2)
            .SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, VALUE_WIDTH * 2)

            .SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, SIGN_WIDTH)
            ' This layout uses a single VALUE_WIDTH: 2 + 19 + 6. Loyalty card points further down
            ' use the same split.
            .SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, MAX_WIDTH - VALUE_WIDTH - SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, VALUE_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, MAX_WIDTH - SIGN_WIDTH - VALUE_WIDTH * 2)
            .SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, VALUE_WIDTH * 2)

            ' Only the sign column is fixed, and the text takes the remaining 25.
            .SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, MAX_WIDTH - SIGN_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, MAX_WIDTH - SIGN_WIDTH - VALUE_WIDTH * 2)
            .SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, VALUE_WIDTH * 2)


            .SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, MAX_WIDTH - SIGN_WIDTH - VALUE_WIDTH * 2)
            .SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, VALUE_WIDTH * 2)

            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, MAX_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, MAX_WIDTH - 10)
            .SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

            .SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, MAX_WIDTH - SIGN_WIDTH)

            ' There are two 6-wide values on the right, so the label gets 27 - 12 = 15.
            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, MAX_WIDTH - VALUE_WIDTH - VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, VALUE_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, MAX_WIDTH - VALUE_WIDTH - SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, VALUE_WIDTH)


            ' Three 5-wide columns leave 27 - 15 = 12 for the first column.
            .SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, MAX_WIDTH - 5 - 5 - 5)
            .SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 5)
            .SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 5)
            .SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 5)

            ' The literal 12 is the two 6-wide columns that follow, so the first column is 15. The
            ' second open-tracks line repeats this.
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, MAX_WIDTH - 12)
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, MAX_WIDTH - 12)
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 6)
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, MAX_WIDTH)

            ' The 20-wide right column leaves 7 on the left.
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, MAX_WIDTH - 20)
            .SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 20)

            .SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, MAX_WIDTH)
            ' The 16-wide first column leaves 11. Signature, offset-heading and report-title lines
            ' split at 10 and 17 instead.
            .SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
            .SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, MAX_WIDTH - 16)

            .SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
            .SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, MAX_WIDTH - 10)

            .SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
            .SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, MAX_WIDTH - 10)

            .SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
            .SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, MAX_WIDTH - 10)

            .SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
            .SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, MAX_WIDTH - 16)

            ' Two report values of 8 leave 27 - 16 = 11 for the description.
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, MAX_WIDTH - REPORT_VALUE_WIDTH - REPORT_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, REPORT_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, REPORT_VALUE_WIDTH)

            ' The description gets only 27 - 7 - 8 - 8 = 4, because a 7-wide quantity sits before
            ' the two 8-wide values.
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, MAX_WIDTH - 7 - REPORT_VALUE_WIDTH - REPORT_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, REPORT_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, REPORT_VALUE_WIDTH)

            ' The description is the second column here, at 27 - 18 = 9, with 6-wide columns on
            ' each side.
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, 6)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, MAX_WIDTH - 6 - 6 - 6)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, 6)
            .SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, 6)

            ' The layout is 2 + (27 - 2 - 10 = 15) + 10.
            .SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, 2)
            .SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, MAX_WIDTH - 2 - 10)
            .SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

            .SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, MAX_WIDTH - VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, VALUE_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eImage, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, MAX_WIDTH)


            .SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, MAX_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, MAX_WIDTH - 7)
            .SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

            ' Lines with covers split at HALF_WIDTH, giving 14 and 13. Tab lines below do the
            ' same.
            .SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, HALF_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, MAX_WIDTH - HALF_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, HALF_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, MAX_WIDTH - HALF_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, MAX_WIDTH)
            ' The first column is HALF_WIDTH - 4 = 10. The parentheses make the second column 27 -
            ' 10 = 17, so the line totals 27.
            .SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, HALF_WIDTH - 4)
            .SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, MAX_WIDTH - (HALF_WIDTH - 4))
            .SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, MAX_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, MAX_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, MAX_WIDTH)

            ' MakeEven receives 27 - 2 - 6 = 19. Column 2 below is taken as the remainder, so the
            ' change line totals 27 whatever value comes back, provided it does not exceed 25.
            Dim evenValue As Integer = MakeEven(MAX_WIDTH - SIGN_WIDTH - TIME_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, MAX_WIDTH - (SIGN_WIDTH + evenValue))
            .SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, evenValue)

            ' Tax and DRS item lines both use 2 + 19 + 6, with TAX_DRS_VALUE_WIDTH as the value
            ' column.
            .SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, MAX_WIDTH - SIGN_WIDTH - TAX_DRS_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, TAX_DRS_VALUE_WIDTH)


            .SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, SIGN_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, MAX_WIDTH - SIGN_WIDTH - TAX_DRS_VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, TAX_DRS_VALUE_WIDTH)

            ' Three 6-wide rate columns leave 27 - 18 = 9 for the label. The header that follows
            ' uses identical widths, so header and item columns line up.
            .SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, MAX_WIDTH - (TAX_DRS_RATE_WIDTH * 3))
            .SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, TAX_DRS_RATE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, TAX_DRS_RATE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, TAX_DRS_RATE_WIDTH)


            .SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, MAX_WIDTH - (TAX_DRS_RATE_WIDTH * 3))
            .SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, TAX_DRS_RATE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, TAX_DRS_RATE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, TAX_DRS_RATE_WIDTH)

            ' This uses the same 14/13 half split as the covers lines.
            .SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, HALF_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, MAX_WIDTH - HALF_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, MAX_WIDTH - TIME_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, TIME_WIDTH)

            ' Two 6-wide time columns leave 15 for the guest text. The single-time guest line
            ' above uses 21 + 6.
            .SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, MAX_WIDTH - TIME_WIDTH * 2)
            .SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, TIME_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, TIME_WIDTH)

            ' The 12-wide label leaves 15 for the count.
            .SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 12)
            .SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, MAX_WIDTH - 12)

            .SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, MAX_WIDTH - 6)
            .SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, 6)

            ' The saving text gets 17 and the amount gets 10.
            .SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, MAX_WIDTH - 10)
            .SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, 10)

            .SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, MAX_WIDTH)

            .SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, MAX_WIDTH)

            ' The layout is 2 + (27 - 2 - 12 = 13) + 12.
            .SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, 2)
            .SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, MAX_WIDTH - 2 - 12)
            .SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 12)

            ' 27 / 3 is exactly 9.0, so each of the three columns is 9 and the line totals exactly
            ' 27 with nothing to round.
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, CInt(MAX_WIDTH / 3))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, CInt(MAX_WIDTH / 3))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, CInt(MAX_WIDTH / 3))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, CInt(MAX_WIDTH / 3))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, CInt(MAX_WIDTH / 3))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, CInt(MAX_WIDTH / 3))
            ' CInt(13.5) rounds to even, giving 14. The second column is 27 - 14 = 13, which keeps
            ' the total at 27.
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, CInt(MAX_WIDTH / 2))
            .SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, MAX_WIDTH - CInt(MAX_WIDTH / 2))

            ' Two 6-wide values leave 15 for the title.
            .SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, MAX_WIDTH - VALUE_WIDTH - VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, VALUE_WIDTH)
            .SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, VALUE_WIDTH)

            ' Two 12-wide columns leave 27 - 24 = 3 for the last one.
            .SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
            .SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
            .SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, MAX_WIDTH - 24)

            .SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, MAX_WIDTH)

            ' The description gets 21 and the value gets 6.
            .SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, MAX_WIDTH - 6)
            .SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

        End With


    End Sub



#End Region

End Class
