' Builds the column layout for a standard-width printer by storing, through SetColWidth, a
' character width for each column of each print line type, all derived from the config's MaxWidth.
' Each line type gets one call per column, with column indexes starting at 1. Most rows give their
' side columns fixed widths and let one column take the remainder by subtraction, so the columns
' of that row add up to exactly MaxWidth. A few rows split the width by halves or thirds, or use
' widths that do not depend on MaxWidth at all. The calls are independent of each other, so their
' order only matters where a derived value must be computed before it is used.
Partial Public Class cPrintDocument


	''' <summary>
	''' Has no return value; its only effect is the series of SetColWidth calls on objConfig.
	''' objConfig is never reassigned, so passing it ByRef leaves the caller's reference unchanged.
	''' Every remainder column is MaxWidth minus fixed sizes, and nothing here clamps the result.
	''' MaxWidth must therefore be larger than the largest fixed total, which is 27 for
	''' eStdReportDetail_1Qty_2Val, or some columns come out zero or negative.
	''' </summary>
	Private Sub SetUpStdWidthPrinter(ByRef objConfig As cPrinterConfig)

		' MaxWidth is read only once; every width below is computed from this single value.
		Dim lngWidth As Integer = objConfig.MaxWidth
		' "/" is floating division, so assigning the result to an Integer rounds half to even. For
		' example, 42 gives 21, 33 gives 16.5 and then 16, and 35 gives 17.5 and then 18.
		Dim lngWidthOverTwo As Integer = lngWidth / 2
		Dim lngWidthOverFour As Integer = lngWidth / 4
		' These three locals hold 4, 8 and 10 characters. Changing one of them resizes every row
		' that uses it, and the remainder columns absorb the change because they are computed by
		' subtraction.
		Dim lngCharWidth3 As Integer = 4
		Dim lngCharWidth4 As Integer = 8
		Dim lngCharWidth6 As Integer = 10


		' Single-column rows give the whole width to column 1; many rows below follow the same
		' pattern.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDefault, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPFooterLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPCategoryLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eCorrectionRefundLine, 1, lngWidth)

		' Both columns are fixed at 10, so this row is 20 characters wide whatever MaxWidth is.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 1, 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eGarlarexVoucher, 2, 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eRawDataLine, 1, lngWidth)

		' One character wide regardless of MaxWidth.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eBlankLine, 1, 1)

		' The first column is fixed at 17 and the rest takes the remainder; with MaxWidth 42 that
		' gives 17 and 25.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 1, 17)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineClerkTillDesc, 2, lngWidth - 17)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 1, lngWidth - 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStockCountItem, 2, 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 1, lngWidth - 12)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPClerkAndTime, 2, 12)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 1, lngWidth - 9)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineDateTrans, 2, 9)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eHeaderLineText, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eDuplicateReceiptLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eGiftReceiptLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eFooterLineText, 1, lngWidth)

		' The quantity-like first column is 4, the value column is 8, and the middle column takes
		' the rest; with 42 that gives 4, 30 and 8. eTaxItem and eDRSItem below use the same
		' split.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 2, lngWidth - lngCharWidth3 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eItemLine, 3, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePrintTestLine, 1, lngWidth)

		' Only the first two columns carry width, and 4 plus (MaxWidth - 4) uses the full line.
		' Columns 3 to 7 are still registered, each with a width of 0, so they add nothing to the
		' total.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 2, lngWidth - lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 3, 0)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 4, 0)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 5, 0)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 6, 0)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eKPItemLine, 7, 0)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 1, lngWidth - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryInstructionLine, 2, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eAddTextWrapLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eFullDashesLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.ePartDashesLine, 2, lngWidth - lngCharWidth3)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 1, lngCharWidth3)
		' The value column here is twice lngCharWidth4, which is 16; with 42 that gives 4, 22 and
		' 16. eSubTotalLine, eBillTotalLine and eMediaLine repeat this split.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 2, lngWidth - lngCharWidth3 - (lngCharWidth4 * 2))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalLine, 3, lngCharWidth4 * 2)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 2, lngWidth - lngCharWidth4 - lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOtherTotalLine, 3, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 2, lngWidth - lngCharWidth3 - (lngCharWidth4 * 2))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eSubTotalLine, 3, lngCharWidth4 * 2)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTotalToPayLine, 2, lngWidth - lngCharWidth3)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 2, lngWidth - lngCharWidth3 - (lngCharWidth4 * 2))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eBillTotalLine, 3, lngCharWidth4 * 2)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 2, lngWidth - lngCharWidth3 - (lngCharWidth4 * 2))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaLine, 3, lngCharWidth4 * 2)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eMediaGuestLine, 2, lngWidth - lngCharWidth3)

		' The label column is fixed at 20; with 42 the second column gets 22.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 1, 20)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDepositTakenStatementLine, 2, lngWidth - 20)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 1, 8)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxIDLine, 2, lngWidth - 8)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 1, 11)
		' Two fixed edge columns of 11 and 7 surround a remainder column; with 42 that gives 11,
		' 24 and 7.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 2, lngWidth - 11 - 7)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomStatementLine, 3, 7)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyName, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 1, lngWidth - 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomSummary, 2, 10)

		' Two trailing value columns of 8 each; with 42 the first column gets 26.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 1, lngWidth - lngCharWidth4 - lngCharWidth4) 'eLoyaltyPoints
		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 2, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyPoints, 3, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 1, lngCharWidth3) 'eLoyaltyCardPoints
		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 2, lngWidth - lngCharWidth4 - lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyCardPoints, 3, lngCharWidth4)

		' Three fixed numeric columns of 6 follow the description; with 42 that gives 24, 6, 6 and
		' 6.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 1, lngWidth - 6 - 6 - 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 2, 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 3, 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport4Cols, 4, 6)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 1, lngWidth - 12)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 2, 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine1, 3, 6)

		' The fixed columns are not equal here (10 then 6), and the first column gets MaxWidth -
		' 16; with 42 that gives 26, 10 and 6.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 1, lngWidth - 16)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 2, 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine2, 3, 6)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine3, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 1, lngWidth - 16)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eOpenTracksLine4, 2, 16)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesHeaderLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 1, 16)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eClosedTablesDetailLine, 2, lngWidth - 16)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 1, 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eSignatureLine, 2, lngWidth - 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 1, 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportOffsetHeadingLine, 2, lngWidth - 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 1, 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReport2TitleLine, 2, lngWidth - 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 1, 16)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eFixed16ThenValue, 2, lngWidth - 16)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 1, lngWidth - lngCharWidth6 - lngCharWidth6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 2, lngCharWidth6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail, 3, lngCharWidth6)

		' This row has the largest fixed total in the method, 7 + 10 + 10 = 27, so the first
		' column is MaxWidth - 27. With 42 it is 15; with 27 it would be 0.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 1, lngWidth - 7 - lngCharWidth6 - lngCharWidth6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 2, 7)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 3, lngCharWidth6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail_1Qty_2Val, 4, lngCharWidth6)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 1, lngCharWidth4)
		' The remainder column is second, between one 8-wide column on the left and two on the
		' right; with 42 that gives 8, 18, 8 and 8.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 2, lngWidth - lngCharWidth4 - lngCharWidth4 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 3, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eStdReportDetail4Col, 4, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 2, lngWidth - lngCharWidth3 - 10)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTextJournalLine, 3, 10)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 1, lngWidth - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDescriptionLeftValueRight, 2, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNumberLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eWebOrderLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eRoomNoLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eImage, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eQRCode, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eRollNextLabel, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePLULabelTextLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 1, lngWidth - 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.ePluLabelDescPriceLine, 2, 6)

		' Column 2 is MaxWidth minus the rounded half rather than another half, so the pair always
		' sums to MaxWidth. For example, 33 gives 16 and 17.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 1, lngWidthOverTwo)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTableLineWithCovers, 2, lngWidth - lngWidthOverTwo)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 1, lngWidthOverTwo)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTabLineWithCovers, 2, lngWidth - lngWidthOverTwo)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine1, 1, lngWidth)

		' The split is shifted 4 characters toward the second column; with 42 the half is 21,
		' giving 17 and 25.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 1, lngWidthOverTwo - 4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eEFTReceiptLine2, 2, lngWidthOverTwo + 4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eBillNoLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eCoversLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eSeatAreaLine, 1, lngWidth)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDeliveryLocationLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTrackNameLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eVoucherLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eRawNoConvert, 1, lngWidth)

		' Column 3 of eChangeLine is computed first because column 2 depends on it.
		Dim lngChangeCol3Width = MakeEven(lngWidth - lngCharWidth3 - lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 1, lngCharWidth3)
		' Column 2 takes MaxWidth minus column 1 and column 3, so the three columns total MaxWidth
		' whatever MakeEven returns. A fixed value here would break that total.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 2, lngWidth - (lngCharWidth3 + lngChangeCol3Width))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eChangeLine, 3, lngChangeCol3Width)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 2, lngWidth - lngCharWidth3 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItem, 3, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 2, lngWidth - lngCharWidth3 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eDRSItem, 3, lngCharWidth4)

		' Three value columns of 8 follow a remainder description column; with 42 that gives 18,
		' 8, 8 and 8. eTaxHeaderNew below uses identical widths, so header and item columns line
		' up.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 1, lngWidth - (lngCharWidth4 * 3))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 2, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 3, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxItemNew, 4, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 1, lngWidth - (lngCharWidth4 * 3))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 2, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 3, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTaxHeaderNew, 4, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 1, lngWidthOverTwo)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eGivexHeader, 2, lngWidth - lngWidthOverTwo)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 1, lngWidth - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestLine, 2, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 1, lngWidth - lngCharWidth4 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 2, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.ePlayLinkGuestCheckinLine, 3, lngCharWidth4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 1, 15)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eItemCountLine, 2, lngWidth - 15)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 1, lngWidth - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTextValueLine, 2, lngCharWidth4)

		' The value column is lngCharWidth4 plus 4, which is 12; with 42 the text column gets 30.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 1, lngWidth - (lngCharWidth4 + 4))
		objConfig.SetColWidth(cPrintDocLine.eLineType.eAdjustmentSavingLine, 2, lngCharWidth4 + 4)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eVatNoLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eLoyaltyMessageLine, 1, lngWidth)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 1, lngCharWidth3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 2, lngWidth - lngCharWidth3 - 16)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTAClerkDescJobCode, 3, 16)

		' Each column receives the same quotient MaxWidth / 3, and no column takes a remainder,
		' unlike most rows here. With 42 each column is 14, totalling 42; with 40 the quotient is
		' 13.33 for all three.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 1, lngWidth / 3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 2, lngWidth / 3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine1, 3, lngWidth / 3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 1, lngWidth / 3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 2, lngWidth / 3)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine2, 3, lngWidth / 3)
		' This is a two-way split that uses MaxWidth / 2 for both columns, not a subtraction; with
		' 42 that gives 21 and 21.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 1, lngWidth / 2)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eServiceEFTDataLine3, 2, lngWidth / 2)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 1, lngWidth - lngCharWidth4 - lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 2, lngCharWidth4)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportTitle_TwoValues, 3, lngCharWidth4)

		' Here the remainder column comes last, after two fixed 12-character columns; with 42 it
		' gets 18.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 1, 12)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 2, 12)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eTADetailsLine, 3, lngWidth - 12 - 12)

		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportSubHeadingLine, 1, lngWidth)

		' The value column is fixed at 6 and the description takes the rest; with 42 that gives 36
		' and 6.
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 1, lngWidth - 6)
		objConfig.SetColWidth(cPrintDocLine.eLineType.eReportDescriptionThenValue, 2, 6)

	End Sub

End Class
