' Supplies the enumerations that classify print-document lines, column justification and template
' sections, and adds to the nested cPrinterCol class a method that flattens one column's text and
' style settings into a single delimited string. The string is built by plain concatenation in a
' fixed field order, so anything reading it back depends on that order.
Partial Public Class cPrintDocLine

    Partial Public Class cPrinterCol

        ''' <summary>
        ''' The result is the text, a ChrW(2) separator, one character per style setting in the
        ''' order bold, justification, double width, underline, double height and red, then a
        ''' closing ChrW(2). For example, text "Total" with bold on, Justify valued 2 and all other
        ''' flags off gives "Total", ChrW(2), "120000", ChrW(2).
        ''' </summary>
        Public Function FormatSaveString() As String

            ' szText is appended unchanged, with no escaping of ChrW(2).
            Dim szString As String = szText & ChrW(2)
            If bBold = True Then
                szString = szString & "1"
            Else
                szString = szString & "0"
            End If

            ' Justify is written as its integer value, and it fills one character only while that
            ' value is between 0 and 9, as the enumJustify members 0 to 3 are.
            szString = szString & CInt(Justify)

            If bDoubleWidth = True Then
                szString = szString & "1"
            Else
                szString = szString & "0"
            End If

            If bUnderLine = True Then
                szString = szString & "1"
            Else
                szString = szString & "0"
            End If

            If bDoubleHeight = True Then
                szString = szString & "1"
            Else
                szString = szString & "0"
            End If

            If bRed = True Then
                szString = szString & "1"
            Else
                szString = szString & "0"
            End If

            ' The trailing ChrW(2) ends the column's record as well as closing the style block.
            Return szString & ChrW(2)
        End Function

    End Class

    ''' <summary>
    ''' Members carry explicit numbers with gaps (no 8, 14, 16, 17, 19 or 20). A new member should
    ''' take an unused number rather than renumber existing ones, since a value held as an integer
    ''' would otherwise change meaning.
    ''' </summary>
    Public Enum eLineType
        eDefault = 0
        eItemLine = 1
        eHeaderLineText = 2
        eBlankLine = 3
        eHeaderLineClerkTillDesc = 4
        eHeaderLineDateTrans = 5
        eTotalLine = 6
        eMediaLine = 7
        eKPClerkAndTime = 9
        eBarCodeLine = 10
        eKPItemLine = 11
        eLoyaltyName = 12
        eLoyaltyPoints = 13
        eDescriptionLeftValueRight = 15
        eReportOffsetHeadingLine = 18
        eStdReportDetail = 21
        eReport4Cols = 22
        eTableLine = 23
        eCoversLine = 24
        eBillNoLine = 25
        eSeatAreaLine = 26
        eTrackNameLine = 27
        eChangeLine = 28
        eTaxItem = 29
        eItemCountLine = 30
        eVatNoLine = 31
        eLoyaltyMessageLine = 32
        eTextJournalLine = 33
        eOpenTracksLine1 = 34
        eOpenTracksLine2 = 35
        eOpenTracksLine3 = 36
        eOpenTracksLine4 = 37
        eClosedTablesHeaderLine = 38
        eClosedTablesDetailLine = 39
        eSignatureLine = 40
        ePartialCutterLine = 41
        eStdReportDetail4Col = 42
        eTAClerkDescJobCode = 43
        eAutoCalcLine = 44
        eReportSubHeadingLine = 45
        eReportDescriptionThenValue = 46
        eRawDataLine = 47
        eTextValueLine = 48
        eStdReportDetail_1Qty_2Val = 49
        eStockCountItem = 50
        eRoomSummary = 51
        eTADetailsLine = 52
        eChangeCodePage = 53
        eBillTotalLine = 54
        eTableLineWithCovers = 55
        eTabLineWithCovers = 56
        eFooterLineText = 57
        eMediaGuestLine = 58
        eTotalToPayLine = 59
        eReport2TitleLine = 60
        eDepositTakenStatementLine = 61
        eRoomStatementLine = 62

        'New Tax types
        eTaxItemNew = 63
        ''' <summary>
        ''' eTaxItemNew and eTaxHeaderNew sit alongside eTaxItem (29) rather than replacing it.
        ''' </summary>
        eTaxHeaderNew = 64

        eGivexHeader = 65
        ePlayLinkGuestLine = 66
        eDeliveryInstructionLine = 67
        eTotalCutterLine = 68
        ePlayLinkGuestCheckinLine = 69
        eVoucherLine = 70
        eRawNoConvert = 71
        eSubTotalLine = 72
        eTaxIDLine = 73
        eKPFooterLine = 74
        eKPCategoryLine = 75
        eCorrectionRefundLine = 76
        eOtherTotalLine = 77
        eAddTextWrapLine = 78
        eImage = 79
        eQRCode = 80
        eFullDashesLine = 81
        ePartDashesLine = 82
        ePrintTestLine = 83
        eFixed16ThenValue = 84
        eGarlarexVoucher = 85
        eTrackNumberLine = 86
        eTabLine = 87
        eWebOrderLine = 88
        eRoomNoLine = 89
        eRollNextLabel = 90
        ePLULabelTextLine = 91
        ePluLabelDescPriceLine = 92
        ePluLabelBarcodeLine = 93
        eEFTReceiptLine1 = 94
        eEFTReceiptLine2 = 95
        eAdjustmentSavingLine = 96
        eServiceEFTDataLine1 = 97
        eServiceEFTDataLine2 = 98
        eServiceEFTDataLine3 = 99
        eReportTitle_TwoValues = 100
        eDeliveryLocationLine = 101
        eDRSItem = 102
        eDuplicateReceiptLine = 103
        eGiftReceiptLine = 104
        eLoyaltyCardPoints = 105
    End Enum

    ''' <summary>
    ''' eNone (0) is distinct from eLeft (1), so an unset justification does not equal left by
    ''' value.
    ''' </summary>
    Public Enum enumJustify
        eNone = 0
        eLeft = 1
        eRight = 2
        eCentre = 3
    End Enum

    ''' <summary>
    ''' eNone is 0, the default of any unassigned enum variable, so a new value starts as eNone.
    ''' </summary>
    Public Enum eKPLineType
        eNone = 0
        eHeader = 1
        eFooter = 2
    End Enum

    ''' <summary>
    ''' eNone is 0, so a freshly declared variable of this type reads as eNone.
    ''' </summary>
    Public Enum eTemplateLineType
        eNone = 0
        eItems = 1
        ePayMethods = 2
        eTaxLines = 3
        eHeadings = 4
        eTransactionInfo = 5
        eFooters = 6
        ''' <summary>
        ''' eDRSItem is 7 here but 102 in eLineType, so the two enums' numbers are not
        ''' interchangeable.
        ''' </summary>
        eDRSItem = 7
    End Enum


End Class
