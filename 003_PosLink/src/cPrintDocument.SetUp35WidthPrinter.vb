' Fills a printer configuration with the layout for a printer 35 characters wide. It sets the
' maximum line width, then records a width for each 1-based column index of each print line type.
' Widths are built from a few local constants. For most line types one column is the full width
' minus the fixed columns, so the columns of a line add up to 35. Under Option Strict On, the
' Double results of the / divisions have to pass through CInt before they can be used as Integer
' widths.
Option Strict On
Imports CustomControl
Imports PosLink.cPrintDocLine.eLineType
Imports PosLink.PrintingConstants
Imports PosLink.WpfScreens.Printing
Imports EposWebComms.cRestaurantTextBook
Imports EposWebComms


Partial Public Class cPrintDocument

#Region "Printer Type Selections"

#Region "35 Width Printers"

    ''' <summary>
    ''' Works only by changing the cPrinterConfig passed in: it sets MaxWidth and makes a series of
    ''' SetColWidth calls. Each call gives a line type, a column index starting at 1 and a width.
    ''' </summary>
    Private Sub SetUp35WidthPrinter(ByRef objConfig As cPrinterConfig)

        Const col As Integer = 35
        ' CInt(35 / 2) turns 17.5 into 18, so every two-way split built on col2 gives 18 to the
        ' first column and 17 to the second.
        Const col2 As Integer = CInt(col / 2)
        ' colQty (4) is the leading column and colMoney (8) the right-hand value column of many
        ' line types, which then come out as 4 + 23 + 8 = 35.
        Const colQty As Integer = 4
        Const colMoney As Integer = 8

        Const col3 As Integer = CInt(col / 4)
        ' col3Place is the width of each value column in the standard report detail layouts below.
        Const col3Place As Integer = 10

        ' MaxWidth gets the same 35 that the width expressions below subtract from.
        objConfig.MaxWidth = col

        ' Single-column line types get one column spanning the full 35.
        objConfig.SetColWidth(eDefault, 1, col)
        objConfig.SetColWidth(eKPFooterLine, 1, col)
        objConfig.SetColWidth(eKPCategoryLine, 1, col)
        objConfig.SetColWidth(eCorrectionRefundLine, 1, col)

        ' These two columns are fixed at 10 each, 20 in total, and do not depend on col.
        objConfig.SetColWidth(eGarlarexVoucher, 1, 10) 'Used as First Fixed Column
        objConfig.SetColWidth(eGarlarexVoucher, 2, 10) 'Used as Second Fixed Column

        objConfig.SetColWidth(eRawDataLine, 1, col)
        ' A blank line gets one column of width 1 instead of the full width.
        objConfig.SetColWidth(eBlankLine, 1, 1)
        ' Splits the header into 17 and 35 - 17 = 18.
        objConfig.SetColWidth(eHeaderLineClerkTillDesc, 1, 17)
        objConfig.SetColWidth(eHeaderLineClerkTillDesc, 2, col - 17)
        ' 25 + 10 = 35.
        objConfig.SetColWidth(eStockCountItem, 1, col - 10)
        objConfig.SetColWidth(eStockCountItem, 2, 10)

        ' 23 + 12 = 35.
        objConfig.SetColWidth(eKPClerkAndTime, 1, col - 12)
        objConfig.SetColWidth(eKPClerkAndTime, 2, 12)

        ' 26 + 9 = 35.
        objConfig.SetColWidth(eHeaderLineDateTrans, 1, col - 9)
        objConfig.SetColWidth(eHeaderLineDateTrans, 2, 9)


        objConfig.SetColWidth(eHeaderLineText, 1, col)

        objConfig.SetColWidth(eDuplicateReceiptLine, 1, col)
        objConfig.SetColWidth(eGiftReceiptLine, 1, col)

        objConfig.SetColWidth(eFooterLineText, 1, col)
        ' Item lines use 4 + (35 - 4 - 8 = 23) + 8.
        objConfig.SetColWidth(eItemLine, 1, colQty)
        objConfig.SetColWidth(eItemLine, 2, col - colQty - colMoney)
        objConfig.SetColWidth(eItemLine, 3, colMoney)

        ' Test Print Line
        objConfig.SetColWidth(ePrintTestLine, 1, col)

        ' The first two columns, 4 + 31, already fill the line, so columns 3 to 7 are registered
        ' with zero width.
        objConfig.SetColWidth(eKPItemLine, 1, colQty)
        objConfig.SetColWidth(eKPItemLine, 2, col - colQty)
        objConfig.SetColWidth(eKPItemLine, 3, 0)
        objConfig.SetColWidth(eKPItemLine, 4, 0)
        objConfig.SetColWidth(eKPItemLine, 5, 0)
        objConfig.SetColWidth(eKPItemLine, 6, 0)
        objConfig.SetColWidth(eKPItemLine, 7, 0)

        ' 27 + 8 = 35.
        objConfig.SetColWidth(eDeliveryInstructionLine, 1, col - colMoney)

        objConfig.SetColWidth(eDeliveryInstructionLine, 2, colMoney)

        ' Text Wrap
        objConfig.SetColWidth(eAddTextWrapLine, 1, col)

        objConfig.SetColWidth(eFullDashesLine, 1, col)
        ' 4 + 31 = 35.
        objConfig.SetColWidth(ePartDashesLine, 1, colQty)
        objConfig.SetColWidth(ePartDashesLine, 2, col - colQty)
        ' The value column is double money width: 4 + (35 - 4 - 16 = 15) + 16. eSubTotalLine and
        ' eBillTotalLine repeat this split.
        objConfig.SetColWidth(eTotalLine, 1, colQty)
        objConfig.SetColWidth(eTotalLine, 2, col - colQty - (colMoney * 2))
        objConfig.SetColWidth(eTotalLine, 3, colMoney * 2)

        ' Unlike eTotalLine, the value column here is a single money width: 4 + 23 + 8.
        objConfig.SetColWidth(eOtherTotalLine, 1, colQty)
        objConfig.SetColWidth(eOtherTotalLine, 2, col - colMoney - colQty)
        objConfig.SetColWidth(eOtherTotalLine, 3, colMoney)

        objConfig.SetColWidth(eSubTotalLine, 1, colQty)
        objConfig.SetColWidth(eSubTotalLine, 2, col - colQty - (colMoney * 2))
        objConfig.SetColWidth(eSubTotalLine, 3, colMoney * 2)


        ' 4 + 31 = 35.
        objConfig.SetColWidth(eTotalToPayLine, 1, colQty)
        objConfig.SetColWidth(eTotalToPayLine, 2, col - colQty)

        objConfig.SetColWidth(eBillTotalLine, 1, colQty)
        objConfig.SetColWidth(eBillTotalLine, 2, col - colQty - (colMoney * 2))
        objConfig.SetColWidth(eBillTotalLine, 3, colMoney * 2)

        '--------------------------------
        'Media Column
        '--------------------------------

        objConfig.SetColWidth(eMediaLine, 1, colQty)
        ' Media lines use the same 4 + 15 + 16 split as the total lines.
        objConfig.SetColWidth(eMediaLine, 2, col - colQty - (colMoney * 2))
        objConfig.SetColWidth(eMediaLine, 3, colMoney * 2)

        ' 4 + 31 = 35.
        objConfig.SetColWidth(eMediaGuestLine, 1, colQty)
        objConfig.SetColWidth(eMediaGuestLine, 2, col - colQty)

        ' 20 + 15 = 35.
        objConfig.SetColWidth(eDepositTakenStatementLine, 1, 20)
        objConfig.SetColWidth(eDepositTakenStatementLine, 2, col - 20)

        '--------------------------------

        objConfig.SetColWidth(eTaxIDLine, 1, 8)
        ' 8 + 27 = 35.
        objConfig.SetColWidth(eTaxIDLine, 2, col - 8)

        objConfig.SetColWidth(eRoomStatementLine, 1, 11)
        ' The middle column takes what the 11 and 7 leave: 35 - 18 = 17.
        objConfig.SetColWidth(eRoomStatementLine, 2, col - 11 - 7)
        objConfig.SetColWidth(eRoomStatementLine, 3, 7) ' Room No

        objConfig.SetColWidth(eLoyaltyName, 1, col)
        ' 25 + 10 = 35.
        objConfig.SetColWidth(eRoomSummary, 1, col - 10)
        objConfig.SetColWidth(eRoomSummary, 2, 10)
        ' 19 + 8 + 8 = 35.
        objConfig.SetColWidth(eLoyaltyPoints, 1, col - colMoney - colMoney)
        objConfig.SetColWidth(eLoyaltyPoints, 2, colMoney)
        objConfig.SetColWidth(eLoyaltyPoints, 3, colMoney)

        ' 4 + 23 + 8, the same split as eOtherTotalLine.
        objConfig.SetColWidth(eLoyaltyCardPoints, 1, colQty)
        objConfig.SetColWidth(eLoyaltyCardPoints, 2, col - colMoney - colQty)
        objConfig.SetColWidth(eLoyaltyCardPoints, 3, colMoney)

        '-------------------------------------------------
        ' Standard Report Layout

        objConfig.SetColWidth(eReport4Cols, 1, col - 6 - 6 - 6)
        ' Column 1 is 35 - 18 = 17, followed by three 6-wide columns.
        objConfig.SetColWidth(eReport4Cols, 2, 6)
        objConfig.SetColWidth(eReport4Cols, 3, 6)
        objConfig.SetColWidth(eReport4Cols, 4, 6)

        '-------------------------------------------------
        ' TP07 Layouts

        ' Covers + Tab + Open Check(s)
        '|             1            | 2 |  3 |
        '|      1           |    2     |  3 |
        '|             1            | 2  |    |
        '|    1       |   2         |      3 |
        '|             1            |  2 |
        '|                 1                 |
        '|    1      |'LINE_FEED' |      LF |

        objConfig.SetColWidth(eOpenTracksLine1, 1, col - 12)
        ' Gives 23 + 6 + 6, with column 1 taking what the two 6-wide columns leave.
        objConfig.SetColWidth(eOpenTracksLine1, 2, 6)
        objConfig.SetColWidth(eOpenTracksLine1, 3, 6)

        ' 19 + 10 + 6 = 35.
        objConfig.SetColWidth(eOpenTracksLine2, 1, col - 16)
        objConfig.SetColWidth(eOpenTracksLine2, 2, 10)
        objConfig.SetColWidth(eOpenTracksLine2, 3, 6)

        ' The third open-tracks line has a single full-width column.
        objConfig.SetColWidth(eOpenTracksLine3, 1, col)

        ' 19 + 16 = 35.
        objConfig.SetColWidth(eOpenTracksLine4, 1, col - 16)
        objConfig.SetColWidth(eOpenTracksLine4, 2, 16)

        '-------------------------------------------------
        ' Tables Layout
        ' Covers + OpenTableNumber
        '| OpenTableNumber |  Covers |
        '|      1         |' ' |  2    |

        objConfig.SetColWidth(eClosedTablesHeaderLine, 1, col)
        ' 16 + 19 = 35.
        objConfig.SetColWidth(eClosedTablesDetailLine, 1, 16)
        objConfig.SetColWidth(eClosedTablesDetailLine, 2, col - 16)

        ' 10 + 25 = 35.
        objConfig.SetColWidth(eSignatureLine, 1, 10)
        objConfig.SetColWidth(eSignatureLine, 2, col - 10)

        '-------------------------------------------------
        ' Report Layouts
        objConfig.SetColWidth(eReportOffsetHeadingLine, 1, 10)       ' Report heading width
        ' Together with the 10 above, this gives 25 for the heading's second column.
        objConfig.SetColWidth(eReportOffsetHeadingLine, 2, col - 10)
        objConfig.SetColWidth(eReport2TitleLine, 1, 10)
        objConfig.SetColWidth(eReport2TitleLine, 2, col - 10)
        ' A fixed 16 followed by the remaining 19.
        objConfig.SetColWidth(eFixed16ThenValue, 1, 16)
        objConfig.SetColWidth(eFixed16ThenValue, 2, col - 16)
        ' 15 + 10 + 10, with the description absorbing the remainder.
        objConfig.SetColWidth(eStdReportDetail, 1, col - col3Place - col3Place)
        objConfig.SetColWidth(eStdReportDetail, 2, col3Place)
        objConfig.SetColWidth(eStdReportDetail, 3, col3Place)
        ' The description gets 35 - 7 - 10 - 10 = 8, followed by a 7-wide quantity column and two
        ' 10-wide values.
        objConfig.SetColWidth(eStdReportDetail_1Qty_2Val, 1, col - 7 - col3Place - col3Place)
        objConfig.SetColWidth(eStdReportDetail_1Qty_2Val, 2, 7)
        objConfig.SetColWidth(eStdReportDetail_1Qty_2Val, 3, col3Place)
        objConfig.SetColWidth(eStdReportDetail_1Qty_2Val, 4, col3Place)
        ' 8 + 11 + 8 + 8: only column 2 absorbs the remainder, so the other three stay at money
        ' width.
        objConfig.SetColWidth(eStdReportDetail4Col, 1, colMoney)
        objConfig.SetColWidth(eStdReportDetail4Col, 2, col - colMoney - colMoney - colMoney)
        objConfig.SetColWidth(eStdReportDetail4Col, 3, colMoney)
        objConfig.SetColWidth(eStdReportDetail4Col, 4, colMoney)
        ' 4 + (35 - 4 - 10 = 21) + 10.
        objConfig.SetColWidth(eTextJournalLine, 1, colQty)
        objConfig.SetColWidth(eTextJournalLine, 2, col - colQty - col3Place)
        objConfig.SetColWidth(eTextJournalLine, 3, col3Place)
        ' 27 + 8 = 35.
        objConfig.SetColWidth(eDescriptionLeftValueRight, 1, col - colMoney)
        objConfig.SetColWidth(eDescriptionLeftValueRight, 2, colMoney)

        '----------------------------------------------
        ' TP07 - 35 col
        objConfig.SetColWidth(eTableLine, 1, col)
        ' These order-identification lines each get one full-width column.
        objConfig.SetColWidth(eTrackNumberLine, 1, col)
        objConfig.SetColWidth(eTabLine, 1, col)
        objConfig.SetColWidth(eWebOrderLine, 1, col)
        objConfig.SetColWidth(eRoomNoLine, 1, col)

        'Images
        objConfig.SetColWidth(eImage, 1, col)
        ' Image and QR code lines are registered like text lines, with one column as wide as
        ' MaxWidth.
        objConfig.SetColWidth(eQRCode, 1, col)

        objConfig.SetColWidth(eRollNextLabel, 1, col)

        'PLULabels - Stand Alone labels
        objConfig.SetColWidth(ePLULabelTextLine, 1, col)

        ' 29 + 6 = 35.
        objConfig.SetColWidth(ePluLabelDescPriceLine, 1, col - 6)
        objConfig.SetColWidth(ePluLabelDescPriceLine, 2, 6)

        'New TabLine - for when 2 columns are present
        objConfig.SetColWidth(eTableLineWithCovers, 1, col2)
        ' 18 + 17, as for eTabLineWithCovers below.
        objConfig.SetColWidth(eTableLineWithCovers, 2, col - col2)

        objConfig.SetColWidth(eTabLineWithCovers, 1, col2)
        objConfig.SetColWidth(eTabLineWithCovers, 2, col - col2)


        '---------------------------------------------
        ' EFT Receipt

        objConfig.SetColWidth(eEFTReceiptLine1, 1, col)

        ' With col2 at 18 these two columns are 14 and 21.
        objConfig.SetColWidth(eEFTReceiptLine2, 1, (col2 - 4))
        ' The second column is col minus the first, so the pair always totals 35.
        objConfig.SetColWidth(eEFTReceiptLine2, 2, col - (col2 - 4))

        objConfig.SetColWidth(eBillNoLine, 1, col)
        objConfig.SetColWidth(eCoversLine, 1, col)
        objConfig.SetColWidth(eSeatAreaLine, 1, col)
        objConfig.SetColWidth(eDeliveryLocationLine, 1, col)
        objConfig.SetColWidth(eTrackNameLine, 1, col)

        objConfig.SetColWidth(eVoucherLine, 1, col)

        objConfig.SetColWidth(eRawNoConvert, 1, col)

        ' MakeEven receives 35 - 4 - 8 = 23. Whatever it returns, column 2 of eChangeLine is
        ' computed as 35 minus colQty and that result, so the three columns still total 35.
        Dim newMoneyCol As Integer = MakeEven(col - colQty - colMoney)

        objConfig.SetColWidth(eChangeLine, 1, colQty)
        objConfig.SetColWidth(eChangeLine, 2, col - (colQty + newMoneyCol))
        objConfig.SetColWidth(eChangeLine, 3, newMoneyCol)

        ' 4 + 23 + 8, the same as eItemLine; eDRSItem below repeats it.
        objConfig.SetColWidth(eTaxItem, 1, colQty)
        objConfig.SetColWidth(eTaxItem, 2, col - colQty - colMoney)
        objConfig.SetColWidth(eTaxItem, 3, colMoney)

        objConfig.SetColWidth(eDRSItem, 1, colQty)
        objConfig.SetColWidth(eDRSItem, 2, col - colQty - colMoney)
        objConfig.SetColWidth(eDRSItem, 3, colMoney)

        ' The description gets 35 - 24 = 11, followed by three 8-wide values. eTaxHeaderNew uses
        ' identical widths, so its headings share the value columns' positions.
        objConfig.SetColWidth(eTaxItemNew, 1, col - (colMoney * 3))
        objConfig.SetColWidth(eTaxItemNew, 2, colMoney)
        objConfig.SetColWidth(eTaxItemNew, 3, colMoney)
        objConfig.SetColWidth(eTaxItemNew, 4, colMoney)

        objConfig.SetColWidth(eTaxHeaderNew, 1, col - (colMoney * 3))
        objConfig.SetColWidth(eTaxHeaderNew, 2, colMoney)
        objConfig.SetColWidth(eTaxHeaderNew, 3, colMoney)
        objConfig.SetColWidth(eTaxHeaderNew, 4, colMoney)

        ' 18 + 17 = 35.
        objConfig.SetColWidth(eGivexHeader, 1, col2)
        objConfig.SetColWidth(eGivexHeader, 2, col - col2)

        ' 27 + 8 = 35.
        objConfig.SetColWidth(ePlayLinkGuestLine, 1, col - colMoney)
        objConfig.SetColWidth(ePlayLinkGuestLine, 2, colMoney)

        ' 19 + 8 + 8 = 35.
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 1, col - (colMoney * 2))
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 2, colMoney)
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 3, colMoney)

        ' 1 * 16 is simply 16, leaving 19 for column 2.
        objConfig.SetColWidth(eItemCountLine, 1, 1 * 16)
        objConfig.SetColWidth(eItemCountLine, 2, col - 1 * 16)

        ' 27 + 8 = 35.
        objConfig.SetColWidth(eTextValueLine, 1, col - colMoney)
        objConfig.SetColWidth(eTextValueLine, 2, colMoney)

        ' The value column is money width plus 4, giving 23 + 12.
        objConfig.SetColWidth(eAdjustmentSavingLine, 1, col - (colMoney + 4))
        objConfig.SetColWidth(eAdjustmentSavingLine, 2, colMoney + 4)

        objConfig.SetColWidth(eVatNoLine, 1, col)

        objConfig.SetColWidth(eLoyaltyMessageLine, 1, col)

        ' 4 + (35 - 4 - 16 = 15) + 16.
        objConfig.SetColWidth(eTAClerkDescJobCode, 1, colQty)
        objConfig.SetColWidth(eTAClerkDescJobCode, 2, col - colQty - 16)
        objConfig.SetColWidth(eTAClerkDescJobCode, 3, 16)

        'Service EFT Number
        objConfig.SetColWidth(eServiceEFTDataLine1, 1, CInt(col / 3))
        ' As in column 1, CInt(35 / 3) rounds 11.67 up to 12, so the first two columns are 12
        ' wide and the third takes the remaining 11.
        objConfig.SetColWidth(eServiceEFTDataLine1, 2, CInt(col / 3))
        objConfig.SetColWidth(eServiceEFTDataLine1, 3, col - 2 * CInt(col / 3))

        ' Uses the same 12, 12, 11 split as eServiceEFTDataLine1.
        objConfig.SetColWidth(eServiceEFTDataLine2, 1, CInt(col / 3))
        objConfig.SetColWidth(eServiceEFTDataLine2, 2, CInt(col / 3))
        objConfig.SetColWidth(eServiceEFTDataLine2, 3, col - 2 * CInt(col / 3))

        ' CInt(35 / 2) rounds half to even, giving 18 for the first column and 17 for the second.
        objConfig.SetColWidth(eServiceEFTDataLine3, 1, CInt(col / 2))
        objConfig.SetColWidth(eServiceEFTDataLine3, 2, col - CInt(col / 2))

        ' 19 + 8 + 8 = 35.
        objConfig.SetColWidth(eReportTitle_TwoValues, 1, col - colMoney - colMoney)
        objConfig.SetColWidth(eReportTitle_TwoValues, 2, colMoney)
        objConfig.SetColWidth(eReportTitle_TwoValues, 3, colMoney)

        ' 12 + 12 + 11 = 35.
        objConfig.SetColWidth(eTADetailsLine, 1, 12)    ' TimeIn
        objConfig.SetColWidth(eTADetailsLine, 2, 12)    ' TimeOut
        objConfig.SetColWidth(eTADetailsLine, 3, col - 24)    ' Total

        objConfig.SetColWidth(eReportSubHeadingLine, 1, col)

        ' 29 + 6 = 35.
        objConfig.SetColWidth(eReportDescriptionThenValue, 1, col - 6)
        objConfig.SetColWidth(eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

#End Region

End Class
