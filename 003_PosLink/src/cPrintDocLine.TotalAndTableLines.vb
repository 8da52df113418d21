' Each Add method turns one printed line into an array of cPrinterCol columns in m_Colls, holding
' one, two or three entries with text, justification and style flags. It then sets m_LineType,
' which tags what kind of line this is, and m_eTemplateLineType, the template section the line
' belongs to. Some methods also keep a raw value in m_lItemData, m_lItemData2, m_szItemDataString,
' m_iPrintGroup or m_bWrapText next to the formatted text. ReDim without Preserve drops the
' earlier columns, so calling a second Add method on the same object replaces the line. Fields a
' method does not assign keep whatever an earlier call left in them.
Imports EposDatabase

Partial Public Class cPrintDocLine
 
#Region "Variables"
#End Region

#Region "Adds"
  ''' <summary>
  ''' Two columns: the description is pushed to the left edge and the SKU to the right edge of the
  ''' same line.
  ''' </summary>
  Public Sub AddStockItem(ByVal szDescription As String, ByVal szSKU As String)
    ReDim m_Colls(1)
    m_Colls(0) = New cPrinterCol(szDescription, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szSKU, False, enumJustify.eRight)
    m_LineType = eLineType.eStockCountItem
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Formats the date through cUtilities.FormatDateString with "/" separators and shortens a
  ''' four-digit year to two digits. For example, if that call returns "25/12/2024", the last four
  ''' characters "2024" are found, Mid$(…, 3, 2) gives "24", and the result is "25/12/" &amp; "24" =
  ''' "25/12/24". Any result that is not exactly 10 characters long is returned as it came back.
  ''' </summary>
  Public Function Make2DigitYear(ByVal dtDate As Date) As String
    Dim szDate As String = cUtilities.FormatDateString(dtDate, False, "/")
    If szDate.Length = 10 Then
      Dim szYear As String = Mid$(szDate, szDate.Length - 3)
      If szYear.Length = 4 Then
        Dim sz2YearDigits As String = Mid$(szYear, 3, 2)
        szDate = Mid$(szDate, 1, szDate.Length - 4) & sz2YearDigits
      Else
        szDate = cUtilities.FormatDateString(dtDate, False, "/")
      End If
    End If
    Return szDate
  End Function
  ''' <summary>
  ''' Left column is the date and right column is the transaction number. An empty date is replaced
  ''' by today's date with a two-digit year, followed by the current time as zero-padded 24-hour
  ''' HH:mm.
  ''' </summary>
  Public Sub AddDateTransNo(ByVal szDate As String, ByVal szTransNo As String)
    ReDim m_Colls(1)
    If szDate.Length = 0 Then
      szDate = Make2DigitYear(Date.Now) & " " & Date.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.PadLeft(2, "0"c)
    End If
    ' Numbers shorter than 9 characters are left-padded with zeros, so "123" becomes "000000123".
    ' An empty value stays empty, and values of 9 or more characters are left unchanged.
    If szTransNo.Length > 0 AndAlso szTransNo.Length < 9 Then
      szTransNo = szTransNo.PadLeft(9, "0"c)
    End If
    ' A number that is zero after padding (for example "0") prints as a blank right column instead
    ' of nine zeros.
    If szTransNo = "000000000" Then
      szTransNo = String.Empty
    End If
    m_Colls(0) = New cPrinterCol(szDate, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szTransNo, False, enumJustify.eRight)
    m_LineType = eLineType.eHeaderLineDateTrans
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Uses the same current-date default as AddDateTransNo, but szTime is always used as passed,
  ''' even when the date was defaulted.
  ''' </summary>
  Public Sub AddGivexDateTime(ByVal szDate As String, ByVal szTime As String)
    ReDim m_Colls(1)
    If szDate.Length = 0 Then
      szDate = Make2DigitYear(Date.Now) & " " & Date.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.PadLeft(2, "0"c)
    End If
    m_Colls(0) = New cPrinterCol(szDate, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szTime, False, enumJustify.eRight)
    m_LineType = eLineType.eGivexHeader
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Guest name on the left and the count, converted with ToString, on the right.
  ''' </summary>
  Public Sub AddPlayLinkGuestLine(ByVal szName As String, ByVal lCount As Long)
    ReDim m_Colls(1)
    m_Colls(0) = New cPrinterCol(szName, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(lCount.ToString, False, enumJustify.eRight)
    m_LineType = eLineType.ePlayLinkGuestLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' This overload builds three columns, and both the check-in and check-out times are
  ''' right-justified after the name.
  ''' </summary>
  Public Sub AddPlayLinkGuestLine(ByVal szName As String, ByVal szTimeIn As String, ByVal szTimeOut As String)
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(szName, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szTimeIn, False, enumJustify.eRight)
    m_Colls(2) = New cPrinterCol(szTimeOut, False, enumJustify.eRight)
    m_LineType = eLineType.ePlayLinkGuestCheckinLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' The minute is zero-padded to two digits but the hour is not. So 9:05 prints as "9:05" and
  ''' 14:30 prints as "14:30".
  ''' </summary>
  Public Sub AddKPClerkTime(ByVal szClerk As String, ByVal dtDate As Date)
    ReDim m_Colls(1)
    Dim szDateMinute As String = CStr(dtDate.Minute)
    If szDateMinute.Length < 2 Then szDateMinute = szDateMinute.PadLeft(2, "0"c)
    m_Colls(0) = New cPrinterCol(szClerk, False, enumJustify.eLeft, True)
    m_Colls(1) = New cPrinterCol(CStr(dtDate.Hour) & ":" & szDateMinute, False, enumJustify.eRight, True)
    m_LineType = eLineType.eKPClerkAndTime
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Underscores in the currency symbol are turned into spaces before FormatVal builds the amount.
  ''' The empty first column acts as a left spacer, and the formatted value is wrapped in brackets:
  ''' if FormatVal returns "x", the column shows "(x)".
  ''' </summary>
  Public Sub AddOtherTotalLine(ByVal szText As String, ByVal szCurrencySym As String, ByVal dValue As Double, ByVal DblWidth As Boolean, ByVal DblHeight As Boolean)
    szCurrencySym = szCurrencySym.Replace("_", " ")
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, True, enumJustify.eLeft, DblWidth, DblHeight)
    m_Colls(2) = New cPrinterCol("(" & FormatVal(szCurrencySym, dValue) & ")", True, enumJustify.eRight)
    m_LineType = eLineType.eOtherTotalLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Same three-column layout as AddOtherTotalLine, without brackets. The size flags apply only to
  ''' the label column, while the value column is always bold and gets the extra True flag.
  ''' </summary>
  Public Sub AddTotalLine(ByVal szText As String, ByVal szCurrencySym As String, ByVal dValue As Double, ByVal DblWidth As Boolean, ByVal DblHeight As Boolean)
    szCurrencySym = szCurrencySym.Replace("_", " ")
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, True, enumJustify.eLeft, DblWidth, DblHeight)
    m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySym, dValue), True, enumJustify.eRight, True)
    m_LineType = eLineType.eTotalLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Identical in layout to AddTotalLine. Only the line type differs, which is what lets the
  ''' printing side treat subtotals separately.
  ''' </summary>
  Public Sub AddSubTotalLine(ByVal szText As String, ByVal szCurrencySym As String, ByVal dValue As Double, ByVal DblWidth As Boolean, ByVal DblHeight As Boolean)
    szCurrencySym = szCurrencySym.Replace("_", " ")
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, True, enumJustify.eLeft, DblWidth, DblHeight)
    m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySym, dValue), True, enumJustify.eRight, True)
    m_LineType = eLineType.eSubTotalLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub

  ''' <summary>
  ''' Has no value column: an empty spacer plus the text, with bBold chosen by the caller and the
  ''' sixth cPrinterCol flag forced on.
  ''' </summary>
  Public Sub AddTotalToPayLine(ByVal szText As String, bBold As Boolean, ByVal DblWidth As Boolean, ByVal DblHeight As Boolean)
    ReDim m_Colls(1)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, bBold, enumJustify.eLeft, DblWidth, DblHeight, True)
    m_LineType = eLineType.eTotalToPayLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Bill total line: the same spacer/label/value layout as AddTotalLine but without size flags, so
  ''' both text columns print at normal size.
  ''' </summary>
  Public Sub AddBillTotalLine(ByVal szText As String, ByVal szCurrencySym As String, ByVal dValue As Double)
    szCurrencySym = szCurrencySym.Replace("_", " ")
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, True, enumJustify.eLeft)
    m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySym, dValue), True, enumJustify.eRight, True)
    m_LineType = eLineType.eBillTotalLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Same layout as AddBillTotalLine. Only the line type differs.
  ''' </summary>
  Public Sub AddChangeLine(ByVal szText As String, ByVal szCurrencySym As String, ByVal dValue As Double)
    szCurrencySym = szCurrencySym.Replace("_", " ")
    ReDim m_Colls(2)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eLeft)
    m_Colls(1) = New cPrinterCol(szText, True, enumJustify.eLeft)
    m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySym, dValue), True, enumJustify.eRight, True)
    m_LineType = eLineType.eChangeLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub

  ''' <summary>
  ''' General-purpose single-column line. Unlike most methods here, the template section comes from
  ''' the caller and defaults to eNone.
  ''' </summary>
  Public Sub AddLine(ByVal szText As String, ByVal Justify As enumJustify, Optional ByVal DoubleWidth As Boolean = False, Optional ByVal DoubleHeight As Boolean = False, Optional ByVal bBold As Boolean = False, Optional ByVal bRed As Boolean = False, Optional ByVal bUnderLine As Boolean = False, Optional ByVal TemplateLineType As eTemplateLineType = eTemplateLineType.eNone)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, bUnderLine, bRed)
    m_LineType = eLineType.eDefault
    m_eTemplateLineType = TemplateLineType
  End Sub
  ''' <summary>
  ''' bForeceRollLabel and bInverted go into the eighth and ninth cPrinterCol arguments, which the
  ''' other single-column methods leave at their defaults.
  ''' </summary>
  Public Sub AddPrintTestLine(ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean, ByVal bUnderLine As Boolean, ByVal bForeceRollLabel As Boolean, ByVal TemplateLineType As eTemplateLineType, ByVal bInverted As Boolean)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, bUnderLine, bRed, bForeceRollLabel, bInverted)
    m_LineType = eLineType.ePrintTestLine
    m_eTemplateLineType = TemplateLineType
  End Sub
  Public Sub AddCorrectionRefundLine(ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean, ByVal bUnderLine As Boolean, ByVal TemplateLineType As eTemplateLineType)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, bUnderLine, bRed)
    m_LineType = eLineType.eCorrectionRefundLine
    m_eTemplateLineType = TemplateLineType
  End Sub
  ''' <summary>
  ''' The print group number is kept in m_iPrintGroup beside the text, so the line can be matched to
  ''' a group after formatting.
  ''' </summary>
  Public Sub AddKPCategoryLine(ByVal iPrintGroup As Integer, ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean, ByVal bUnderLine As Boolean, ByVal TemplateLineType As eTemplateLineType)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, bUnderLine, bRed)
    m_iPrintGroup = iPrintGroup
    m_LineType = eLineType.eKPCategoryLine
    m_eTemplateLineType = TemplateLineType
  End Sub
  ''' <summary>
  ''' The caller's wrap setting is stored in m_bWrapText. No other method in this file sets that
  ''' field.
  ''' </summary>
  Public Sub AddKPFooterLine(ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean, ByVal bUnderLine As Boolean, ByVal TemplateLineType As eTemplateLineType, ByVal bWrapText As Boolean)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, bUnderLine, bRed)
    m_LineType = eLineType.eKPFooterLine
    m_eTemplateLineType = TemplateLineType
    m_bWrapText = bWrapText
  End Sub
  ''' <summary>
  ''' The eighth cPrinterCol position, filled from bForeceRollLabel in AddPrintTestLine, is passed
  ''' False here. Both EFT methods put their lines in the eItems template section.
  ''' </summary>
  Public Sub AddEFTReceiptLine1(ByVal szText As String, ByVal Justify As enumJustify, Optional ByVal DoubleWidth As Boolean = False, Optional ByVal DoubleHeight As Boolean = False, Optional ByVal bBold As Boolean = False, Optional ByVal bInverted As Boolean = False)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight, False, False, False, bInverted)
    m_LineType = eLineType.eEFTReceiptLine1
    m_eTemplateLineType = eTemplateLineType.eItems
  End Sub
  ''' <summary>
  ''' The style flags are applied to both the left and right columns alike.
  ''' </summary>
  Public Sub AddEFTReceiptLine2(ByVal szTextLeft As String, ByVal szTextRight As String, Optional ByVal DoubleWidth As Boolean = False, Optional ByVal DoubleHeight As Boolean = False, Optional ByVal bBold As Boolean = False)
    ReDim m_Colls(1)
    m_Colls(0) = New cPrinterCol(szTextLeft, bBold, enumJustify.eLeft, DoubleWidth, DoubleHeight)
    m_Colls(1) = New cPrinterCol(szTextRight, bBold, enumJustify.eRight, DoubleWidth, DoubleHeight)
    m_LineType = eLineType.eEFTReceiptLine2
    m_eTemplateLineType = eTemplateLineType.eItems
  End Sub
  ''' <summary>
  ''' Each byte becomes one character through Chr, so the string has exactly one character per input
  ''' byte. The line is tagged eRawNoConvert. When arrBytes is Nothing, the method changes nothing
  ''' at all, not even m_Colls.
  ''' </summary>
  Public Sub AddByteArray(ByVal arrBytes() As Byte, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean, ByVal bRed As Boolean, ByVal TemplateLineType As eTemplateLineType)
    If arrBytes IsNot Nothing Then
      ReDim m_Colls(0)
      Dim szString As String = String.Empty
      For Each b As Byte In arrBytes
        szString &= Chr(b)
      Next
      m_Colls(0) = New cPrinterCol(szString, bBold, Justify, DoubleWidth, DoubleHeight, False, bRed)
      m_LineType = eLineType.eRawNoConvert
      m_eTemplateLineType = TemplateLineType
    End If
  End Sub
  ''' <summary>
  ''' Sets only the columns and the line type. The template section keeps its earlier value.
  ''' </summary>
  Public Sub AddLoyaltyMessageLine(ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight)
    m_LineType = eLineType.eLoyaltyMessageLine
  End Sub
  Public Sub AddVatNoLine(ByVal szText As String, ByVal Justify As enumJustify, ByVal DoubleWidth As Boolean, ByVal DoubleHeight As Boolean, ByVal bBold As Boolean)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szText, bBold, Justify, DoubleWidth, DoubleHeight)
    m_LineType = eLineType.eVatNoLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Prints the label and track number joined by a space, for example "Track" and 7 give "Track 7".
  ''' The number is also kept in m_lItemData.
  ''' </summary>
  Public Sub AddTrackNumberLine(ByVal szTableText As String, ByVal lTrackNo As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & lTrackNo.ToString
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, False, False, bPrintRed)
    m_LineType = eLineType.eTrackNumberLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_lItemData = lTrackNo
  End Sub
  ''' <summary>
  ''' The printed text uses szTableNo, but m_lItemData stores lOffset. The two values are separate
  ''' parameters and are not checked against each other.
  ''' </summary>
  Public Sub AddTableLine(ByVal szTableText As String, ByVal szTableNo As String, ByVal lOffset As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & szTableNo
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, False, False, bPrintRed)
    m_LineType = eLineType.eTableLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_lItemData = lOffset
  End Sub
  ''' <summary>
  ''' Both the printed number and m_lItemData come from lOffset. The Long is turned into text by the
  ''' &amp; concatenation.
  ''' </summary>
  Public Sub AddRoomNoLine(ByVal szTableText As String, ByVal lOffset As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & lOffset
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, False, False, bPrintRed)
    m_LineType = eLineType.eRoomNoLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_lItemData = lOffset
  End Sub
  ''' <summary>
  ''' The order number is kept as text in m_szItemDataString, not in the numeric m_lItemData.
  ''' </summary>
  Public Sub AddWebOrderLine(ByVal szTableText As String, ByVal szOrderNo As String, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & szOrderNo
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, False, False, bPrintRed)
    m_LineType = eLineType.eWebOrderLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_szItemDataString = szOrderNo
  End Sub
  ''' <summary>
  ''' Same pattern as AddRoomNoLine, tagged as a tab line.
  ''' </summary>
  Public Sub AddTabLine(ByVal szTableText As String, ByVal lOffset As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & lOffset
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, False, False, bPrintRed)
    m_LineType = eLineType.eTabLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_lItemData = lOffset
  End Sub
  ''' <summary>
  ''' The code string is stored as the column text, and the requested size goes into m_lItemData2.
  ''' </summary>
  Public Sub AddQRCode(ByVal szCode As String, ByVal eJustify As enumJustify, ByVal iSize As Integer)
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(szCode, False, eJustify)
    m_LineType = eLineType.eQRCode
    m_eTemplateLineType = eTemplateLineType.eNone
    m_lItemData2 = iSize
  End Sub
  ''' <summary>
  ''' A single empty centred column. The line type alone carries the instruction.
  ''' </summary>
  Public Sub RollToNextLabel()
    ReDim m_Colls(0)
    m_Colls(0) = New cPrinterCol(String.Empty, False, enumJustify.eCentre)
    m_LineType = eLineType.eRollNextLabel
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' m_Colls is resized before any checks. If the file does not exist or cImageData returns no hex
  ''' data, m_Colls holds one unset slot and the line type is left unchanged.
  ''' </summary>
  Public Sub AddImage(ByVal szFileName As String, ByVal eJustify As enumJustify)
    ReDim m_Colls(0)
    If System.IO.File.Exists(szFileName) Then
      Dim objImageData As New cImageData
      Dim objResult As cImageData.cGetImageDataResult = objImageData.FileHexString(szFileName)
      If objResult.m_szHexStringData.Length > 0 Then
        m_Colls(0) = New cPrinterCol(objResult.m_szHexStringData, False, eJustify)
        m_LineType = eLineType.eImage
        m_eTemplateLineType = eTemplateLineType.eNone
      End If
    End If
  End Sub
  ''' <summary>
  ''' Same flow as the file-name overload, but it starts from a Bitmap. A Nothing bitmap or empty
  ''' hex data leaves one unset column slot and keeps the old line type.
  ''' </summary>
  Public Sub AddImage(ByVal objBitMap As Drawing.Bitmap, ByVal eJustify As enumJustify)
    ReDim m_Colls(0)
    If objBitMap IsNot Nothing Then
      Dim objImageData As New cImageData
      Dim objResult As cImageData.cGetImageDataResult = objImageData.FileHexString(objBitMap)
      If objResult.m_szHexStringData.Length > 0 Then
        m_Colls(0) = New cPrinterCol(objResult.m_szHexStringData, False, eJustify)
        m_LineType = eLineType.eImage
        m_eTemplateLineType = eTemplateLineType.eNone
      End If
    End If
  End Sub

  ''' <summary>
  ''' With fewer than one cover (zero or negative), this becomes a plain centred table line and
  ''' m_lItemData2 is not set. Otherwise it builds two columns. No separator is added in either
  ''' case: szTableText and szTableDesc are joined directly, and szCoversText "Covers: " with 4
  ''' gives "Covers: 4".
  ''' </summary>
  Public Sub AddTableLineWithCovers(ByVal szTableText As String, ByVal szTableDesc As String, ByVal lOffset As Long, ByVal szCoversText As String, ByVal lCovers As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    If lCovers < 1 Then
      ReDim m_Colls(0)
      Dim szText As String = szTableText & szTableDesc
      m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, , , bPrintRed)
      m_LineType = eLineType.eTableLine
      m_eTemplateLineType = eTemplateLineType.eTransactionInfo
      m_lItemData = lOffset
    Else
      ReDim m_Colls(1)
      m_Colls(0) = New cPrinterCol(szTableText & szTableDesc, bBold, enumJustify.eLeft, bDBLWidth, , , bPrintRed)
      m_Colls(1) = New cPrinterCol(szCoversText & lCovers, bBold, enumJustify.eRight, bDBLWidth, , , bPrintRed)
      m_LineType = eLineType.eTableLineWithCovers
      m_eTemplateLineType = eTemplateLineType.eTransactionInfo
      m_lItemData = lOffset
      m_lItemData2 = lCovers
    End If
  End Sub
  ''' <summary>
  ''' Mirrors AddTableLineWithCovers with the offset as the shown number. The no-covers branch is
  ''' tagged eTableLine, not eTabLine or eTabLineWithCovers.
  ''' </summary>
  Public Sub AddTabLineWithCovers(ByVal szTabText As String, ByVal lOffset As Long, ByVal szCoversText As String, ByVal lCovers As Long, ByVal bPrintRed As Boolean, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean)
    If lCovers < 1 Then
      ReDim m_Colls(0)
      Dim szText As String = szTabText & lOffset
      m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eCentre, bDBLWidth, , , bPrintRed)
      m_LineType = eLineType.eTableLine
      m_eTemplateLineType = eTemplateLineType.eTransactionInfo
      m_lItemData = lOffset
    Else
      ReDim m_Colls(1)
      m_Colls(0) = New cPrinterCol(szTabText & lOffset, bBold, enumJustify.eLeft, bDBLWidth, , , bPrintRed)
      m_Colls(1) = New cPrinterCol(szCoversText & lCovers, bBold, enumJustify.eRight, bDBLWidth, , , bPrintRed)
      m_LineType = eLineType.eTabLineWithCovers
      m_eTemplateLineType = eTemplateLineType.eTransactionInfo
      m_lItemData = lOffset
      m_lItemData2 = lCovers
    End If
  End Sub
  ''' <summary>
  ''' Always bold, centred and double height but not double width. Only the red flag is left to the
  ''' caller.
  ''' </summary>
  Public Sub AddIntervalDescriptionLine(ByVal szTableText As String, ByVal bPrintRed As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText
    m_Colls(0) = New cPrinterCol(szText, True, enumJustify.eCentre, False, True, False, bPrintRed)
    m_LineType = eLineType.eDefault
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
  End Sub
  ''' <summary>
  ''' Differs from AddIntervalDescriptionLine only in also printing double width.
  ''' </summary>
  Public Sub AddIntervalBillLine(ByVal szTableText As String, ByVal bPrintRed As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText
    m_Colls(0) = New cPrinterCol(szText, True, enumJustify.eCentre, True, True, False, bPrintRed)
    m_LineType = eLineType.eDefault
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
  End Sub
  ''' <summary>
  ''' The column order is reversed from most lines here: the count comes first, right-justified, and
  ''' the description follows, left-justified. The count is also kept in m_lItemData.
  ''' </summary>
  Public Sub AddItemCountLine(ByVal lItems As Long, ByVal szDesc As String)
    ReDim m_Colls(1)
    m_Colls(0) = New cPrinterCol(lItems.ToString, False, enumJustify.eRight)
    m_Colls(1) = New cPrinterCol(szDesc, False, enumJustify.eLeft)
    m_LineType = eLineType.eItemCountLine
    m_eTemplateLineType = eTemplateLineType.eNone
    m_lItemData = lItems
  End Sub
  ''' <summary>
  ''' Label and formatted amount share the same bold and size flags. Underscores in the symbol
  ''' become spaces before formatting.
  ''' </summary>
  Public Sub AddTextValueLine(ByVal szCurrencySymbol As String, ByVal szText As String, ByVal dValue As Double, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean, ByVal bDBLHeight As Boolean)
    ReDim m_Colls(1)
    szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eLeft, bDBLWidth, bDBLHeight)
    m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), bBold, enumJustify.eRight, bDBLWidth, bDBLHeight)
    m_LineType = eLineType.eTextValueLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Identical layout to AddTextValueLine. Only the line type differs.
  ''' </summary>
  Public Sub AddAdjustmentSavingLine(ByVal szCurrencySymbol As String, ByVal szText As String, ByVal dValue As Double, ByVal bBold As Boolean, ByVal bDBLWidth As Boolean, ByVal bDBLHeight As Boolean)
    ReDim m_Colls(1)
    szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
    m_Colls(0) = New cPrinterCol(szText, bBold, enumJustify.eLeft, bDBLWidth, bDBLHeight)
    m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySymbol, dValue), bBold, enumJustify.eRight, bDBLWidth, bDBLHeight)
    m_LineType = eLineType.eAdjustmentSavingLine
    m_eTemplateLineType = eTemplateLineType.eNone
  End Sub
  ''' <summary>
  ''' Always bold, centred and double width. The label and offset are joined with a space, and the
  ''' offset is kept in m_lItemData.
  ''' </summary>
  Public Sub AddCoversLine(ByVal szTableText As String, ByVal lOffset As Long, ByVal bInRed As Boolean)
    ReDim m_Colls(0)
    Dim szText As String = szTableText & " " & lOffset
    m_Colls(0) = New cPrinterCol(szText, True, enumJustify.eCentre, True, , , bInRed)
    m_LineType = eLineType.eCoversLine
    m_eTemplateLineType = eTemplateLineType.eTransactionInfo
    m_lItemData = lOffset
  End Sub
#End Region

End Class
