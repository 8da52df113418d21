' Holds the columns of one print document line and turns them into output. cPrinterCol stores a
' column's text and style flags, and can write itself to a delimited text record and read itself
' back. FormatCol pads or cuts one column's text to its width and wraps it in the control codes of
' the target printer type: ESC/POS, Star, ZPL, or escape tokens when the printer record's comms
' type is eWebSocket. JournalLine joins plain columns into one fixed-width journal line, and
' PreviewLine passes the columns to a ReportView for on-screen preview. The red state is carried
' across successive FormatCol calls through its ByRef bWasRed, so colour codes are sent only when
' the colour changes between columns.
Imports System.Drawing.Printing
Imports System.Xml.Serialization

Partial Public Class cPrintDocLine

   <Serializable()> _
   Partial Public Class cPrinterCol
      Inherits Object
      '
      ''' <summary>Tag of a column record in a saved document, and its field separator.</summary>
      Private Const C_STORE_COLFILESTRING As String = "C"
      ''' <summary>
      ''' The ASCII unit separator (31) ends every field, including the last. Splitting a record on
      ''' it therefore gives the tag, the nine values, and a trailing item holding the newline.
      ''' </summary>
      Private Const C_DELIMITER As String = ChrW(31)
      ''' <summary>
      ''' FileString writes these fields, and DecodeFileString reads them, in exactly this
      ''' declaration order. A new field has to be added at the end in both places.
      ''' </summary>
      Public szText As String ' Text in colls
      Public bBold As Boolean ' True for bold font
      Public Justify As cPrintDocLine.enumJustify ' Justification of text
      Public bDoubleWidth As Boolean ' True=Double Width
      Public bUnderLine As Boolean ' May want to print an underline
      Public bDoubleHeight As Boolean
      Public bRed As Boolean
      ''' <summary>
      ''' Only stored and round-tripped here; none of the formatting code in this file reads it.
      ''' </summary>
      Public bForceRollLabel As Boolean
      Public bInverted As Boolean

      Public ReadOnly Property FileString() As String
         Get
            ' Booleans are written as their CStr text ("True"/"False") and Justify as its integer
            ' value. The text is written as is, so it must not contain the separator character, or
            ' every later field would shift when read back.
            Return String.Empty + C_STORE_COLFILESTRING + C_DELIMITER + _
                     szText + C_DELIMITER + _
                     CStr(bBold) + C_DELIMITER + _
                     CStr(CInt(Justify)) + C_DELIMITER + _
                     CStr(bDoubleWidth) + C_DELIMITER + _
                     CStr(bUnderLine) + C_DELIMITER + _
                     CStr(bDoubleHeight) + C_DELIMITER + _
                     CStr(bRed) + C_DELIMITER + _
                     CStr(bForceRollLabel) + C_DELIMITER + _
                     CStr(bInverted) + C_DELIMITER + _
                     vbNewLine

         End Get
      End Property

      '
      Sub New(ByVal ColText As String, _
         ByVal Bold As Boolean, _
         ByVal Justification As cPrintDocLine.enumJustify, _
         Optional ByVal DblWidth As Boolean = False, _
         Optional ByVal DblHeight As Boolean = False, _
         Optional ByVal UnderLine As Boolean = False, _
         Optional ByVal ShowRed As Boolean = False, _
         Optional ByVal ForceRollLabel As Boolean = False, _
         Optional ByVal Inverted As Boolean = False)

         ' Store the passed params in the fields
         szText = ColText
         ' The optional parameters run DblWidth, DblHeight, UnderLine, which is not the field
         ' order. Positional callers must follow this signature rather than FileString's layout.
         bBold = Bold
         Justify = Justification
         bDoubleWidth = DblWidth
         bUnderLine = UnderLine
         bDoubleHeight = DblHeight
         bRed = ShowRed
         Me.bForceRollLabel = ForceRollLabel
         bInverted = Inverted
         '
      End Sub

      ''' <summary>
      ''' Leaves every flag False, Justify at its enum's zero value and szText Nothing, so the
      ''' fields can be filled afterwards, e.g. by DecodeFileString.
      ''' </summary>
      Sub New()

      End Sub


      ''' <summary>
      ''' Expects a record already split on C_DELIMITER, with the tag at index 0 and the values at 1
      ''' to 9 in FileString's order. Each field has its own Try, so a missing index or an
      ''' unreadable value resets only that field. For example, an array of five items sets szText,
      ''' bBold, Justify and bDoubleWidth and leaves the rest False.
      ''' </summary>
      Public Sub DecodeFileString(ByVal arrData() As String)
         '
         Try
            szText = arrData(1)
         Catch ex As Exception
            szText = String.Empty
         End Try

         Try
            bBold = CBool(arrData(2))
         Catch ex As Exception
            bBold = False
         End Try

         Try
            ' Read back as the enum's integer; a non-numeric value falls back to eLeft.
            Justify = CInt(arrData(3))
         Catch ex As Exception
            Justify = cPrintDocLine.enumJustify.eLeft
         End Try

         Try
            bDoubleWidth = CBool(arrData(4))
         Catch ex As Exception
            bDoubleWidth = False
         End Try

         Try
            bUnderLine = CBool(arrData(5))
         Catch ex As Exception
            bUnderLine = False
         End Try

         Try
            bDoubleHeight = CBool(arrData(6))
         Catch ex As Exception
            bDoubleHeight = False
         End Try

         Try
            bRed = CBool(arrData(7))
         Catch ex As Exception
            bRed = False
         End Try

         Try
            bForceRollLabel = CBool(arrData(8))
         Catch ex As Exception
            bForceRollLabel = False
         End Try

         Try
            bInverted = CBool(arrData(9))
         Catch ex As Exception
            bInverted = False
         End Try

      End Sub

   End Class 'cPrinterCol


   '
   Public Function FormatCol(ByVal iColNo As Integer, _
                              ByVal objPrinterRec As EposDatabase.cPrintersRec, _
                              ByVal objPrinterConfig As cPrinterConfig, _
                              ByVal szColText As String, _
                              ByVal iColWidth As Integer, _
                              ByVal eJustify As cPrintDocLine.enumJustify, _
                              ByVal bDblWidth As Boolean, _
                              ByVal bDblHeight As Boolean, _
                              ByVal bBold As Boolean, _
                              ByVal bUnderLine As Boolean, _
                              ByVal bRed As Boolean, _
                              ByVal bWantSpecialPrinterChars As Boolean, _
                              ByRef bWasRed As Boolean, _
                              ByVal iLineNo As Integer, _
                              ByRef iyPos As Integer, _
                              ByRef iCharHeight As Integer, _
                              ByVal bInverted As Boolean) As String
      ' Format the passed params up into the string for this col
      Dim iLen As Integer
      ' Returns one column ready to append to a printer line. The text is padded or cut to
      ' iColWidth, except on ZPL, where a field block justifies it. Pound and euro signs are
      ' swapped for the printer's own characters. When bWantSpecialPrinterChars is set, the text
      ' is wrapped in start and end codes for red, inverse, bold, double height, double width and
      ' underline. Otherwise only the padded text is returned.
      Dim iTempLen As Integer
      Dim szRet As String
      Dim bIsCitizenSocket As Boolean
      Dim eCodepage As cPrinterConfig.ePrintType
      Dim bAddBackCharAttributes As Boolean
      '
      iLen = iColWidth
      szRet = String.Empty
      bIsCitizenSocket = False
      ' ESC/POS is the default when no printer config is given; iCharWidth then stays 0.
      eCodepage = cPrinterConfig.ePrintType.eEscPOS
      bAddBackCharAttributes = False
      '
      If objPrinterRec IsNot Nothing Then
         ' The eWebSocket comms type selects the escape-token command set further down, in place
         ' of the code page's own commands.
         If objPrinterRec.m_eCommsType = EposDatabase.cPrinters.eNumCommsType.eWebSocket Then
            bIsCitizenSocket = True
         End If
      End If
      '
      Dim iCharWidth As Integer = 0

      If objPrinterConfig IsNot Nothing Then
         eCodepage = objPrinterConfig.PrintType
         iCharWidth = objPrinterConfig.CharWidth
      End If

      ' For ZPL, each character cell is taken as CharWidth - 6 dots, and fields start 40 dots from
      ' the left edge.
      Dim dMargin As Integer = 40 ' Default left margin
      Dim dCharWidthmm As Double = iCharWidth - 6


      '
      ' ZPL justification
      ' Centre and Right use the left starting point, but a spanned field to support justification
      ' This version assumes need to be central or right - 
      ' i.e. starts at left side and fields fill the line - or all in one big mid field.
      ' Will break if try and mix them on one line!
      ' However will support any Left fields followed by a last centre or right field
      '
      Dim iZPLStartPos As Integer = dMargin
      Dim iyElementPosition As Integer = iyPos

      If eCodepage = cPrinterConfig.ePrintType.eZPL Then
         Dim iThisColOffset As Integer = 0
         If objPrinterConfig IsNot Nothing Then
            ' Find this cols offset from start of line
            If iColNo > 1 Then
               ' The offset is the sum of the widths, in characters, of all earlier columns of
               ' this line type. Example: CharWidth 16 gives 10 dots per character, so column 3
               ' after widths 10 and 12 starts at 40 + 22 * 10 = 260.
               For t As Integer = 1 To iColNo - 1
                  iThisColOffset += objPrinterConfig.ColWidth(m_LineType, t)
               Next
            End If
            iZPLStartPos = CInt(dMargin + (iThisColOffset * dCharWidthmm))
         End If
      End If
      '
      If szColText Is Nothing Then
         szColText = String.Empty
      Else
         If szColText.Length > 0 Then
            ' Look out for the strings of "_" - we need to add a blank string so the underline appears
            ' under the check box
            Dim szCheckUnderBox As String = String.Empty
            ' A run of underscores as long as the text tests whether the text is nothing but
            ' underscores. If so, "_____" becomes five spaces with underline forced on, so the
            ' line comes from the attribute. It only shows when bWantSpecialPrinterChars adds the
            ' attribute codes.
            szCheckUnderBox = szCheckUnderBox.PadLeft(szColText.Length, "_"c)
            If szCheckUnderBox = szColText Then
               szColText = String.Empty
               szColText = szColText.PadLeft(szCheckUnderBox.Length)
               bUnderLine = True
            End If
         End If
      End If
      '
      If eCodepage <> cPrinterConfig.ePrintType.eZPL Then
         ' Wornt need to do this for a ZPL printer because of common address stuff above

         ' Pad it accordingly
         Select Case eJustify
            ' Text passes through with no padding and no truncation.
            Case cPrintDocLine.enumJustify.eNone
               ' Perhaps for lines being used for formatting
            Case cPrintDocLine.enumJustify.eLeft
               ' A double-width character takes two cells, so with printer codes on, the usable
               ' count is halved: width 20 allows 10 characters. CInt rounds half to even, so
               ' width 21 also gives 10.
               If bWantSpecialPrinterChars Then
                  If bDblWidth Then
                     iLen = CInt(iColWidth / 2)
                  End If
               End If

               If szColText.Length < iLen Then
                  szColText = szColText.PadRight(iLen, " "c)
               End If

               ' Mid keeps the leftmost iLen characters.
               If szColText.Length > iLen Then
                  szColText = Mid(szColText, 1, iLen)
               End If


            Case cPrintDocLine.enumJustify.eRight

               If bWantSpecialPrinterChars Then

                  If bDblWidth Then
                     iLen = CInt(iColWidth / 2)
                  End If
               End If

               ' Right alignment pads on the left. Overlong text is still cut from its end, so the
               ' leftmost characters are kept, as with eLeft.
               If szColText.Length < iLen Then
                  szColText = szColText.PadLeft(iLen, " "c)
                  '
               End If
               '
               If szColText.Length > iLen Then
                  ' Too long !
                  szColText = Mid(szColText, 1, iLen)
               End If
               '
               If bDblWidth Then
                  '
                  ' If printer prints in dbl but Double Width is not selected, then need to pad out with leading spaces to
                  ' get the text up to the right hand margin.
                  ' Woudl be better to use the full width of the printer format line and work out when we get to double width so
                  ' we can run to the full size existing printer font without dbl width
                  '
                  iTempLen = szColText.Length * 2 'NB : ASSUMPTION WE WONT BOTHER WITH *4 FONTS!

                  If (iColWidth - iTempLen) > 0 Then

                  End If
               End If

            Case cPrintDocLine.enumJustify.eCentre
               ' Need to centre it
               Dim iNoOfLeadingSpaces As Integer
               Dim iVal As Integer
               '
               iVal = iColWidth

               If bWantSpecialPrinterChars Then
                  If bDblWidth Then
                     ' The halving here also rounds half to even when the Double is stored into
                     ' the Integer.
                     iVal = iColWidth / 2
                  End If
               End If

               ' The leading gap is half the spare room, rounded half to even. Example: width 10
               ' with "ABC" gives (10 - 3) / 2 = 3.5, which rounds to 4; padding the right to 10
               ' then yields four spaces, ABC, three spaces. Text longer than the width gives a
               ' negative gap, so no leading spaces are added before the cut to width.
               iNoOfLeadingSpaces = ((iVal - szColText.Length) / 2)
               '

               Dim szTemp As String = String.Empty

               If iNoOfLeadingSpaces > 0 Then
                  szTemp = szTemp.PadLeft(iNoOfLeadingSpaces, " "c)
               End If

               szColText = szTemp + szColText
               szColText = szColText.PadRight(iVal, " "c)


               If szColText.Length > iVal Then
                  szColText = Mid(szColText, 1, iVal)
               End If

         End Select
      End If


      '
      ' CHARACTER MAPPING (AT TEXT LENGTH IS FINALISED)

      Dim bMapCharacters As Boolean = False

      ' Mapping runs after padding, so the widths above count each sign as one character whatever
      ' length its replacement has. The pound sign is replaced only when it is found. The euro
      ' branch runs whenever EuroChar is configured, so it always sets bMapCharacters.
      If bWantSpecialPrinterChars Then

         If objPrinterConfig IsNot Nothing Then

            ' Pound
            If objPrinterConfig.PoundChar.Length > 0 Then
               If szColText.IndexOf(cCurrency.gszGBPSign) > -1 Then
                  bMapCharacters = True
                  szColText = szColText.Replace(cCurrency.gszGBPSign, objPrinterConfig.PoundChar)
               End If

            End If

            If objPrinterConfig.EuroChar.Length > 0 Then
               bMapCharacters = True
               szColText = szColText.Replace(cCurrency.gszEuroSign, objPrinterConfig.EuroChar)
            End If

         End If
      End If


      '


      If bWantSpecialPrinterChars Then

         ' We have to convert the ordinary string into special printer chars,
         ' and we have to add special characters as required...

         ' The attribute string is built as a binary number, most significant bit first:
         ' bit7 = Underline
         ' bit5 = Double Width
         ' bit4 = Double Height
         ' bit3 = Bold
         '
         ' all other bits = spare
         '

         Dim szBinStart As String = String.Empty ' Can add the leading character required to tell the printer to generate
         Dim szBinEnd As String = String.Empty '  Can add the trailing chars required to turn them off
         Dim szBinChars As String = String.Empty ' String holding the fully translated char string that needs to be passed to the print routine

         Dim lBinChars As Long = 0


         ' Bits 0 to 2 are spare zeros. Each step prepends, so the finished 8-character string has
         ' bit 7 first: position 1 is underline, 3 double width, 4 double height and 5 bold, which
         ' the Case r numbers below rely on. Example: bold with underline gives "10001000", i.e.
         ' 136.
         szBinStart = "0" + szBinStart

         szBinStart = "0" + szBinStart

         szBinStart = "0" + szBinStart

         ' Bit 3
         If bBold Then
            szBinStart = "1" + szBinStart
         Else
            szBinStart = "0" + szBinStart
         End If


         ' Bit 4
         If bDblHeight Then
            szBinStart = "1" + szBinStart
         Else
            szBinStart = "0" + szBinStart
         End If

         ' Bit 5
         If bDblWidth Then
            szBinStart = "1" + szBinStart
         Else
            szBinStart = "0" + szBinStart
         End If


         ' Bit 6
         szBinStart = "0" + szBinStart

         ' Bit 7
         If bUnderLine Then
            szBinStart = "1" + szBinStart
         Else
            szBinStart = "0" + szBinStart
         End If

         ' The escape-token and Star paths only test this value against zero and read szBinStart
         ' itself. The default path sends it as the ESC ! print-mode byte, whose bit layout
         ' matches the one built above.
         lBinChars = Bin2Dec(szBinStart)
         '
         If bWasRed AndAlso Not bRed Then
            If bIsCitizenSocket Then
               szRet = szRet & Chr(27) & "|N"
            Else
               Select Case eCodepage

                  Case cPrinterConfig.ePrintType.eZPL

                  Case cPrinterConfig.ePrintType.eStar
                     ' Star
                     szRet = szRet & Chr(27) & "5"

                  Case Else
                     szRet = szRet & Chr(27) & "r" & Chr(0)

               End Select
            End If
            bWasRed = False
         End If

         ' Red is switched on only on a change from not red to red, using the matching on codes.
         ' bWasRed is then set so the next column sends nothing while it stays red.
         If bRed AndAlso Not bWasRed Then
            If bIsCitizenSocket Then
               szRet = szRet & Chr(27) & "|rC"
            Else
               Select Case eCodepage

                  Case cPrinterConfig.ePrintType.eZPL

                  Case cPrinterConfig.ePrintType.eStar
                     ' Star
                     szRet = szRet & Chr(27) & "4"

                  Case Else
                     szRet = szRet & Chr(27) & "r" & Chr(1)

               End Select
            End If
            bWasRed = True
         End If
         '
         'Any further ZPL formatting we'll need before we get onto character level start here
         '
         ' Need to start ZPL field before we add special characters - the special needs to go after this
         '
         If bInverted Then
            ' Star and the escape-token path get no inverse code but still set
            ' bAddBackCharAttributes. The same test at the end then skips the restore code for
            ' them.
            If bIsCitizenSocket = False AndAlso eCodepage <> cPrinterConfig.ePrintType.eStar Then
               Select Case eCodepage

                  Case cPrinterConfig.ePrintType.eZPL

                     ' ^GB with a border as thick as its height draws a filled box, and ^LRY
                     ' reverses the following fields so the text prints light on the box. The box
                     ' starts 4 dots above the text and is iCharHeight + 4 tall. The default path
                     ' sends GS B 1 instead.
                     Dim iRectWidth As Integer = CInt(iColWidth * dCharWidthmm)
                     Dim iLineWidth As Integer = iCharWidth
                     If bDblWidth Then
                        iLineWidth = iCharWidth * 2
                     End If

                     ' Put rectangle in slightly above text start, that should keep it behind the text
                     Dim iVShift As Integer = -4
                     Dim iBarHeight As Integer = iCharHeight - iVShift
                     Dim iLineY As Integer = iyElementPosition + iVShift

                     szRet += "^FO" + CStr(iZPLStartPos) + "," + CStr(iLineY)
                     szRet += "^LRY"

                     szRet += "^GB" + CStr(iRectWidth) + "," + CStr(iBarHeight) + "," + CStr(iBarHeight) + "^FS"


                  Case Else
                     szRet += Chr(29) & "B" & Chr(1)
               End Select
            End If
            bAddBackCharAttributes = True
         End If
         '
         If eCodepage = cPrinterConfig.ePrintType.eZPL Then
            ' Start a ZPL field
            Dim iFieldWidth As Integer = CInt(iColWidth * dCharWidthmm)
            szRet += "^FO" + CStr(iZPLStartPos) + "," + CStr(iyElementPosition)
            Dim iYFact As Integer = iCharWidth
            If bDblWidth Then
               iYFact = iCharWidth * 2
            End If
            szRet += "^A0N," + CStr(iCharHeight) + "," + CStr(iYFact)
            '
            Select Case eJustify

               Case cPrintDocLine.enumJustify.eCentre
                  szRet += "^FB" + CStr(iFieldWidth) + ",1,0,C"

               Case cPrintDocLine.enumJustify.eLeft
                  szRet += "^FB" + CStr(iFieldWidth) + ",1,0,L"

               Case cPrintDocLine.enumJustify.eRight
                  szRet += "^FB" + CStr(iFieldWidth) + ",1,0,R"

            End Select
            '
            If bMapCharacters Then
               ' ^FH lets the field data carry hex-escaped characters; it is added only when a
               ' pound or euro mapping was applied.
               szRet += "^FH"
            End If

            szRet += "^FD"
         End If


         ' Add it together
         If lBinChars > 0 Then

            ' Walks the bit string and emits one token per set attribute, in the order underline,
            ' double width, double height, bold. A single ESC |N after the text clears them all.
            If bIsCitizenSocket Then
               For r As Integer = 1 To szBinStart.Length
                  Dim oChar As Char = CChar(Mid(szBinStart, r, 1))
                  If oChar = "1" Then
                     Select Case r
                        Case 5 ' bBold
                           szRet = szRet & Chr(27) & "|bC"

                        Case 4 ' bDblHeight
                           szRet = szRet & Chr(27) & "|3C"

                        Case 3 ' bDblWidth
                           szRet = szRet & Chr(27) & "|2C"

                        Case 1 ' bUnderline
                           szRet = szRet & Chr(27) & "|uC"
                     End Select

                  End If
               Next

            Else
               ' Star turns each attribute on separately with ESC E, ESC h 1, ESC W 1 and ESC - 1,
               ' and the end section turns each off again. Other non-ZPL code pages set everything
               ' at once with the ESC ! byte.
               Select Case eCodepage

                  Case cPrinterConfig.ePrintType.eZPL
                     ' Nothing required above, field and special characters dealt with ealier

                  Case cPrinterConfig.ePrintType.eStar
                     ' Star
                     For r As Integer = 1 To szBinStart.Length
                        Dim oChar As Char = CChar(Mid(szBinStart, r, 1))
                        If oChar = "1" Then
                           Select Case r
                              Case 5 ' bBold
                                 szRet = szRet & Chr(27) & "E"

                              Case 4 ' bDblHeight
                                 szRet = szRet & Chr(27) & "h" & Chr(1)

                              Case 3 ' bDblWidth
                                 szRet = szRet & Chr(27) & "W" & Chr(1)

                              Case 1 ' bUnderline
                                 szRet = szRet & Chr(27) & "-" & Chr(1)
                           End Select

                        End If
                     Next

                  Case Else
                     ' The raw mode byte goes straight after ESC !, e.g. Chr(136) for bold with
                     ' underline.
                     szRet = szRet & Chr(27) & "!" & Chr(CInt(lBinChars))

               End Select
            End If
         End If

         ' Now add the text
         szRet += szColText

         ' The ZPL field closes straight after its text, before any end codes.
         If eCodepage = cPrinterConfig.ePrintType.eZPL Then
            ' End of field
            szRet += "^FS"
         End If

         ' Now add ending string
         If lBinChars > 0 Then

            ' End codes are needed only when an attribute was set; an lBinChars of 0 leaves
            ' nothing to undo.
            If bIsCitizenSocket Then
               szRet = szRet & Chr(27) & "|N"

            Else
               Select Case eCodepage

                  Case cPrinterConfig.ePrintType.eZPL
                     '

                  Case cPrinterConfig.ePrintType.eStar
                     ' Star
                     For r As Integer = 1 To szBinStart.Length
                        Dim oChar As Char = CChar(Mid(szBinStart, r, 1))
                        If oChar = "1" Then
                           Select Case r
                              Case 5 ' bBold
                                 szRet = szRet & Chr(27) & "F"

                              Case 4 ' bDblHeight
                                 szRet = szRet & Chr(27) & "h" & Chr(0)

                              Case 3 ' bDblWidth
                                 szRet = szRet & Chr(27) & "W" & Chr(0)

                              Case 1 ' bUnderline
                                 szRet = szRet & Chr(27) & "-" & Chr(0)

                           End Select

                        End If
                     Next

                  Case Else
                     ' ESC ! 0 resets every print-mode attribute in one step.
                     szRet = szRet & Chr(27) & "!" & Chr(0)

               End Select

            End If
         End If
         '
         If bWasRed Then

         End If

         ' Ends inverse printing after an inverted column: ^LRN stops ZPL field reversal, and GS B
         ' 0 ends reverse mode on the other non-Star code pages.
         If bAddBackCharAttributes Then
            If bIsCitizenSocket = False AndAlso eCodepage <> cPrinterConfig.ePrintType.eStar Then
               If eCodepage = cPrinterConfig.ePrintType.eZPL Then
                  szRet += "^LRN"
               Else
                  szRet += Chr(29) & "B" & Chr(0)
               End If
            End If
            bAddBackCharAttributes = False
         End If
         '
      Else
         ' Just return the plain string
         szRet = szRet + szColText
         '
      End If
      '
      Return szRet
      '
   End Function


   ''' <summary>
   ''' Builds one line of plain journal text, using the journal printer config's column widths and
   ''' MaxWidth, and advances iLineNo by one for the caller. Dash line types repeat each column's
   ''' first character across the column. Barcode, image, QR and PLU label lines contribute no text.
   ''' Every other type pads each column by its justification and cuts it to its width.
   ''' </summary>
   Public Function JournalLine(ByRef iLineNo As Integer) As String
      Dim szFontName As String = EposDatabase.cGlobalOptions.GetOption.m_ReportFontName
      Dim objPrintDoc As New cPrintDocument
      Dim iCol As Integer
      Dim szText As String
      Dim objConfig As cPrinterConfig
      Dim iWidth As Integer
      Dim szLine As String = String.Empty
      Dim iyPos As Integer = 0
      '
      objConfig = objPrintDoc.FindConfig(EposDatabase.cPrinters.eNumPrinterModels.eJournal, Nothing)
      ' The character height and iyPos are passed on to FormatCol, which uses them only for ZPL
      ' fields.
      Dim iCharHeight As Integer = CharHeight(objConfig)
      '
      Select Case m_LineType
         Case cPrintDocLine.eLineType.eFullDashesLine
            For iCol = 0 To m_Colls.Length - 1
               Dim szChar As String = String.Empty
               Dim szDashes As String = String.Empty
               Try
                  szText = m_Colls(iCol).szText
               Catch ex As Exception
                  szText = String.Empty
               End Try
               iWidth = objConfig.ColWidth(m_LineType, iCol + 1)
               If szText.Length > 0 Then
                  szChar = Mid(szText, 1, 1)
                  ' PadLeft with the first character fills the column: text "-" with width 12
                  ' becomes twelve dashes. Empty text leaves szDashes empty, and FormatCol then
                  ' pads it with spaces unless the column is eNone.
                  szDashes = szText.PadLeft(iWidth, CChar(szChar))
               End If
               ' bWantSpecialPrinterChars is False, so FormatCol returns only the padded text. The
               ' Nothing printer record also means the escape-token path is never chosen.
               szLine = szLine + FormatCol(iCol + 1, Nothing, objConfig, szDashes, iWidth, m_Colls(iCol).Justify, m_Colls(iCol).bDoubleWidth, m_Colls(iCol).bDoubleHeight, m_Colls(iCol).bBold, m_Colls(iCol).bUnderLine, m_Colls(iCol).bRed, False, False, iLineNo, iyPos, iCharHeight, m_Colls(iCol).bInverted)
            Next

         ' Handled like full dash lines. Only the line type passed to ColWidth differs, so the
         ' widths come from that type's layout.
         Case cPrintDocLine.eLineType.ePartDashesLine
            For iCol = 0 To m_Colls.Length - 1
               Dim szChar As String = String.Empty
               Dim szDashes As String = String.Empty
               Try
                  szText = m_Colls(iCol).szText
               Catch ex As Exception
                  szText = String.Empty
               End Try
               iWidth = objConfig.ColWidth(m_LineType, iCol + 1)
               If szText.Length > 0 Then
                  szChar = Mid(szText, 1, 1)
                  szDashes = szText.PadLeft(iWidth, CChar(szChar))
               End If
               szLine = szLine + FormatCol(iCol + 1, Nothing, objConfig, szDashes, iWidth, m_Colls(iCol).Justify, m_Colls(iCol).bDoubleWidth, m_Colls(iCol).bDoubleHeight, m_Colls(iCol).bBold, m_Colls(iCol).bUnderLine, m_Colls(iCol).bRed, False, False, iLineNo, iyPos, iCharHeight, m_Colls(iCol).bInverted)
            Next

         Case cPrintDocLine.eLineType.eBarCodeLine, cPrintDocLine.eLineType.eImage, cPrintDocLine.eLineType.eQRCode, cPrintDocLine.eLineType.ePluLabelBarcodeLine
            ' Nothing to show on the journal

         Case Else
            If m_Colls IsNot Nothing Then
               For iCol = 0 To m_Colls.Length - 1
                  iWidth = objConfig.ColWidth(m_LineType, iCol + 1)
                  szText = m_Colls(iCol).szText
                  Dim bBold As Boolean = m_Colls(iCol).bBold
                  If szText Is Nothing Then
                     szText = String.Empty
                  End If
                  '
                  Select Case m_Colls(iCol).Justify
                     Case cPrintDocLine.enumJustify.eRight
                        szText = szText.PadLeft(iWidth)

                     Case cPrintDocLine.enumJustify.eCentre
                        ' Example: width 10 with "ABC" leaves 7 spare; CInt(3.5) rounds to 4,
                        ' PadLeft to 7 gives four spaces then ABC, and PadRight to 10 adds three
                        ' more.
                        Dim iPad As Integer = iWidth - szText.Length
                        iPad = CInt(iPad / 2)
                        iPad = iPad + szText.Length
                        szText = szText.PadLeft(iPad)
                        iPad = iWidth
                        szText = szText.PadRight(iPad)

                     Case Else
                        szText = szText.PadRight(iWidth)
                  End Select
                  '
                  If szText.Length > iWidth Then
                     szText = Mid(szText, 1, iWidth)
                  End If
                  szLine += szText
               Next
            End If
      End Select
      '
      If szLine.Length > objConfig.MaxWidth Then
         szLine = Mid(szLine, 1, objConfig.MaxWidth)
      End If
      szLine = szLine.PadLeft(objConfig.MaxWidth)
      Dim iLen As Integer = szLine.Length
      Dim iMaxWidth As Integer = objConfig.MaxWidth
      '
      iLineNo += 1
      Return szLine
   End Function


   ''' <summary>
   ''' Sets up the ReportView's columns for this line and adds it as one or more text rows. Barcode,
   ''' image, QR and PLU label lines add nothing. With m_bWrapText, SplitLine's first piece goes in
   ''' the column and any further pieces become single-column rows after the main row. An
   ''' eKPItemLine with a non-zero m_dPluWeight gets one more row holding the weight.
   ''' </summary>
   Public Sub PreviewLine(ByVal objReportView As CustomControl.ReportView, _
                          ByVal objConfig As cPrinterConfig, _
                          ByVal iFontSize As Integer, _
                          ByVal iSingleCharWidth As Single, _
                          ByVal szWeightString As String)

      If m_Colls IsNot Nothing AndAlso m_Colls.Length > 0 Then
         Dim iCol As Integer
         Dim szText As String = String.Empty
         Dim arrCols(m_Colls.Length - 1) As String
         Dim eAlign As StringAlignment
         Dim szFontName As String = EposDatabase.cGlobalOptions.GetOption.m_ReportFontName
         Dim sWidth As Single
         '
         Select Case m_LineType
            Case cPrintDocLine.eLineType.eBarCodeLine, cPrintDocLine.eLineType.eImage, cPrintDocLine.eLineType.eQRCode, cPrintDocLine.eLineType.ePluLabelBarcodeLine
               ' No text preview for these lines
               Exit Sub
         End Select
         '
         Dim eStyle As FontStyle = FontStyle.Regular
         Dim iPos As Integer
         Dim objCol As cPrinterCol
         Dim szChar As String = String.Empty
         Dim arrExtraLines As New ArrayList
         '
         If m_Colls IsNot Nothing Then
            objReportView.ClearCols()
            For iCol = 0 To m_Colls.Length - 1
               objCol = m_Colls(iCol)
               If objCol IsNot Nothing Then
                  szText = objCol.szText
                  Dim objViewCol As CustomControl.ReportViewCol
                  '
                  Select Case m_LineType
                     Case cPrintDocLine.eLineType.eFullDashesLine
                        ' Fills the column with its first character, as JournalLine does. When
                        ' m_bWrapText is set, SplitLine is given the column object rather than
                        ' this filled text.
                        sWidth = objConfig.ColWidth(m_LineType, iCol + 1)
                        If szText.Length > 0 Then
                           szChar = Mid(szText, 1, 1)
                           szText = szText.PadLeft(CInt(sWidth), CChar(szChar))
                        End If

                     Case cPrintDocLine.eLineType.ePartDashesLine
                        sWidth = objConfig.ColWidth(m_LineType, iCol + 1)
                        If szText.Length > 0 Then
                           szChar = Mid(szText, 1, 1)
                           szText = szText.PadLeft(CInt(sWidth), CChar(szChar))
                        End If
                  End Select
                  '
                  If objCol.bBold Then
                     eStyle = FontStyle.Bold
                  End If
                  If szText Is Nothing Then
                     szText = String.Empty
                  End If
                  '
                  Select Case objCol.Justify
                     Case cPrintDocLine.enumJustify.eRight
                        eAlign = StringAlignment.Far
                     Case cPrintDocLine.enumJustify.eCentre
                        eAlign = StringAlignment.Center
                     Case Else
                        eAlign = StringAlignment.Near
                  End Select
                  '
                  If iCol = 0 Then
                     ' Column 1 is given position 0 and every later column -1, passed as the
                     ' ReportViewCol position.
                     iPos = 0
                  Else
                     iPos = -1
                  End If
                  '
                  sWidth = objConfig.ColWidth(m_LineType, iCol + 1)
                  ' The character count is scaled to display units: 12 characters at an
                  ' iSingleCharWidth of 7.5 give 90.
                  sWidth *= iSingleCharWidth
                  objViewCol = New CustomControl.ReportViewCol(iPos, sWidth, eAlign, iFontSize, szFontName)
                  If objCol.bRed Then
                     objViewCol.FontColour = Color.Red
                  End If
                  objReportView.ColInfo(iCol + 1, objViewCol)
                  objReportView.GetCharWidth(szText, iFontSize, FontStyle.Regular)
                  '
                  If m_bWrapText Then
                     ' Wrapping splits by the column's width in characters before scaling.
                     Dim arrSplit As ArrayList = SplitLine(objCol, objConfig.ColWidth(m_LineType, iCol + 1))
                     If arrSplit IsNot Nothing AndAlso arrSplit.Count > 0 Then
                        arrCols(iCol) = CStr(arrSplit(0))
                        If arrSplit.Count > 1 Then
                           For iLine As Integer = 1 To arrSplit.Count - 1
                              arrExtraLines.Add(arrSplit(iLine))
                           Next
                        End If
                     End If
                  Else
                     Try
                        arrCols(iCol) = szText
                     Catch ex As Exception
                     End Try
                  End If
               End If
            Next
            '
            objReportView.AddLine(arrCols, String.Empty, iFontSize, eStyle, CustomControl.ReportViewLine.enumPrinterLineTypes.eText)
            '
            If arrExtraLines.Count > 0 Then
               For Each szExtra As String In arrExtraLines
                  Dim arrLine(0) As String
                  arrLine(0) = szExtra
                  objReportView.AddLine(arrLine, String.Empty, iFontSize, eStyle, CustomControl.ReportViewLine.enumPrinterLineTypes.eText)
               Next
               arrExtraLines.Clear()
            End If
            '
            If m_LineType = cPrintDocLine.eLineType.eKPItemLine AndAlso m_dPluWeight <> 0 Then
               ' Reuses arrCols with every entry blanked, so only the PluWeightString text shows,
               ' in the second column. Lines with a single column get no weight row.
               For iClear As Integer = 0 To arrCols.Length - 1
                  arrCols(iClear) = String.Empty
               Next
               If arrCols.Length > 1 Then
                  arrCols(1) = PluWeightString(m_dPluWeight, szWeightString)
                  objReportView.AddLine(arrCols, String.Empty, iFontSize, eStyle, CustomControl.ReportViewLine.enumPrinterLineTypes.eText)
               End If
            End If
         End If
      End If
   End Sub


   ''' <summary>
   ''' Takes a zero-based index into m_Colls and returns Nothing when the line has no columns. An
   ''' index outside the array raises IndexOutOfRangeException.
   ''' </summary>
   Public Function ColInfo(ByVal iCol As Integer) As cPrinterCol
      Dim objCol As cPrinterCol
      If m_Colls IsNot Nothing Then
         objCol = m_Colls(iCol)
      Else
         objCol = Nothing
      End If
      Return objCol
   End Function


   ''' <summary>
   ''' Clears red on every column, so FormatCol then treats each of them as not red.
   ''' </summary>
   Public Sub RemoveRed()
      If m_Colls IsNot Nothing Then
         For Each objCol As cPrinterCol In m_Colls
            objCol.bRed = False
         Next
      End If
   End Sub


   ''' <summary>
   ''' Returns the line's own array rather than a copy, so changing its elements changes this line.
   ''' </summary>
   Public ReadOnly Property GetCols() As cPrinterCol()
      Get
         Dim arrCols() As cPrinterCol
         If m_Colls IsNot Nothing Then
            arrCols = m_Colls
         Else
            arrCols = Nothing
         End If
         Return arrCols
      End Get
   End Property


   ''' <summary>
   ''' Returns the column count, or 0 when the line has no columns.
   ''' </summary>
   Public ReadOnly Property Cols() As Integer
      Get
         Dim iCols As Integer
         If m_Colls IsNot Nothing Then
            iCols = m_Colls.Length
         Else
            iCols = 0
         End If
         Return iCols
      End Get
   End Property


   ' A class to allow returning of formatted lines from a cPrintDocLine - e.g. to put a KP item line in to print charge message in the right place
   <Serializable()> _
   Public Class cFormatLine

      ''' <summary>
      ''' Lines are kept in the order they were added. AddLine drops Nothing and empty strings, so
      ''' Lines counts only lines with text.
      ''' </summary>
      Private m_arrLines As ArrayList = New ArrayList

      Public Sub AddLine(ByVal szLine As String)
         If szLine IsNot Nothing Then
            If szLine.Length > 0 Then
               m_arrLines.Add(szLine)
            End If
         End If
      End Sub

      ''' <summary>
      ''' Returns the live list, so anything added through it skips AddLine's empty check.
      ''' </summary>
      Public ReadOnly Property GetLines() As ArrayList
         Get
            Return m_arrLines
         End Get
      End Property

      Public ReadOnly Property Lines() As Integer
         Get
            Return m_arrLines.Count
         End Get
      End Property

      ''' <summary>
      ''' GetLine is 1-based: x = 1 returns the first line, while 0 or anything above Lines raises
      ''' ArgumentOutOfRangeException.
      ''' </summary>
      Public Function GetLine(ByVal x As Integer) As String
         Return CStr(m_arrLines(x - 1))
      End Function

   End Class


   ''' <summary>
   ''' Marks a run of characters to be reversed in place. m_iStartPos and m_iLastArabicPos are
   ''' inclusive bounds and hold -1 until they are set.
   ''' </summary>
   Private Class cArabPos

      Public m_iStartPos As Integer
      Public m_iLastArabicPos As Integer
      Public m_szDetectString As String

      Public Sub New()
         m_iStartPos = -1
         m_iLastArabicPos = -1
         m_szDetectString = String.Empty
      End Sub

      ''' <summary>
      ''' Reverses chArray between the two bounds, inclusive, reading from a full copy so earlier
      ''' writes don't feed later reads. Example: bounds 2 and 4 turn "abcdef" into "abedcf". Both
      ''' bounds must be valid indices; if the start is past the end bound, the loop does nothing.
      ''' </summary>
      Public Sub SwapForce(ByRef chArray() As Char)
         ' Swap the bit of the array on the pass from m_iStartPos to m_iLastArabicPos

         Dim chArraySource(chArray.Length - 1) As Char
         Array.Copy(chArray, chArraySource, chArray.Length)

         Dim iSourceCh As Integer = m_iLastArabicPos
         For iChPos As Integer = m_iStartPos To m_iLastArabicPos
            chArray(iChPos) = chArraySource(iSourceCh)
            iSourceCh -= 1
         Next

      End Sub

   End Class


End Class
