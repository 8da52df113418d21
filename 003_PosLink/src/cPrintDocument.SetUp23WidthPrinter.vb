' Builds the column layout a cPrinterConfig uses for printers that are 23 characters wide. The
' single Sub sets MaxWidth to 23, gives eDefault one full-width column, then calls SetColWidth
' once per column of each line type, numbering columns from 1. Most multi-column rows mix fixed
' widths (a 2-character leading column, 6- or 8-character value columns, or literal widths such as
' 10, 12 or 16) with one flexible column computed as 23 minus the fixed ones, so editing
' intWidth1Col resizes those flexible columns automatically. Nothing is returned: the caller's
' objConfig is changed in place, and each call is independent of the others.
Imports PosLink.PrintConstants
Imports PosLink.clsDataResource
Imports PosLink.clsDataResource.DataResourceVariables.ePrinterPaperSize
Imports PosLink.clsPOSPrinting.ePrinterTypes
Imports Microsoft.VisualBasic.Strings
Imports PosLink.clsThemeHandler
Imports System.Net.Http.Headers
Imports System.Security.Claims

Partial Public Class cPrintDocument

#Region " 23 Width Printing SetUp"
    ''' <summary>
    ''' Runs straight through with no branching, so every line type listed here always gets the same
    ''' widths for this printer; a line type that must fit the 23-character width needs its own
    ''' SetColWidth calls added here.
    ''' </summary>
    Private Sub SetUp23WidthPrinter(ByRef objConfig As cPrinterConfig)

        ' Full printable width in characters; every flexible column below is derived by
        ' subtracting fixed widths from this value, so the rows that use it keep summing to 23.
        Dim intWidth1Col As Integer = 23
        ' The / operator is floating-point division in Visual Basic, so 23 / 2 gives 11.5, and the
        ' implicit Integer conversion rounds half to even, giving 12 rather than a truncated 11;
        ' the two-column splits that use it come out as 12 and 11.
        Dim intWidth2Col As Integer = intWidth1Col / 2
        ' Width of the value column placed on the right of item, total, tax and report rows;
        ' changing it moves the split point of every row that subtracts it from the full width.
        Dim intWidth3Col1 As Integer = 6
        ' Width of the narrow leading column used by item, total, media, tax and similar rows.
        Dim intWidth3Col2 As Integer = 2
        ' Width of each of the two value columns in eStdReportDetail.
        Dim intWidth4Col As Integer = 8
        ' 23 / 4 is 5.75, which the Integer conversion rounds to 6.
        Dim intWidth5Col As Integer = intWidth1Col / 4

        '-------------------------------------------------------------------------------------------------------
        '
        '   INTERNAL LAYOUTS
        '
        '-------------------------------------------------------------------------------------------------------

        objConfig.MaxWidth = intWidth1Col


        '
        ' ------------------------------------------------------------------------------------------------------
        ' DEFAULT COLUMN LAYOUTS
        ' ------------------------------------------------------------------------------------------------------
        '

        objConfig.SetColWidth( _
        eDefault, _
        1, _
        intWidth1Col)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' COLUMN LAYOUT OVERRIDES
        ' ------------------------------------------------------------------------------------------------------
        '


        objConfig.SetColWidth( _
        eKPFooterLine, _
        1, _
        intWidth1Col)

        ' Kitchen category lines, like the footer line above, print as one column spanning the
        ' full 23 characters.
        objConfig.SetColWidth( _
        eKPCategoryLine, _
        1, _
        intWidth1Col)

        objConfig.SetColWidth( _
        eCorrectionRefundLine, _
        1, _
        intWidth1Col)

        ' Both voucher columns are fixed at 10 characters, so this row takes 20 of the 23
        ' characters whatever intWidth1Col is set to.
        objConfig.SetColWidth( _
        eGarlarexVoucher, _
        1, _
        10)

        objConfig.SetColWidth( _
        eGarlarexVoucher, _
        2, _
        10)

        objConfig.SetColWidth( _
        eRawDataLine, _
        1, _
        intWidth1Col)

        ' A blank line needs only a single one-character column.
        objConfig.SetColWidth( _
        eBlankLine, _
        1, _
        1)

        ' Column 1 gets a fixed 17 characters and column 2 the remaining 6, because the second
        ' call subtracts the same 17.
        objConfig.SetColWidth( _
        eHeaderLineClerkTillDesc, _
        1, _
        17)

        objConfig.SetColWidth( _
        eHeaderLineClerkTillDesc, _
        2, _
        intWidth1Col -
        17)

        ' Column 1 is 23 - 10 = 13 characters and column 2 is fixed at 10; changing the literal 10
        ' here means changing it in the next call as well so the row still totals 23.
        objConfig.SetColWidth( _
        eStockCountItem, _
        1, _
        intWidth1Col -
        10)

        objConfig.SetColWidth( _
        eStockCountItem, _
        2, _
        10)

        ' Gives column 1 the 11 characters left after the fixed 12-character column 2.
        objConfig.SetColWidth( _
        eKPClerkAndTime, _
        1, _
        intWidth1Col -
        12)

        objConfig.SetColWidth( _
        eKPClerkAndTime, _
        2, _
        12)

        ' Column 1 gets 23 - 9 = 14 characters and column 2 a fixed 9.
        objConfig.SetColWidth( _
        eHeaderLineDateTrans, _
        1, _
        intWidth1Col -
        9)

        objConfig.SetColWidth( _
        eHeaderLineDateTrans, _
        2, _
        9)

        ' The header text, duplicate, gift and footer lines that follow each use one full-width
        ' column.
        objConfig.SetColWidth( _
        eHeaderLineText, _
        1, _
        intWidth1Col)

        objConfig.SetColWidth( _
        eDuplicateReceiptLine, _
        1, _
        intWidth1Col)

        objConfig.SetColWidth( _
        eGiftReceiptLine, _
        1, _
        intWidth1Col)

        objConfig.SetColWidth( _
        eFooterLineText, _
        1, _
        intWidth1Col)

        '
        '
        ' Item line
        '
        '
        objConfig.SetColWidth( _
        eItemLine, _
        1, _
        intWidth3Col2)

        ' The item description column is whatever the 2-character leading column and the
        ' 6-character value column leave: 23 - 2 - 6 = 15, so the three item columns total 23.
        objConfig.SetColWidth( _
        eItemLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        intWidth3Col1)

        ' Value column of the item row, using the shared 6-character width.
        objConfig.SetColWidth( _
        eItemLine, _
        3, _
        intWidth3Col1)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' Print Test
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth( _
        ePrintTestLine, _
        1, _
        intWidth1Col)


        '
        '
        ' KP Item line
        '
        '
        objConfig.SetColWidth( _
        eKPItemLine, _
        1, _
        intWidth3Col2)

        ' Column 2 takes all 21 characters after the 2-character leading column.
        objConfig.SetColWidth( _
        eKPItemLine, _
        2, _
        intWidth1Col -
        intWidth3Col2)

        ' Columns 3 to 7 of the kitchen item row are explicitly given zero width, so this layout
        ' prints only the first two columns on a 23-character printer.
        objConfig.SetColWidth( _
        eKPItemLine, _
        3, _
        0)

        objConfig.SetColWidth( _
        eKPItemLine, _
        4, _
        0)

        objConfig.SetColWidth( _
        eKPItemLine, _
        5, _
        0)

        objConfig.SetColWidth( _
        eKPItemLine, _
        6, _
        0)

        objConfig.SetColWidth( _
        eKPItemLine, _
        7, _
        0)

        '
        ' Delivery instruction line
        '
        objConfig.SetColWidth( _
        eDeliveryInstructionLine, _
        1, _
        intWidth1Col -
        intWidth3Col1)

        ' The instruction text in column 1 gets 23 - 6 = 17 characters and column 2 the remaining
        ' 6.
        objConfig.SetColWidth( _
        eDeliveryInstructionLine, _
        2, _
        intWidth3Col1)

        '
        '
        ' Add text wrap
        '
        '
        objConfig.SetColWidth( _
        eAddTextWrapLine, _
        1, _
        intWidth1Col)

        '
        ' Generic Full Dashes line
        '
        objConfig.SetColWidth( _
        eFullDashesLine, _
        1, _
        intWidth1Col)

        '
        '
        ' Part Dashes line
        '
        '
        objConfig.SetColWidth( _
        ePartDashesLine, _
        1, _
        intWidth3Col2)

        ' Same 2 + 21 split as the kitchen item row.
        objConfig.SetColWidth( _
        ePartDashesLine, _
        2, _
        intWidth1Col -
        intWidth3Col2)

        '
        '
        ' Total line
        '
        '

        objConfig.SetColWidth( _
        eTotalLine, _
        1, _
        intWidth3Col2)

        ' The right-hand column is double the value width (12), so the middle column is 23 - 2 -
        ' 12 = 9.
        objConfig.SetColWidth( _
        eTotalLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        (intWidth3Col1 * 2))

        ' Double-width value column of 12 characters; the middle column above shrinks by the same
        ' amount, so the row still totals 23.
        objConfig.SetColWidth( _
        eTotalLine, _
        3, _
        intWidth3Col1 * 2)

        '
        ' Other Total line
        '

        objConfig.SetColWidth( _
        eOtherTotalLine, _
        1, _
        intWidth3Col2)

        ' Unlike eTotalLine this row uses a single 6-character value column, leaving 23 - 6 - 2 =
        ' 15 for the text.
        objConfig.SetColWidth( _
        eOtherTotalLine, _
        2, _
        intWidth1Col -
        intWidth3Col1 -
        intWidth3Col2)

        objConfig.SetColWidth( _
        eOtherTotalLine, _
        3, _
        intWidth3Col1)

        '
        ' Sub totals
        '
        objConfig.SetColWidth( _
        eSubTotalLine, _
        1, _
        intWidth3Col2)

        ' Same 2 / 9 / 12 split as eTotalLine.
        objConfig.SetColWidth( _
        eSubTotalLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        (intWidth3Col1 * 2))

        objConfig.SetColWidth( _
        eSubTotalLine, _
        3, _
        intWidth3Col1 * 2)

        '
        ' Total to Pay
        '
        objConfig.SetColWidth( _
        eTotalToPayLine, _
        1, _
        intWidth3Col2)

        ' Only two columns: the 2-character leading column and 21 for the rest.
        objConfig.SetColWidth( _
        eTotalToPayLine, _
        2, _
        intWidth1Col -
        intWidth3Col2)

        '
        ' Bill total
        '
        objConfig.SetColWidth( _
        eBillTotalLine, _
        1, _
        intWidth3Col2)

        ' Bill totals use the same 2 / 9 / 12 split as eTotalLine and eSubTotalLine.
        objConfig.SetColWidth( _
        eBillTotalLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        (intWidth3Col1 * 2))

        objConfig.SetColWidth( _
        eBillTotalLine, _
        3, _
        intWidth3Col1 * 2)

        '
        ' Media line
        '
        objConfig.SetColWidth( _
        eMediaLine, _
        1, _
        intWidth3Col2)

        ' Media rows follow the same 2 / 9 / 12 split.
        objConfig.SetColWidth( _
        eMediaLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        (intWidth3Col1 * 2))

        objConfig.SetColWidth( _
        eMediaLine, _
        3, _
        intWidth3Col1 * 2)
        '
        '
        ' Loyalty Name
        '

        objConfig.SetColWidth( _
        eLoyaltyName, _
        1, _
        intWidth1Col)

        '
        '
        ' Room summary
        '
        '

        objConfig.SetColWidth( _
        eRoomSummary, _
        1, _
        intWidth1Col -
        10)

        ' Column 1 is 23 - 10 = 13 characters and column 2 a fixed 10.
        objConfig.SetColWidth( _
        eRoomSummary, _
        2, _
        10)

        '
        '
        'Media and guest line
        '
        '
        objConfig.SetColWidth( _
        eMediaGuestLine, _
        1, _
        intWidth3Col2)

        ' Two columns of 2 and 21 characters.
        objConfig.SetColWidth( _
        eMediaGuestLine, _
        2, _
        intWidth1Col -
        intWidth3Col2)

        '
        '
        ' Wordpay Loyalty points line
        ' First part (lyrics) then (value) then (credit/debit)
        '
        '
        objConfig.SetColWidth( _
        eLoyaltyPoints, _
        1, _
        intWidth1Col -
        intWidth3Col1 -
        intWidth3Col1)

        ' Columns 2 and 3 are 6 characters each, leaving 23 - 6 - 6 = 11 for column 1.
        objConfig.SetColWidth( _
        eLoyaltyPoints, _
        2, _
        intWidth3Col1)

        objConfig.SetColWidth( _
        eLoyaltyPoints, _
        3, _
        intWidth3Col1)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' eLoyaltyCardPoints
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth( _
        eLoyaltyCardPoints, _
        1, _
        intWidth3Col2)

        ' Splits the row 2 / 15 / 6.
        objConfig.SetColWidth( _
        eLoyaltyCardPoints, _
        2, _
        intWidth1Col -
        intWidth3Col1 -
        intWidth3Col2)

        objConfig.SetColWidth( _
        eLoyaltyCardPoints, _
        3, _
        intWidth3Col1)
        '
        ' ------------------------------------------------------------------------------------------------------
        ' Report lines
        ' ------------------------------------------------------------------------------------------------------
        '

        ' 4 Columns
        '
        '
        objConfig.SetColWidth( _
        eReport4Cols, _
        1, _
        intWidth1Col -
        5 -
        5 -
        5)

        ' Three fixed 5-character columns follow a first column of 23 - 15 = 8 characters.
        objConfig.SetColWidth( _
        eReport4Cols, _
        2, _
        5)

        objConfig.SetColWidth( _
        eReport4Cols, _
        3, _
        5)

        objConfig.SetColWidth( _
        eReport4Cols, _
        4, _
        5)

        '
        '
        ' Open track lines
        '
        '
        objConfig.SetColWidth( _
        eOpenTracksLine1, _
        1, _
        intWidth1Col -
        12)

        ' Columns 2 and 3 are 6 characters each, matching the 12 subtracted for column 1, which
        ' leaves 11.
        objConfig.SetColWidth( _
        eOpenTracksLine1, _
        2, _
        6)

        objConfig.SetColWidth( _
        eOpenTracksLine1, _
        3, _
        6)

        ' Same 11 / 6 / 6 split as eOpenTracksLine1.
        objConfig.SetColWidth( _
        eOpenTracksLine2, _
        1, _
        intWidth1Col -
        12)

        objConfig.SetColWidth( _
        eOpenTracksLine2, _
        2, _
        6)

        objConfig.SetColWidth( _
        eOpenTracksLine2, _
        3, _
        6)

        ' The third open-tracks line is a single full-width column.
        objConfig.SetColWidth( _
        eOpenTracksLine3, _
        1, _
        intWidth1Col)

        ' Column 2 is a fixed 20 characters, so column 1 is left with only 23 - 20 = 3.
        objConfig.SetColWidth( _
        eOpenTracksLine4, _
        1, _
        intWidth1Col -
        20)

        objConfig.SetColWidth( _
        eOpenTracksLine4, _
        2, _
        20)

        ' Closed Tables
        objConfig.SetColWidth( _
        eClosedTablesHeaderLine, _
        1, _
        intWidth1Col)

        ' A fixed 16-character column 1 and 23 - 16 = 7 for column 2.
        objConfig.SetColWidth( _
        eClosedTablesDetailLine, _
        1, _
        16)

        objConfig.SetColWidth( _
        eClosedTablesDetailLine, _
        2, _
        intWidth1Col - 16)

        'signature

        objConfig.SetColWidth( _
        eSignatureLine, _
        1, _
        10)

        ' Column 1 is fixed at 10, so column 2 gets 13.
        objConfig.SetColWidth( _
        eSignatureLine, _
        2, _
        intWidth1Col - 10)

        '
        'Report Offset Heading (Standard Reports)
        '

        objConfig.SetColWidth( _
        eReportOffsetHeadingLine, _
        1, _
        10)

        ' Same 10 + 13 split as the signature line.
        objConfig.SetColWidth( _
        eReportOffsetHeadingLine, _
        2, _
        intWidth1Col - 10)

        '
        ' Report 2
        '

        objConfig.SetColWidth( _
        eReport2TitleLine, _
        1, _
        10)

        ' Same 10 + 13 split.
        objConfig.SetColWidth( _
        eReport2TitleLine, _
        2, _
        intWidth1Col - 10)

        '
        ' Fixed 16
        '

        objConfig.SetColWidth( _
        eFixed16ThenValue, _
        1, _
        16)

        ' Column 1 is fixed at 16, as the line type name says, and the value column gets the
        ' remaining 7.
        objConfig.SetColWidth( _
        eFixed16ThenValue, _
        2, _
        intWidth1Col - 16)

        '
        'Standard Report Detail line
        '

        objConfig.SetColWidth( _
        eStdReportDetail, _
        1, _
        intWidth1Col -
        intWidth4Col -
        intWidth4Col)

        ' Two 8-character value columns leave column 1 only 23 - 8 - 8 = 7 characters.
        objConfig.SetColWidth( _
        eStdReportDetail, _
        2, _
        intWidth4Col)

        objConfig.SetColWidth( _
        eStdReportDetail, _
        3, _
        intWidth4Col)

        '
        'Standard Report Detail line (1 Qty and 2 values)
        '
        objConfig.SetColWidth(
          eStdReportDetail_1Qty_2Val,
          1,
          intWidth1Col - 7 - intWidth3Col1 - intWidth3Col1)

        ' Quantity column fixed at 7, so column 1 gets 23 - 7 - 6 - 6 = 4 characters.
        objConfig.SetColWidth(
          eStdReportDetail_1Qty_2Val,
          2,
          7)

        objConfig.SetColWidth(
          eStdReportDetail_1Qty_2Val,
          3,
          intWidth3Col1)

        objConfig.SetColWidth(
          eStdReportDetail_1Qty_2Val,
          4,
          intWidth3Col1)

        '
        ' Standard report 4 column line
        '
        objConfig.SetColWidth( _
        eStdReportDetail4Col, _
        1, _
        intWidth3Col1)

        ' Columns 1, 3 and 4 are 6 characters each, so the flexible column here is the second one,
        ' at 23 - 18 = 5.
        objConfig.SetColWidth( _
        eStdReportDetail4Col, _
        2, _
        intWidth1Col -
        intWidth3Col1 -
        intWidth3Col1 -
        intWidth3Col1)

        objConfig.SetColWidth( _
        eStdReportDetail4Col, _
        3, _
        intWidth3Col1)

        objConfig.SetColWidth( _
        eStdReportDetail4Col, _
        4, _
        intWidth3Col1)

        '
        ' Text journal
        '
        objConfig.SetColWidth( _
        eTextJournalLine, _
        1, _
        intWidth3Col2)

        ' Column 2 is 23 - 2 - 10 = 11 characters, between the 2-character leading column and a
        ' fixed 10-character column 3.
        objConfig.SetColWidth( _
        eTextJournalLine, _
        2, _
        intWidth1Col -
        intWidth3Col2 -
        10)

        objConfig.SetColWidth( _
        eTextJournalLine, _
        3, _
        10)

        '
        ' Description then value
        '
        objConfig.SetColWidth(
         eDescriptionLeftValueRight,
         1,
         intWidth1Col - intWidth3Col1)

        ' Value on the right gets 6 characters and the description 17.
        objConfig.SetColWidth(
          eDescriptionLeftValueRight,
          2,
          intWidth3Col1)

        '
        ' Table line
        '
        objConfig.SetColWidth( _
        eTableLine, _
        1, _
        intWidth1Col)
        '
        ' Track number line
        '
        objConfig.SetColWidth(eTrackNumberLine, 1, intWidth1Col)

        '
        ' Track table line
        '
        objConfig.SetColWidth( _
        eTabLine, _
        1, _
        intWidth1Col)


        '
        ' ------------------------------------------------------------------------------------------------------
        ' Asian LineType Overrides
        ' ------------------------------------------------------------------------------------------------------
        '

        '
        ' Web Order Number Printline
        '
        objConfig.SetColWidth(eWebOrderLine, 1, intWidth1Col)

        ' Room number, image and QR code rows each use one full-width column.
        objConfig.SetColWidth(eRoomNoLine, 1, intWidth1Col)

        objConfig.SetColWidth(eImage, 1, intWidth1Col)

        objConfig.SetColWidth(eQRCode, 1, intWidth1Col)

        '
        '
        ' ------------------------------------------------------------------------------------------------------
        ' Roll Next Printline
        ' ------------------------------------------------------------------------------------------------------
        '
        '
        objConfig.SetColWidth(eRollNextLabel, 1, intWidth1Col)

        '
        ' PLU label print lines
        '
        objConfig.SetColWidth( _
          ePLULabelTextLine, _
          1, _
          intWidth1Col)


        ' Gives the description 23 - 6 = 17 characters, leaving 6 for the price in column 2.
        objConfig.SetColWidth( _
          ePluLabelDescPriceLine, _
          1, _
          intWidth1Col - 6)


        objConfig.SetColWidth( _
          ePluLabelDescPriceLine, _
          2, _
          6)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' Table with covers line
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth( _
            eTableLineWithCovers, _
            1, _
            intWidth2Col)
        ' With intWidth2Col rounded up to 12, column 1 gets 12 and column 2 the remaining 11.
        objConfig.SetColWidth( _
            eTableLineWithCovers, _
            2, _
            intWidth1Col - intWidth2Col)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' Tab with covers line
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth( _
            eTabLineWithCovers, _
            1, _
            intWidth2Col)
        ' Same 12 + 11 split as the table-with-covers line.
        objConfig.SetColWidth( _
            eTabLineWithCovers, _
            2, _
            intWidth1Col - intWidth2Col)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' EFT Receipt Type Overrides
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth( _
            eEFTReceiptLine1, _
            1, _
            intWidth1Col)

        ' intWidth2Col is 12, so column 1 is 12 - 4 = 8 characters.
        objConfig.SetColWidth( _
            eEFTReceiptLine2, _
            1, _
            intWidth2Col - 4)

        ' Column 2 is intWidth2Col plus 4, which is 16 characters.
        objConfig.SetColWidth( _
            eEFTReceiptLine2, _
            2, _
            intWidth2Col + 4)

        '
        ' ------------------------------------------------------------------------------------------------------
        ' Full lines
        ' ------------------------------------------------------------------------------------------------------
        '
        objConfig.SetColWidth(eBillNoLine, 1, intWidth1Col)

        ' The covers, seat area, delivery location, track name and voucher lines that follow use
        ' one full-width column each.
        objConfig.SetColWidth(eCoversLine, 1, intWidth1Col)

        objConfig.SetColWidth(eSeatAreaLine, 1, intWidth1Col)

        objConfig.SetColWidth(eDeliveryLocationLine, 1, intWidth1Col)

        objConfig.SetColWidth(eTrackNameLine, 1, intWidth1Col)

        objConfig.SetColWidth(eVoucherLine, 1, intWidth1Col)


        '
        ' Full raw line
        '
        objConfig.SetColWidth(eRawNoConvert, 1, intWidth1Col)


        '
        ' ------------------------------------------------------------------------------------------------------
        ' Change Amounts
        ' ------------------------------------------------------------------------------------------------------
        '

        ' change amount
        Dim intChangeCol3 As Integer = MakeEven(intWidth1Col - intWidth3Col2 - intWidth3Col1)

        ' Column 3 comes from MakeEven applied to 23 - 2 - 6 = 15, and column 2 is derived from
        ' column 3 below.
        objConfig.SetColWidth(eChangeLine, 1, intWidth3Col2)

        ' Column 2 is computed from column 3 rather than from fixed widths, so columns 1 to 3 add
        ' up to 23 whatever value MakeEven returns.
        objConfig.SetColWidth(eChangeLine, 2, intWidth1Col - (intWidth3Col2 + intChangeCol3))
        objConfig.SetColWidth(eChangeLine, 3, intChangeCol3)

        ' EFT Tax item
        objConfig.SetColWidth( _
          eTaxItem, _
          1, _
          intWidth3Col2)

        ' Gives the tax description 23 - 2 - 6 = 15 characters.
        objConfig.SetColWidth( _
          eTaxItem, _
          2, _
          intWidth1Col -
          intWidth3Col2 -
          intWidth3Col1)

        objConfig.SetColWidth( _
          eTaxItem, _
          3, _
          intWidth3Col1)

        ' EFT Tax DRS extra emissions item
        objConfig.SetColWidth(eDRSItem, 1, intWidth3Col2)

        ' Uses the same 2 / 15 / 6 split as eTaxItem.
        objConfig.SetColWidth(eDRSItem, 2, intWidth1Col - intWidth3Col2 - intWidth3Col1)

        objConfig.SetColWidth(eDRSItem, 3, intWidth3Col1)

        ' Tax line
        objConfig.SetColWidth( _
            eTaxItemNew, _
            1, _
            intWidth1Col - (intWidth3Col1 * 3))

        ' Three 6-character value columns take 18 characters, leaving column 1 only 23 - 18 = 5.
        objConfig.SetColWidth( _
            eTaxItemNew, _
            2, _
            intWidth3Col1)

        objConfig.SetColWidth(eTaxItemNew, 3, intWidth3Col1)

        objConfig.SetColWidth(eTaxItemNew, 4, intWidth3Col1)

        ' Tax line header
        objConfig.SetColWidth(
            eTaxHeaderNew, 1,
            intWidth1Col - (intWidth3Col1 * 3))

        ' The header uses the same 5 / 6 / 6 / 6 widths as eTaxItemNew, so the header columns sit
        ' over the matching value columns.
        objConfig.SetColWidth(eTaxHeaderNew, 2, intWidth3Col1)

        objConfig.SetColWidth(eTaxHeaderNew, 3, intWidth3Col1)

        objConfig.SetColWidth(eTaxHeaderNew, 4, intWidth3Col1)

        ' Column layout for Givex
        objConfig.SetColWidth(eGivexHeader, 1, intWidth2Col)
        ' Splits the row 12 + 11 using the rounded half-width.
        objConfig.SetColWidth(eGivexHeader, 2, intWidth1Col - intWidth2Col)

        'Playlink
        'Column layout for playlink guest
        objConfig.SetColWidth(ePlayLinkGuestLine, 1, intWidth1Col - intWidth3Col1)
        ' Splits the row 17 + 6.
        objConfig.SetColWidth(ePlayLinkGuestLine, 2, intWidth3Col1)
        'Column layout for playlink guest
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 1, intWidth1Col - (intWidth3Col1 * 2))
        ' Columns 2 and 3 take 6 characters each, leaving 23 - 12 = 11 for column 1.
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 2, intWidth3Col1)
        objConfig.SetColWidth(ePlayLinkGuestCheckinLine, 3, intWidth3Col1)

        'Item Count Line
        objConfig.SetColWidth(eItemCountLine, 1, 12)
        ' Column 1 is fixed at 12 and column 2 takes the remaining 11.
        objConfig.SetColWidth(eItemCountLine, 2, intWidth1Col - 12)

        'Text then Value Line
        objConfig.SetColWidth(eTextValueLine, 1, intWidth1Col - intWidth3Col1)
        ' Splits the row 17 + 6.
        objConfig.SetColWidth(eTextValueLine, 2, intWidth3Col1)

        'Adjustment ( or Saving )  Line
        objConfig.SetColWidth(eAdjustmentSavingLine, 1, intWidth1Col - (intWidth3Col1 + 4))
        ' Column 2 is the value width plus 4, which is 10 characters, and column 1 gets the
        ' remaining 13.
        objConfig.SetColWidth(eAdjustmentSavingLine, 2, intWidth3Col1 + 4)

        'tax n vat and pay no line
        objConfig.SetColWidth(eVatNoLine, 1, intWidth1Col)
        'payno
        objConfig.SetColWidth(eLoyaltyMessageLine, 1, intWidth1Col)

        ' Timeattendance Line
        objConfig.SetColWidth( _
            eTAClerkDescJobCode, _
            1, _
            intWidth3Col2)

        ' Column 2 gets 23 - 2 - 12 = 9 characters, between the 2-character column and the fixed
        ' 12-character column 3.
        objConfig.SetColWidth( _
            eTAClerkDescJobCode, _
            2, _
            intWidth1Col -
            intWidth3Col2 -
            12)

        objConfig.SetColWidth( _
            eTAClerkDescJobCode, _
            3, _
            12)

        '
        ' 3-col line
        '
        objConfig.SetColWidth( _
        eServiceEFTDataLine1, _
        1, _
        intWidth1Col / 3)

        ' 23 / 3 is a fractional Double (about 7.67) rather than an integer quotient, because / is
        ' floating-point division; whatever rounding applies happens when SetColWidth receives the
        ' value.
        objConfig.SetColWidth( _
        eServiceEFTDataLine1, _
        2, _
        intWidth1Col / 3)

        objConfig.SetColWidth( _
        eServiceEFTDataLine1, _
        3, _
        intWidth1Col / 3)

        ' Second service EFT data line, built with the same three 23 / 3 widths as the first.
        objConfig.SetColWidth( _
        eServiceEFTDataLine2, _
        1, _
        intWidth1Col / 3)

        objConfig.SetColWidth( _
        eServiceEFTDataLine2, _
        2, _
        intWidth1Col / 3)

        objConfig.SetColWidth( _
        eServiceEFTDataLine2, _
        3, _
        intWidth1Col / 3)

        '
        ' 2-col line
        '
        objConfig.SetColWidth( _
        eServiceEFTDataLine3, _
        1, _
        intWidth1Col / 2)

        ' 23 / 2 is 11.5 here, passed straight to SetColWidth rather than through the Integer
        ' intWidth2Col.
        objConfig.SetColWidth( _
        eServiceEFTDataLine3, _
        2, _
        intWidth1Col / 2)

        '
        ' Grid report column overrides
        '
        '
        ' Report Title with 3 column
        '
        objConfig.SetColWidth( _
        eReportTitle_TwoValues, _
        1, _
        intWidth1Col -
        intWidth3Col1 -
        intWidth3Col1)

        ' Two 6-character value columns leave column 1 with 11.
        objConfig.SetColWidth( _
        eReportTitle_TwoValues, _
        2, _
        intWidth3Col1)

        objConfig.SetColWidth( _
        eReportTitle_TwoValues, _
        3, _
        intWidth3Col1)
        '
        'Time Attendance Details Line
        '
        objConfig.SetColWidth(eTADetailsLine, 1, 12)
        ' Column 3 takes what the fixed 12 and the 6-character column 2 leave: 23 - 12 - 6 = 5.
        objConfig.SetColWidth(eTADetailsLine, 2, intWidth3Col1)
        objConfig.SetColWidth(eTADetailsLine, 3, intWidth1Col - 12 - intWidth3Col1)

        'Report Subheading line override
        objConfig.SetColWidth(eReportSubHeadingLine, 1, intWidth1Col)

        '
        ' Report Description then Value
        '
        objConfig.SetColWidth(eReportDescriptionThenValue, 1, intWidth1Col - 6)
        ' Column 1 gets 23 - 6 = 17 characters and column 2 the fixed 6.
        objConfig.SetColWidth(eReportDescriptionThenValue, 2, 6)

    End Sub

#End Region

End Class
