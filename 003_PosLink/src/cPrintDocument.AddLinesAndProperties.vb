' Fills a cPrintDocument with printable lines, and holds the metadata and save routines that go
' with it. Each Add routine builds a new cPrintDocLine and sets it up with one call on that line.
' The line then goes into the shared m_CollLines collection through AddPrintDocLine, or to the
' AddLine property in the test-page and footer builders. AddPrintDocLine appends, so the order of
' those calls is the order of the lines. The properties keep receipt details such as bill,
' transaction and web-order data beside the lines. SaveToFile and UpdateLastReceipt pass the whole
' object to Serialize, writing under the application's Receipts folder.
#Region "Imports"

Imports System.Text
Imports System.IO
Imports EposDatabase

#End Region

Partial Public Class cPrintDocument

#Region "Member Variables"

#End Region

#Region "Access Routines"

	''' <summary>
	''' Reports the type of the newest line by reading the last element of m_CollLines. It falls
	''' back to eDefault when the collection is Nothing or empty, when the last element is Nothing,
	''' or when that element cannot be cast to cPrintDocLine. Callers therefore never get an
	''' exception from this check.
	''' </summary>
	Public Function LastLineType() As cPrintDocLine.eLineType
		If (m_CollLines IsNot Nothing) Then
			If (m_CollLines.Count > 0) Then
				Dim iLastIndex As Integer = (m_CollLines.Count - 1)
				Dim objLastLine As cPrintDocLine = Nothing

				Try
					objLastLine = CType(m_CollLines(iLastIndex), cPrintDocLine)
				Catch ex As Exception
					objLastLine = Nothing
				End Try

				If (objLastLine IsNot Nothing) Then
					Return objLastLine.LineType
				End If
			End If
		End If

		Return cPrintDocLine.eLineType.eDefault
	End Function

	''' <summary>
	''' Appends at the end, so lines print in the order they are added. m_CollLines must already
	''' exist when this runs.
	''' </summary>
	Private Sub AddPrintDocLine(ByVal objLine As cPrintDocLine)
		m_CollLines.Add(objLine)
	End Sub

	''' <summary>
	''' Places the line at index iArrPos instead of at the end, so it can go ahead of lines already
	''' added. The index must be one the collection's Insert accepts.
	''' </summary>
	Private Sub InsertPrintDocLine(ByVal iArrPos As Integer, ByVal objLine As cPrintDocLine)
		m_CollLines.Insert(iArrPos, objLine)
	End Sub

	''' <summary>
	''' Returns the line after it is already in the collection. Because cPrintDocLine is a reference
	''' type, a caller that changes the returned object changes the line in the document.
	''' </summary>
	Public Function AddBlankLine() As cPrintDocLine
		Dim objLine As New cPrintDocLine
		objLine.BlankLine()
		AddPrintDocLine(objLine)
		Return objLine
	End Function

	''' <summary>
	''' Adds nothing and returns Nothing when the file does not exist at the moment of the check, so
	''' callers must test the result before using it.
	''' </summary>
	Public Function AddImage(ByVal szFileName As String, ByVal eJustify As cPrintDocLine.enumJustify) As cPrintDocLine
		Dim objLine As cPrintDocLine = Nothing
		If (File.Exists(szFileName) = True) Then
			objLine = New cPrintDocLine
			objLine.AddImage(szFileName, eJustify)
			AddPrintDocLine(objLine)
		End If
		Return objLine
	End Function

	''' <summary>
	''' Same contract as the file overload: a Nothing bitmap adds no line and returns Nothing.
	''' </summary>
	Public Function AddImage(ByVal objBitmap As System.Drawing.Bitmap, ByVal eJustify As cPrintDocLine.enumJustify) As cPrintDocLine
		Dim objLine As cPrintDocLine = Nothing
		If (objBitmap IsNot Nothing) Then
			objLine = New cPrintDocLine
			objLine.AddImage(objBitmap, eJustify)
			AddPrintDocLine(objLine)
		End If
		Return objLine
	End Function

	''' <summary>
	''' Appends one line prepared by cPrintDocLine.RollToNextLabel and returns it for further
	''' changes.
	''' </summary>
	Public Function RollToNextLabel() As cPrintDocLine
		Dim objLine As New cPrintDocLine
		objLine.RollToNextLabel()
		AddPrintDocLine(objLine)
		Return objLine
	End Function

	''' <summary>
	''' Unlike AddImage, this always appends a line. szCode and iSize are passed straight to the
	''' line with no checks here.
	''' </summary>
	Public Function AddQRCode(ByVal szCode As String, ByVal eJustify As cPrintDocLine.enumJustify, ByVal iSize As Integer) As cPrintDocLine
		Dim objLine As New cPrintDocLine()
		objLine.AddQRCode(szCode, eJustify, iSize)
		AddPrintDocLine(objLine)
		Return objLine
	End Function

	''' <summary>
	''' Always appends the line but, unlike the other builders, gives the caller no reference to it.
	''' </summary>
	Public Sub AddSignatureLine()
		Dim objLine As New cPrintDocLine()
		objLine.AddSignatureLine()
		AddPrintDocLine(objLine)
	End Sub

	''' <summary>
	''' The two blank lines are appended before the cut line, so in the line order the feed always
	''' comes ahead of the partial cut.
	''' </summary>
	Public Sub AddFeedAndPartialCutLine()
		AddBlankLine()
		AddBlankLine()

		Dim objLine As New cPrintDocLine
		objLine.PartialCutLine()
		AddPrintDocLine(objLine)
	End Sub

	''' <summary>
	''' Same feed of two blank lines as AddFeedAndPartialCutLine, ending with a total cut line
	''' instead.
	''' </summary>
	Public Sub AddFeedAndTotalCutLine()
		AddBlankLine()
		AddBlankLine()

		Dim objLine As New cPrintDocLine
		objLine.TotalCutLine()
		AddPrintDocLine(objLine)
	End Sub

#End Region

#Region "Line Add Helper Routines"

	''' <summary>
	''' Builds the test page for the printer described by objConfig; when objConfig is Nothing, no
	''' line is added at all. GARLAREX label printers get a four-line star and title header. ZPL
	''' printers get that header plus the configuration and printer-record details. Every other type
	''' gets the header, the details and a character table when it is not a label printer, or only
	''' the header when it is. objThisEcr must not be Nothing on any branch, because its
	''' FormattedDescriptionWithIP is read.
	''' </summary>
	Public Sub AddTestPrintLines(ByVal objThisEcr As EposDatabase.cECRRec, ByVal objConfig As cPrinterConfig, ByVal objPrinterRec As EposDatabase.cPrintersRec)

		Dim szStars As String = "*"

		Dim iMaxWidth As Integer = 32

		If (objConfig IsNot Nothing) Then
			iMaxWidth = objConfig.MaxWidth
		End If

		' Pads the single star out to iMaxWidth characters, so a MaxWidth of 32 gives a row of 32
		' stars. A width of 0 or 1 leaves one star, and a negative width makes PadLeft throw
		' ArgumentOutOfRangeException.
		szStars = szStars.PadLeft(iMaxWidth, "*"c)

		If (objConfig IsNot Nothing) Then
			Select Case (objConfig.PrintType)
				Case cPrinterConfig.ePrintType.eGARLAREXLabel
					Dim objLine As cPrintDocLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine("Printer Test", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine("From " & objThisEcr.FormattedDescriptionWithIP, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					' The closing star row passes True as the eighth argument. It is the only flag
					' that differs from the last row of the ZPL header, and the label branch
					' further down does the same.
					objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, True, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

				Case cPrinterConfig.ePrintType.eZPL
					Dim objLine As cPrintDocLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine("Printer Test", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine("From " & objThisEcr.FormattedDescriptionWithIP, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					objLine = New cPrintDocLine()
					objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
					AddLine = objLine

					If (objConfig IsNot Nothing) Then
						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Max Width: " & objConfig.MaxWidth, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Logo Support: " & objConfig.SupportsGraphicLogo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Label Printer: " & objConfig.LabelPrinter, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Slip Printer: " & objConfig.SlipPrinter, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Barcode Support: " & objConfig.SupportsBarcode, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Pound Char: " & objConfig.PoundChar, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Euro Char: " & objConfig.EuroChar, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						' The code page line shows the description that cPrinters.GetCodePageRec
						' finds for the printer's m_eCodePage. It reads Not Set when there is no
						' printer record or the lookup returns Nothing.
						Dim objPageRec As cPrinters.cCodePageRec = If(objPrinterRec IsNot Nothing, cPrinters.GetCodePageRec(objPrinterRec.m_eCodePage), Nothing)
						If (objPageRec IsNot Nothing) Then
							objLine.AddPrintTestLine("Code Page: " & objPageRec.m_szDescription, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						Else
							objLine.AddPrintTestLine("Code Page: Not Set", cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						End If
						AddLine = objLine
					End If

					' Printer details need a printer record. Serial printers add terminal, baud
					' and COM port lines, LAN printers add the IP address, and any other comms
					' type shows only the printer number.
					If (objPrinterRec IsNot Nothing) Then
						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Printer No: " & objPrinterRec.m_lPrinterNo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						If (objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.Serial) Then
							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("On Terminal: " & objPrinterRec.m_iAttachedToECR, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Baud: " & objPrinterRec.m_iBaudRate, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("COM Port: " & objPrinterRec.m_iCommPort, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine
						End If

						If (objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.LAN) Then
							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("IP Address: " & objPrinterRec.IPAddress, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine
						End If
					End If

				Case Else
					' Receipt-style printers get the full block plus the character table. Label
					' printers get only the four-line header, as in the GARLAREX layout.
					If (objConfig.LabelPrinter = False) Then
						Dim objLine As cPrintDocLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Printer Test", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("From " & objThisEcr.FormattedDescriptionWithIP, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						' From here to the character table the lines match the ZPL branch one for
						' one, so a change to the detail block has to be made in both places.
						If (objConfig IsNot Nothing) Then
							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Max Width: " & objConfig.MaxWidth, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Logo Support: " & objConfig.SupportsGraphicLogo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Label Printer: " & objConfig.LabelPrinter, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Slip Printer: " & objConfig.SlipPrinter, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Barcode Support: " & objConfig.SupportsBarcode, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Pound Char: " & objConfig.PoundChar, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Euro Char: " & objConfig.EuroChar, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							objLine = New cPrintDocLine()
							Dim objPageRec As cPrinters.cCodePageRec = If(objPrinterRec IsNot Nothing, cPrinters.GetCodePageRec(objPrinterRec.m_eCodePage), Nothing)
							If (objPageRec IsNot Nothing) Then
								objLine.AddPrintTestLine("Code Page: " & objPageRec.m_szDescription, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							Else
								objLine.AddPrintTestLine("Code Page: Not Set", cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							End If
							AddLine = objLine
						End If

						If (objPrinterRec IsNot Nothing) Then
							objLine = New cPrintDocLine()
							objLine.AddPrintTestLine("Printer No: " & objPrinterRec.m_lPrinterNo, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
							AddLine = objLine

							If (objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.Serial) Then
								objLine = New cPrintDocLine()
								objLine.AddPrintTestLine("On Terminal: " & objPrinterRec.m_iAttachedToECR, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
								AddLine = objLine

								objLine = New cPrintDocLine()
								objLine.AddPrintTestLine("Baud: " & objPrinterRec.m_iBaudRate, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
								AddLine = objLine

								objLine = New cPrintDocLine()
								objLine.AddPrintTestLine("COM Port: " & objPrinterRec.m_iCommPort, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
								AddLine = objLine
							End If

							If (objPrinterRec.m_eCommsType = cPrinters.eNumCommsType.LAN) Then
								objLine = New cPrintDocLine()
								objLine.AddPrintTestLine("IP Address: " & objPrinterRec.IPAddress, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
								AddLine = objLine
							End If
						End If

						Dim szString As String = String.Empty
						' bByteArray holds the codes for the table row being built. iPos is the
						' count held so far, which is also the index for the next code.
						Dim bByteArray() As Byte = Nothing
						Dim iPos As Integer = 0

						' start with 30 for star printers in order to skip NUL, SOH, DC1, ESC
						' since the star programming manual says these are used for other purposes
						' and instead the line "for testing communication:  ESC RS byte1 byte2 NUL ENQ" should be used
						Dim iStartNumber As Integer = 1
						If (objConfig.PrintType = cPrinterConfig.ePrintType.eStar) Then
							iStartNumber = 30
						End If

						' Each accepted code goes in at a zero-based position, and a line is
						' flushed once iMaxWidth codes are held. With the default width of 32 and
						' a start of 1, skipping 10, 13 and 27 leaves 252 codes. These give seven
						' full lines of 32 and a last line of 28. Starting at 30 for Star printers
						' leaves 226 codes, which give seven full lines and a last line of 2.
						For iLoop As Integer = iStartNumber To 255
							' Codes 10, 13 and 27 (ASCII line feed, carriage return and escape)
							' fall into empty cases and so never enter the table.
							Select Case (iLoop)
								Case 10, 13
								Case 27
								Case Else
									If (iPos = 0) Then
										' ReDim without Preserve allocates a fresh one-element
										' array. Writes after a flush therefore never touch the
										' array already passed to AddByteArray.
										ReDim bByteArray(iPos)
									Else
										' The array is resized to iPos + 1 each time. After a
										' flush the branch above starts a new array.
										ReDim Preserve bByteArray(iPos)
									End If

									' CByte cannot overflow here because iLoop never exceeds 255.
									bByteArray(iPos) = CByte(iLoop)
									iPos += 1

									' With an iMaxWidth of 32 this fires after the 32nd code, and
									' iPos returns to 0 so the next code starts a new array. A
									' width of 1 or less puts every code on its own line, since
									' iPos is at least 1 at this test.
									If (iPos >= iMaxWidth) Then
										objLine = New cPrintDocLine()
										objLine.AddByteArray(bByteArray, cPrintDocLine.enumJustify.eLeft, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
										AddLine = objLine

										iPos = 0
									End If
							End Select
						Next iLoop

						' Flushes the partial last row. At this point bByteArray has exactly iPos
						' elements, because each ReDim sized it to iPos + 1 before the increment.
						' With a width of 32 and a start of 1, for example, it holds the final 28
						' codes.
						If (iPos > 0) Then
							objLine = New cPrintDocLine()
							objLine.AddByteArray(bByteArray, cPrintDocLine.enumJustify.eLeft, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
							AddLine = objLine
						End If
					Else
						' Label printers of other types stop after the header, ending with the
						' same True flag on the closing star row as the GARLAREX branch.
						Dim objLine As cPrintDocLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("Printer Test", cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine("From " & objThisEcr.FormattedDescriptionWithIP, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine

						objLine = New cPrintDocLine()
						objLine.AddPrintTestLine(szStars, cPrintDocLine.enumJustify.eCentre, False, False, False, False, False, True, cPrintDocLine.eTemplateLineType.eNone, False)
						AddLine = objLine
					End If
			End Select
		End If
	End Sub

	''' <summary>
	''' Encodes with UnicodeEncoding's defaults, UTF-16 little-endian without a byte order mark, so
	''' each character takes two bytes: "AB" gives 65, 0, 66, 0. A Nothing string makes GetBytes
	''' throw ArgumentNullException.
	''' </summary>
	Private Function ConvertStringToByteArray(ByVal objPrinterRec As cPrintersRec, ByVal stringToConvert As String) As Byte()
		Return (New UnicodeEncoding).GetBytes(stringToConvert)
	End Function

	''' <summary>
	''' Builds one byte per character from Asc, growing the array by one with ReDim Preserve each
	''' time, so "AB" gives 65, 66. A Nothing or empty string returns Nothing, not an empty array. A
	''' character whose Asc value falls outside 0 to 255 makes CByte throw OverflowException.
	''' </summary>
	Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
		Dim theBytes() As Byte = Nothing
		Dim iPos As Integer
		Dim szChar As Char

		If (stringToConvert IsNot Nothing) Then
			If (stringToConvert.Length > 0) Then
				iPos = 0
				For Each szChar In stringToConvert
					ReDim Preserve theBytes(iPos)
					theBytes(iPos) = CByte(Asc(szChar))
					iPos += 1
				Next
			End If
		End If

		Return theBytes
	End Function

	''' <summary>
	''' Adds up to three centred lines. The clerk's description comes first when a clerk record is
	''' given, then an identifier line when a terminal record is given, then a date and time line in
	''' every case. The clerk number is worked out before the identifier line because that line uses
	''' it.
	''' </summary>
	Public Sub AddFooterLine(ByVal objClerkRec As cClerkRec, ByVal objEcrRec As EposDatabase.cECRRec, ByVal szModeType As String)
		Dim objLine As cPrintDocLine
		Dim szClerkNo As String = String.Empty

		If (objClerkRec IsNot Nothing) Then
			If (objClerkRec.EngineerClerk = True) Then
				' Engineer clerks show ### in place of a number, while others get ClerkID
				' zero-padded to three digits, so 7 becomes 007. PadLeft never truncates, so 1234
				' stays 1234.
				szClerkNo = "###"
			Else
				szClerkNo = objClerkRec.ClerkID.ToString.PadLeft(3, "0"c)
			End If

			objLine = New cPrintDocLine()
			objLine.AddLine(objClerkRec.Description, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
			AddLine = objLine
		End If

		If (objEcrRec IsNot Nothing) Then
			Dim szEcrNo As String = CStr(objEcrRec.EcrNo)
			szEcrNo = szEcrNo.PadLeft(3, "0"c)
			' Padding again covers the case with no clerk record, where the empty string becomes
			' 000. ### and numbers already padded pass through unchanged.
			szClerkNo = szClerkNo.PadLeft(3, "0"c)

			Dim szLocationCode As String = cGlobalOptions.GetOption.LocationCode
			szLocationCode = szLocationCode.PadLeft(4, "0"c)

			objLine = New cPrintDocLine()
			' Worked example: EcrNo 5, clerk 7 and location code 12 give #005-007-0018-0012.
			objLine.AddLine("#" & szEcrNo & "-" & szClerkNo & "-0018-" & szLocationCode, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
			AddLine = objLine
		End If

		objLine = New cPrintDocLine()
		' The date comes from cUtilities.FormatDateString with a slash separator, followed by the
		' short time and then, after a hyphen, szModeType.
		objLine.AddLine(cUtilities.FormatDateString(Date.Now, True, "/") & " " & Date.Now.ToShortTimeString() & "-" & szModeType, cPrintDocLine.enumJustify.eCentre, False, False, True, False, False, cPrintDocLine.eTemplateLineType.eNone)
		AddLine = objLine
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' BillNo and the properties after it store values kept with the document. They run no checks
	''' on what is set.
	''' </summary>
	Public Property BillNo() As Long
		Get
			Return m_lBillNo
		End Get
		Set(ByVal value As Long)
			m_lBillNo = value
		End Set
	End Property

	Public Property WebOrderNo() As Long
		Get
			Return m_lWebOrderNo
		End Get
		Set(ByVal value As Long)
			m_lWebOrderNo = value
		End Set
	End Property

	Public Property WebOrderNamePrintFlags() As Integer
		Get
			Return m_iWebOrderNamePrintFlags
		End Get
		Set(ByVal value As Integer)
			m_iWebOrderNamePrintFlags = value
		End Set
	End Property

	''' <summary>
	''' An unset string property reads as String.Empty rather than Nothing, so callers can
	''' concatenate or test Length without a null check. Every string property below follows the
	''' same pattern.
	''' </summary>
	Public Property DeliveryLocation() As String
		Get
			If (m_szDeliveryLocation Is Nothing) Then
				Return String.Empty
			End If

			Return m_szDeliveryLocation
		End Get
		Set(ByVal value As String)
			m_szDeliveryLocation = value
		End Set
	End Property

	Public Property WebOrderDisplayNo() As String
		Get
			If (m_szWebOrderDisplayNo Is Nothing) Then
				Return String.Empty
			End If

			Return m_szWebOrderDisplayNo
		End Get
		Set(ByVal value As String)
			m_szWebOrderDisplayNo = value
		End Set
	End Property

	Public Property WebOrderName() As String
		Get
			If (m_szWebOrderName Is Nothing) Then
				Return String.Empty
			End If

			Return m_szWebOrderName
		End Get
		Set(ByVal value As String)
			m_szWebOrderName = value
		End Set
	End Property

	Public Property ClerkIDPrinted() As Long
		Get
			Return m_lClerkIDPrinted
		End Get
		Set(ByVal Value As Long)
			m_lClerkIDPrinted = Value
		End Set
	End Property

	Public Property TransactionNo() As Long
		Get
			Return m_lTransactionNo
		End Get
		Set(ByVal Value As Long)
			m_lTransactionNo = Value
		End Set
	End Property

	Public Property TransactionPos() As Integer
		Get
			Return m_iTransactionPos
		End Get
		Set(ByVal Value As Integer)
			m_iTransactionPos = Value
		End Set
	End Property

	Public Property TransactionOffset() As Long
		Get
			Return m_lTransactionOffset
		End Get
		Set(ByVal Value As Long)
			m_lTransactionOffset = Value
		End Set
	End Property

	''' <summary>
	''' The backing field's name differs from the property: DiscountTotal reads and writes
	''' m_dTotalDiscount.
	''' </summary>
	Public Property DiscountTotal() As Double
		Get
			Return m_dTotalDiscount
		End Get
		Set(ByVal Value As Double)
			m_dTotalDiscount = Value
		End Set
	End Property

	''' <summary>
	''' SaleTotal reads and writes m_dThisSubTotal.
	''' </summary>
	Public Property SaleTotal() As Double
		Get
			Return m_dThisSubTotal
		End Get
		Set(ByVal Value As Double)
			m_dThisSubTotal = Value
		End Set
	End Property

	Public Property TransactionType() As Integer
		Get
			Return m_iTransactionType
		End Get
		Set(ByVal Value As Integer)
			m_iTransactionType = Value
		End Set
	End Property

	Public Property BusinessDate() As DateTime
		Get
			Return m_dtBusDate
		End Get
		Set(ByVal Value As DateTime)
			m_dtBusDate = Value
		End Set
	End Property

	Public Property WebOrderPhone() As String
		Get
			If (m_szWebOrderPhone Is Nothing) Then
				Return String.Empty
			End If

			Return m_szWebOrderPhone
		End Get
		Set(ByVal value As String)
			m_szWebOrderPhone = value
		End Set
	End Property

	Public Property TrackNumber() As Long
		Get
			Return m_lTrackNumber
		End Get
		Set(ByVal value As Long)
			m_lTrackNumber = value
		End Set
	End Property

	Public Property PagerOrderGUID() As String
		Get
			If (m_szPagerOrderGUID Is Nothing) Then
				Return String.Empty
			End If

			Return m_szPagerOrderGUID
		End Get
		Set(ByVal value As String)
			m_szPagerOrderGUID = value
		End Set
	End Property

	Public Property LoyaltyCustomer() As String
		Get
			If (m_szLoyaltyCustomer Is Nothing) Then
				Return String.Empty
			End If

			Return m_szLoyaltyCustomer
		End Get
		Set(ByVal value As String)
			m_szLoyaltyCustomer = value
		End Set
	End Property

	Public Property PagerNo() As Long
		Get
			Return m_lPagerNo
		End Get
		Set(ByVal value As Long)
			m_lPagerNo = value
		End Set
	End Property

	Public Property MobileNo() As String
		Get
			If (m_szMobileNo Is Nothing) Then
				Return String.Empty
			End If
			Return m_szMobileNo
		End Get
		Set(ByVal value As String)
			m_szMobileNo = value
		End Set
	End Property
	Public Property PrintBillNo() As Boolean
		Get
			Return m_bPrintBillNo
		End Get
		Set(ByVal value As Boolean)
			m_bPrintBillNo = value
		End Set
	End Property

	Public Property PrintTrackName() As Boolean
		Get
			Return m_bPrintTrackName
		End Get
		Set(ByVal value As Boolean)
			m_bPrintTrackName = value
		End Set
	End Property

	Public Property PrinterNo() As Long
		Get
			Return m_lPrinterNo
		End Get
		Set(ByVal Value As Long)
			m_lPrinterNo = Value
		End Set
	End Property

	Public Property PrintTicketCounterOnLabels() As Boolean
		Get
			Return m_bPrintTicketCounterOnLabels
		End Get
		Set(ByVal Value As Boolean)
			m_bPrintTicketCounterOnLabels = Value
		End Set
	End Property

	Public Property MainMedia() As Long
		Get
			Return m_lMainMedia
		End Get
		Set(ByVal Value As Long)
			m_lMainMedia = Value
		End Set
	End Property

	Public Property AllMediaString() As String
		Get
			If (m_szAllMediaString Is Nothing) Then
				Return String.Empty
			End If

			Return m_szAllMediaString
		End Get
		Set(ByVal Value As String)
			m_szAllMediaString = Value
		End Set
	End Property

	''' <summary>
	''' Stored as given; zero or negative counts are not rejected here.
	''' </summary>
	Public Property NoOfCopies() As Long
		Get
			Return m_lNoOfCopies
		End Get
		Set(ByVal Value As Long)
			m_lNoOfCopies = Value
		End Set
	End Property

	Public Property TrackName() As String
		Get
			If (m_szTrackName Is Nothing) Then
				Return String.Empty
			End If

			Return m_szTrackName
		End Get
		Set(ByVal value As String)
			m_szTrackName = value
		End Set
	End Property

	Public Property TransactionGUID() As String
		Get
			If (m_szTransactionGUID Is Nothing) Then
				Return String.Empty
			End If
			Return m_szTransactionGUID
		End Get
		Set(ByVal value As String)
			m_szTransactionGUID = value
		End Set
	End Property

	Public Property HidePrices() As Boolean
		Get
			Return m_bHidePrices
		End Get
		Set(ByVal Value As Boolean)
			m_bHidePrices = Value
		End Set
	End Property

	''' <summary>
	''' Kept on the document itself, apart from the cPrinterConfig.LabelPrinter value that
	''' AddTestPrintLines reads.
	''' </summary>
	Public Property IsLabelPrinter() As Boolean
		Get
			Return m_bIsLabelPrinter
		End Get
		Set(ByVal Value As Boolean)
			m_bIsLabelPrinter = Value
		End Set
	End Property

	Public Property SendLogo() As Boolean
		Get
			Return m_bSendLogo
		End Get
		Set(ByVal Value As Boolean)
			m_bSendLogo = Value
		End Set
	End Property

#End Region

#Region "Save / Load / Update / Delete"

	''' <summary>
	''' Writes the document to Receipts\Current\ under a name built from the transaction, position
	''' and clerk. It reports the name, the success flag and the error text in a cSaveToFileResult.
	''' szAppPath is joined with no separator, so it must already end in one.
	''' </summary>
	Public Function SaveToFile(ByVal szAppPath As String, ByVal lClerk As Long, ByVal lTransNo As Long, ByVal lTransPos As Long, ByVal bLastReceipt As Boolean) As cSaveToFileResult

		Dim objReturn As New cSaveToFileResult()

		objReturn.m_szFileName = String.Empty
		objReturn.m_bRet = False
		objReturn.m_szError = String.Empty

		objReturn.m_szFileName = szAppPath & "Receipts\Current\"

		' Ten - zero pad
		objReturn.m_szFileName &= lTransNo.ToString.PadLeft(10, "0"c)

		' Three - zero pad
		objReturn.m_szFileName &= lTransPos.ToString.PadLeft(3, "0"c)

		' Four - zero pad
		objReturn.m_szFileName &= "-" & lClerk.ToString.PadLeft(4, "0"c)
		' Worked example: transaction 1234, position 5 and clerk 12 give 0000001234005-0012.Bin.
		' The padding never truncates, so a transaction number longer than ten digits makes a
		' longer name.
		objReturn.m_szFileName &= ".Bin"

		' Any file already under that name is deleted before Serialize writes a new one.
		cUtilities.DeleteFile(objReturn.m_szFileName)

		If (Serialize(objReturn.m_szFileName, Me, objReturn.m_szError) = True) Then
			' Only a successful save is copied to Receipts\LastReceipt.txt, so that file is left
			' as it was when Serialize fails.
			If (bLastReceipt = True) Then
				cUtilities.CopyFile(objReturn.m_szFileName, szAppPath & "Receipts\LastReceipt.txt")
			End If

			objReturn.m_bRet = True
		Else
			objReturn.m_bRet = False
		End If

		Return objReturn
	End Function

	''' <summary>
	''' Serializes the document straight to Receipts\LastReceipt.txt, creating the folder first and
	''' removing any earlier file. The file holds the same serialized form as the .Bin receipts
	''' despite its extension. The result is Serialize's success flag, and String.Empty is passed
	''' for the error text, so no error message reaches the caller.
	''' </summary>
	Public Function UpdateLastReceipt(ByVal szAppPath As String) As Boolean
		Dim szFolder As String = szAppPath & "Receipts\"
		Dim szFilename As String = "LastReceipt.txt"

		cUtilities.CreateFolder(szFolder)
		cUtilities.DeleteFile((szFolder & szFilename))

		Return Serialize((szFolder & szFilename), Me, String.Empty)
	End Function

#End Region

#Region "Local Routines"

	''' <summary>
	''' Positive values go through a loop that adds one while DivRem leaves a nonzero remainder in
	''' iRemainder. Zero and negative values are returned as given, so -3 stays -3.
	''' </summary>
	Private Function MakeEven(ByVal iVal As Integer) As Integer
		Dim iReturn As Integer = iVal
		If (iReturn > 0) Then
			' Starting at -1 forces at least one pass, so DivRem is always called for a positive
			' input.
			Dim iRemainder As Integer = -1
			While (iRemainder <> 0)
				DivRem(iReturn, 2, iRemainder)
				If (iRemainder <> 0) Then
					iReturn += 1
				End If
			End While
		End If

		Return iReturn
	End Function

#End Region

End Class
