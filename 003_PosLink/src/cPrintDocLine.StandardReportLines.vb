' Builds one printable line for receipts, labels, tickets and reports by filling the shared column
' array m_Colls, then tagging the line with m_LineType and m_eTemplateLineType. Every Add method
' redimensions m_Colls without Preserve, so each call replaces whatever columns the line held
' before and the last call wins. Report methods that take value strings first screen them with
' IsNumber, then convert with CDbl and format with FormatVal, falling back to the raw text when
' either step rejects the string. GetDPFromString lets the two-value detail line keep the decimal
' places the caller wrote. Ticket, seat, track and bill-number lines are tagged eTransactionInfo;
' every other layout here uses eNone.
Imports CustomControl
Imports System.Xml.Serialization

Partial Public Class cPrintDocLine

#Region "Member Vars"

#End Region

		''' <summary>
		''' Puts the voucher PLU, track name, ticket type, date and PLU count into five
		''' left-justified bold columns. The prompt answers are carried separately in
		''' m_szItemDataString rather than as columns.
		''' </summary>
		Public Sub AddGarlarexVoucher(ByVal lVoucherPLU As Long, ByVal szTrackName As String, ByVal szTicketType As String, ByVal szDate As String, ByVal arrPromptData As Hashtable, ByVal szPLuCount As String)
				ReDim m_Colls(4)

				Dim szVoucherPromptData As String = String.Empty

				' A Nothing or empty table leaves m_szItemDataString as an empty string. Each
				' entry is appended as prompt, "¬", answer, "|", so a single prompt "Seat"
				' answered "12" gives "Seat¬12|" with a trailing separator. Hashtable enumeration
				' order is unspecified, so the pairs can appear in any order.
				If (arrPromptData IsNot Nothing) AndAlso (arrPromptData.Count > 0) Then
						For Each oPromptData As DictionaryEntry In arrPromptData
								Dim szPrompt As String = CStr(oPromptData.Key)
								Dim szAnswer As String = CStr(oPromptData.Value)
								szVoucherPromptData &= szPrompt & "¬" & szAnswer & "|"
						Next
				End If

				m_Colls(0) = New cPrinterCol(lVoucherPLU.ToString, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szTrackName, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szTicketType, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(3) = New cPrinterCol(szDate, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(4) = New cPrinterCol(szPLuCount, True, enumJustify.eLeft, False, False, False, False, False, False)

				m_szItemDataString = szVoucherPromptData
				m_LineType = eLineType.eGarlarexVoucher
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub

		''' <summary>
		''' The caller's label and the offset are joined with one space, so "Table" and 7 give
		''' "Table 7". The line is centred, bold and double width, with height chosen by the caller.
		''' The raw offset is also kept in m_lItemData so the number survives apart from the display
		''' text.
		''' </summary>
		Public Sub AddBillNoLine(ByVal szTableText As String, ByVal lOffset As Long, ByVal bDblHeight As Boolean)
				ReDim m_Colls(0)
				Dim szText As String = szTableText & " " & CStr(lOffset)
				m_Colls(0) = New cPrinterCol(szText, True, enumJustify.eCentre, True, bDblHeight, False, False, False, False)
				m_LineType = eLineType.eBillNoLine
				m_eTemplateLineType = eTemplateLineType.eTransactionInfo
				m_lItemData = lOffset
		End Sub 'AddBillNoLine

		''' <summary>
		''' Every formatting choice comes from the caller here, unlike the other single-column
		''' lines, which fix bold and justification themselves.
		''' </summary>
		Public Sub AddPLULabelText(ByVal szLabelHeader As String, ByVal bDblHeight As Boolean, ByVal bBold As Boolean, ByVal eJustify As enumJustify, ByVal bDblWidth As Boolean)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szLabelHeader, bBold, eJustify, bDblWidth, bDblHeight, False, False, False, False)
				m_LineType = eLineType.ePLULabelTextLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub

		''' <summary>
		''' Two columns are always created. When bShowPrice is False the right-hand price column
		''' holds an empty string, so the description keeps the same left slot either way.
		''' </summary>
		Public Sub AddPLULabel(ByVal szDesc As String, ByVal dPrice As Double, ByVal szCurrencySymbol As String, ByVal bShowPrice As Boolean, ByVal bDblWidth As Boolean, ByVal bDblHeight As Boolean)
				ReDim m_Colls(1)

				Dim szPrice As String = String.Empty
				If bShowPrice Then szPrice = FormatVal(szCurrencySymbol, dPrice)

				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eLeft, bDblWidth, bDblHeight, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szPrice, True, enumJustify.eRight, bDblWidth, bDblHeight, False, False, False, False)
				m_LineType = eLineType.ePluLabelDescPriceLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddPLULabel

		''' <summary>
		''' The ticket number is centred and printed both double width and double height. The line
		''' type stays eDefault while the template category marks it as transaction information.
		''' </summary>
		Public Sub AddTicketNoLine(ByVal lTicketNo As Long)
				ReDim m_Colls(0)
				Dim szText As String = CStr(lTicketNo)
				m_Colls(0) = New cPrinterCol(szText, True, enumJustify.eCentre, True, True, False, False, False, False)
				m_LineType = eLineType.eDefault
				m_eTemplateLineType = eTemplateLineType.eTransactionInfo
		End Sub 'AddTicketNoLine

		''' <summary>
		''' Seat area and delivery location lines build the same centred, bold, double-width column;
		''' only m_LineType tells them apart. bRed goes into the seventh constructor argument.
		''' </summary>
		Public Sub AddSeatAreaLine(ByVal szDesc As String, ByVal bRed As Boolean, ByVal bDblHeight As Boolean)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eCentre, True, bDblHeight, False, bRed, False, False)
				m_LineType = eLineType.eSeatAreaLine
				m_eTemplateLineType = eTemplateLineType.eTransactionInfo
		End Sub 'AddSeatAreaLine

		Public Sub AddSeatDeliveryLocationLine(ByVal szDesc As String, ByVal bRed As Boolean, ByVal bDblHeight As Boolean)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eCentre, True, bDblHeight, False, bRed, False, False)
				m_LineType = eLineType.eDeliveryLocationLine
				m_eTemplateLineType = eTemplateLineType.eTransactionInfo
		End Sub 'AddSeatDeliveryLocationLine

		''' <summary>
		''' The track name is fixed at double width with normal height, unlike the seat lines, which
		''' let the caller choose the height.
		''' </summary>
		Public Sub AddTrackNameLine(ByVal szDesc As String)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eCentre, True, False, False, False, False, False)
				m_LineType = eLineType.eTrackNameLine
				m_eTemplateLineType = eTemplateLineType.eTransactionInfo
		End Sub 'AddTrackNameLine

		''' <summary>
		''' Headings share eReport4Cols with AddCashDecTotalsLine: the first column is
		''' left-justified and the other three are right-justified. This keeps the heading text over
		''' the matching total columns.
		''' </summary>
		Public Sub AddCashDecHeadingsLine(ByVal szDesc1 As String, ByVal szDesc2 As String, ByVal szDesc3 As String, ByVal szDesc4 As String)
				ReDim m_Colls(3)
				m_Colls(0) = New cPrinterCol(szDesc1, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szDesc2, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szDesc3, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(3) = New cPrinterCol(szDesc4, False, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eReport4Cols
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddCashDecHeadingsLine

		''' <summary>
		''' Underscores in the currency symbol become spaces before formatting, so "R_" is passed to
		''' FormatVal as "R ". All three totals go through FormatVal with the same symbol, and one
		''' bold flag covers the whole row.
		''' </summary>
		Public Sub AddCashDecTotalsLine(ByVal szCurrencySymbol As String, ByVal szDesc As String, ByVal dTotal1 As Double, ByVal dTotal2 As Double, ByVal dTotal3 As Double, ByVal bBold As Boolean)
				ReDim m_Colls(3)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szDesc, bBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(FormatVal(szCurrencySymbol, dTotal1), bBold, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(FormatVal(szCurrencySymbol, dTotal2), bBold, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(3) = New cPrinterCol(FormatVal(szCurrencySymbol, dTotal3), bBold, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eReport4Cols
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddCashDecTotalsLine

		''' <summary>
		''' The clerk ID, name and job code are three left-justified columns with a shared bold
		''' flag. The strings are used as given, with no number formatting.
		''' </summary>
		Public Sub AddTAClerkDescJobCode(ByVal szClerkID As String, ByVal szClerk As String, ByVal szJob As String, ByVal BBold As Boolean)
				ReDim m_Colls(2)
				m_Colls(0) = New cPrinterCol(szClerkID, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szClerk, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szJob, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_LineType = eLineType.eTAClerkDescJobCode
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddTAClerkDescJobCode

		''' <summary>
		''' The on time, off time and hours are printed exactly as passed in, all left-justified.
		''' </summary>
		Public Sub AddTADetailsLine(ByVal szOn As String, ByVal szOff As String, ByVal szHours As String, ByVal BBold As Boolean)
				ReDim m_Colls(2)
				m_Colls(0) = New cPrinterCol(szOn, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szOff, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szHours, BBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_LineType = eLineType.eTADetailsLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddTADetailsLine
#Region "Standard Reports"

		''' <summary>
		''' The header is bold, left-justified and double width. It is the only layout here that
		''' sets the sixth constructor flag.
		''' </summary>
		Public Sub AddStdReportHeader(ByVal szDesc As String)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eLeft, True, False, True, False, False, False)
				m_LineType = eLineType.eHeaderLineText
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddStdReportHeader

		''' <summary>
		''' szValue must not be Nothing, because its Length is read without a null check. An empty
		''' value leaves the total column blank. A string that passes IsNumber is converted and
		''' formatted with the currency symbol; any other text, or text CDbl rejects, is printed
		''' unchanged.
		''' </summary>
		Public Sub AddStdReportFooter(ByVal szCurrencySymbol As String, ByVal szDesc As String, ByVal szQty As String, ByVal szValue As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				Dim dTotal As Double
				Dim szTotal As String = String.Empty
				' A quantity column is still created when the value is blank, so footer rows line
				' up with detail rows of the same eStdReportDetail type.
				If szValue.Length > 0 Then
						If IsNumber(szValue) Then
								Try
										dTotal = CDbl(szValue)
										szTotal = FormatVal(szCurrencySymbol, dTotal)
								Catch ex As Exception
										szTotal = szValue
								End Try
						Else
								szTotal = szValue
						End If
				End If
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szQty, True, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szTotal, True, enumJustify.eRight, False, False, False, False, False, False)

				m_LineType = eLineType.eStdReportDetail
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddStdReportFooter

		''' <summary>
		''' Same column layout and line type as AddStdReportFooter, but the value is printed exactly
		''' as given. No currency formatting is applied.
		''' </summary>
		Public Sub AddStdReportFooterQtyOnRight(ByVal szDesc As String, ByVal szQty As String, ByVal szValue As String)
				ReDim m_Colls(2)

				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szQty, True, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szValue, True, enumJustify.eRight, False, False, False, False, False, False)

				m_LineType = eLineType.eStdReportDetail
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub

		''' <summary>
		''' The result is the number of characters after the first "." in the string. For "12.345",
		''' IndexOf gives 2, adding 1 gives 3, and 6 - 3 = 3 places. "100" has no point and gives 0.
		''' "5." gives 2 - 2 = 0.
		''' </summary>
		Private Function GetDPFromString(ByVal szText As String) As Integer
				Dim lDecimalPoint As Integer
				Dim lDP As Integer = 0
				lDecimalPoint = szText.IndexOf(".")
				If lDecimalPoint <> -1 Then
						lDecimalPoint += 1
						lDP = szText.Length - lDecimalPoint
				End If
				Return lDP
		End Function

		''' <summary>
		''' Each value is formatted on its own: an empty currency symbol plus the decimal count read
		''' from the caller's own text. So "2.50" is passed with 2 places and "3" with 0. The two
		''' values can therefore show different precision on the same row.
		''' </summary>
		Public Sub AddeStdReportDetailQty_2Val(ByVal szDesc As String, ByVal szQty As String, ByVal szValue1 As String, ByVal szValue2 As String)
				ReDim m_Colls(3)
				Dim dVal As Double
				Dim szVal1 As String = String.Empty
				Dim szVal2 As String = String.Empty
				Dim lDecimalPlaces As Integer

				' An empty value leaves its column blank. Text that fails IsNumber, or passes it
				' but is rejected by CDbl (such as "1.2.3"), is printed as written.
				If szValue1.Length > 0 Then
						If IsNumber(szValue1) Then
								Try
										dVal = CDbl(szValue1)
										lDecimalPlaces = GetDPFromString(szValue1)
										szVal1 = FormatVal(String.Empty, dVal, lDecimalPlaces)
								Catch ex As Exception
										szVal1 = szValue1
								End Try
						Else
								szVal1 = szValue1
						End If
				End If

				If szValue2.Length > 0 Then
						If IsNumber(szValue2) Then
								Try
										dVal = CDbl(szValue2)
										lDecimalPlaces = GetDPFromString(szValue2)
										szVal2 = FormatVal(String.Empty, dVal, lDecimalPlaces)
								Catch ex As Exception
										szVal2 = szValue2
								End Try
						Else
								szVal2 = szValue2
						End If
				End If

				m_Colls(0) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szQty, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szVal1, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(3) = New cPrinterCol(szVal2, False, enumJustify.eRight, False, False, False, False, False, False)

				m_LineType = eLineType.eStdReportDetail_1Qty_2Val
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddeStdReportDetailQty_2Val

		''' <summary>
		''' The string is trimmed first, then checked one character at a time. Only digits, "." and
		''' "-" are accepted, wherever they occur. The check returns on the first other character,
		''' so "1,234" and "12 34" fail. An empty or all-space string has no characters to reject
		''' and returns True, which is why callers test Length first. Passing this check does not
		''' guarantee that CDbl will succeed.
		''' </summary>
		Private Function IsNumber(ByVal szValue As String) As Boolean
				Dim bIsNum As Boolean = False
				szValue = Trim(szValue)
				For Each [cChar] As Char In szValue
						Select Case [cChar]
								Case "1"c
										bIsNum = True
								Case "2"c
										bIsNum = True
								Case "3"c
										bIsNum = True
								Case "4"c
										bIsNum = True
								Case "5"c
										bIsNum = True
								Case "6"c
										bIsNum = True
								Case "7"c
										bIsNum = True
								Case "8"c
										bIsNum = True
								Case "9"c
										bIsNum = True
								Case "0"c
										bIsNum = True
								Case "."c
										bIsNum = True
								Case "-"c
										bIsNum = True
								Case Else
										bIsNum = False
						End Select

						If bIsNum = False Then Return False		 ' As soon as we have a dud character, leave.
				Next

				Return True
		End Function

		''' <summary>
		''' This is the only value-formatting method here that accepts a Nothing value, which gives
		''' a blank value column. Otherwise it follows the same screen, convert and
		''' fall-back-to-raw-text path as AddStdReportFooter, but the row is not bold.
		''' </summary>
		Public Sub AddStdReportDetail(ByVal szCurrencySymbol As String, ByVal szDesc As String, ByVal szQty As String, ByVal szValue As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				Dim dVal As Double
				Dim szVal As String = String.Empty
				If (szValue IsNot Nothing) Then
						If szValue.Length > 0 Then
								If IsNumber(szValue) Then
										Try
												dVal = CDbl(szValue)
												szVal = FormatVal(szCurrencySymbol, dVal)
										Catch ex As Exception
												szVal = szValue
										End Try
								Else
										szVal = szValue
								End If
						End If
				Else
						szVal = String.Empty
				End If
				m_Colls(0) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szQty, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szVal, False, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eStdReportDetail
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddStdReportDetail

		''' <summary>
		''' The second and third columns are printed exactly as passed, both right-justified, under
		''' the standard detail line type.
		''' </summary>
		Public Sub AddStdReportDetailQtyOnRight(ByVal szDesc As String, ByVal szCol2 As String, ByVal szCol3 As String)
				ReDim m_Colls(2)
				m_Colls(0) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szCol2, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szCol3, False, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eStdReportDetail
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub

		''' <summary>
		''' Both columns are left-justified plain text. Positioning is left to the eFixed16ThenValue
		''' line type rather than to justification.
		''' </summary>
		Public Sub AddFixed162Col(ByVal szCol1 As String, ByVal szCol2 As String)
				ReDim m_Colls(1)
				m_Colls(0) = New cPrinterCol(szCol1, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szCol2, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_LineType = eLineType.eFixed16ThenValue
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub

		''' <summary>
		''' Here the value skips the IsNumber screen and goes straight to CDbl. Anything CDbl
		''' accepts is currency-formatted, and the catch keeps the raw text for anything it rejects.
		''' An empty value leaves the fourth column blank.
		''' </summary>
		Public Sub AddStdReportDetail4Col(ByVal szCurrencySymbol As String, ByVal szDesc1 As String, ByVal szDesc2 As String, ByVal szQty As String, ByVal szValue As String)
				ReDim m_Colls(3)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				Dim dVal As Double
				Dim szVal As String = String.Empty
				If szValue.Length > 0 Then
						Try
								dVal = CDbl(szValue)
								szVal = FormatVal(szCurrencySymbol, dVal)
						Catch ex As Exception
								szVal = szValue
						End Try
				End If
				m_Colls(0) = New cPrinterCol(szDesc1, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szDesc2, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szQty, False, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(3) = New cPrinterCol(szVal, False, enumJustify.eRight, False, False, False, False, False, False)

				m_LineType = eLineType.eStdReportDetail4Col
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddStdReportDetail4Col

		''' <summary>
		''' The value is handled as in AddStdReportDetail, except that a Nothing value is not
		''' allowed. The quantity column is left-justified instead of right-justified, and the line
		''' is tagged eTextJournalLine.
		''' </summary>
		Public Sub AddTextJournalReportDetail(ByVal szCurrencySymbol As String, ByVal szDesc As String, ByVal szQty As String, ByVal szValue As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				Dim dVal As Double
				Dim szVal As String = String.Empty
				If szValue.Length > 0 Then
						If IsNumber(szValue) Then
								Try
										dVal = CDbl(szValue)
										szVal = FormatVal(szCurrencySymbol, dVal)
								Catch ex As Exception
										szVal = szValue
								End Try
						Else
								szVal = szValue
						End If
				End If
				m_Colls(0) = New cPrinterCol(szDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szQty, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szVal, False, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eTextJournalLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddTextJournalReportDetail

		''' <summary>
		''' The data is placed in one plain, left-justified column with no formatting or conversion.
		''' </summary>
		Public Sub AddRawDataLine(ByVal szData As String)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szData, False, enumJustify.eLeft, False, False, False, False, False, False)
				m_LineType = eLineType.eRawDataLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddRawDataLine

		''' <summary>
		''' This is a bold, left-justified single column at normal size, unlike the double-width
		''' header from AddStdReportHeader.
		''' </summary>
		Public Sub AddReportSubTitle(ByVal szDesc As String)
				ReDim m_Colls(0)
				m_Colls(0) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_LineType = eLineType.eReportSubHeadingLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddReportSubTitle

		''' <summary>
		''' The offset becomes the first column through Long.ToString, so 42 prints as "42" beside
		''' the description.
		''' </summary>
		Public Sub AddReportOffsetTitle(ByVal lOffset As Long, ByVal szDesc As String)
				ReDim m_Colls(1)
				m_Colls(0) = New cPrinterCol(lOffset.ToString, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szDesc, True, enumJustify.eLeft, False, False, False, False, False, False)

				m_LineType = eLineType.eReportOffsetHeadingLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddReportOffsetTitle

		Public Sub AddReport2TitleLine(ByVal szDesc1 As String, ByVal szDesc2 As String)
				ReDim m_Colls(1)
				m_Colls(0) = New cPrinterCol(szDesc1, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szDesc2, True, enumJustify.eLeft, False, False, False, False, False, False)

				m_LineType = eLineType.eReport2TitleLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddReport2TitleLine

		''' <summary>
		''' The description is left-justified and the value right-justified, and each has its own
		''' bold flag so either can be emphasised alone.
		''' </summary>
		Public Sub AddReportDescriptionThenValue(ByVal szDesc As String, ByVal szVal As String, ByVal bDescBold As Boolean, ByVal bValBold As Boolean)
				ReDim m_Colls(1)
				m_Colls(0) = New cPrinterCol(szDesc, bDescBold, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szVal, bValBold, enumJustify.eRight, False, False, False, False, False, False)

				m_LineType = eLineType.eReportDescriptionThenValue
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddReportDescriptionThenValue

		''' <summary>
		''' All three columns are bold; the total text is printed as passed, right-justified. The
		''' three EFT line methods differ in column count and line type only.
		''' </summary>
		Public Sub AddServiceEFTDataLine1(ByVal szCurrencySymbol As String, ByVal szTitle As String, ByVal szNoText As String, ByVal szTotal As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szTitle, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szNoText, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szTotal, True, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eServiceEFTDataLine1
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddServiceEFTDataLine1

		Public Sub AddServiceEFTDataLine2(ByVal szCurrencySymbol As String, ByVal szTitle As String, ByVal szNoText As String, ByVal szTotal As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szTitle, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szNoText, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szTotal, True, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eServiceEFTDataLine2
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddServiceEFTDataLine2

		Public Sub AddServiceEFTDataLine3(ByVal szCurrencySymbol As String, ByVal szTitle As String, ByVal szNoText As String)
				ReDim m_Colls(1)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szTitle, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szNoText, True, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eServiceEFTDataLine3
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddServiceEFTDataLine3

		''' <summary>
		''' The title and both values are bold strings printed without conversion; the two values
		''' are right-justified.
		''' </summary>
		Public Sub AddReportTitle_TwoValues(ByVal szCurrencySymbol As String, ByVal szTitle As String, ByVal szVal1 As String, ByVal szVal2 As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szTitle, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szVal1, True, enumJustify.eRight, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szVal2, True, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eReportTitle_TwoValues
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddReportTitle_TwoValues

		''' <summary>
		''' This builds the same three bold columns as AddServiceEFTDataLine1 but tags the line
		''' eOpenTracksLine1.
		''' </summary>
		Public Sub AddOpenTracksDetailLine1(ByVal szCurrencySymbol As String, ByVal szTitle As String, ByVal szNoText As String, ByVal szTotal As String)
				ReDim m_Colls(2)
				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")
				m_Colls(0) = New cPrinterCol(szTitle, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(1) = New cPrinterCol(szNoText, True, enumJustify.eLeft, False, False, False, False, False, False)
				m_Colls(2) = New cPrinterCol(szTotal, True, enumJustify.eRight, False, False, False, False, False, False)
				m_LineType = eLineType.eOpenTracksLine1
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddOpenTracksDetailLine1

		''' <summary>
		''' One printer column is created for each entry in objColData, so the array length decides
		''' the column count. An empty array gives a line with no columns.
		''' </summary>
		Public Sub AddAutoCalcLine(ByVal szCurrencySymbol As String, ByVal objColData() As ReportViewColData)

				ReDim m_Colls(objColData.Length - 1)

				szCurrencySymbol = szCurrencySymbol.Replace("_", " ")

				Dim myColData As ReportViewColData
				Dim myColInfo As ReportViewCol
				Dim eJustify As enumJustify

				' Columns keep the same index as their source entries. A Nothing entry leaves its
				' slot in m_Colls as Nothing rather than shifting later columns left.
				For lIndex As Integer = 0 To objColData.Length - 1
						myColData = objColData(lIndex)
						If myColData IsNot Nothing Then
								myColInfo = myColData.CollInfo
								' StringAlignment Center maps to centre and Far to right. Near,
								' and any other value, falls through to left. Bold comes from the
								' column's own settings, and each column's text is copied
								' unchanged.
								Select Case myColInfo.StringAlignment
										Case System.Drawing.StringAlignment.Center
												eJustify = enumJustify.eCentre
										Case System.Drawing.StringAlignment.Far
												eJustify = enumJustify.eRight
										Case Else
												eJustify = enumJustify.eLeft
								End Select
								m_Colls(lIndex) = New cPrinterCol(myColData.Text, myColInfo.FontBold, eJustify, False, False, False, False, False, False)
						End If
				Next
				m_LineType = eLineType.eAutoCalcLine
				m_eTemplateLineType = eTemplateLineType.eNone
		End Sub 'AddAutoCalcLine

#End Region

End Class
