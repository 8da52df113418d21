' Builds the printer output for single document lines. Small helpers reset the column array
' m_Colls and set the line type for closed-table and open-track report lines, and FormatLine turns
' a line into a first and a second output string held in a cFormatLine. On label printers, kitchen
' item lines are expanded into one or more labels. Each label is built from an optional header
' (KPLabelHeaderString), the item text, an optional barcode, an optional footer
' (KPLabelFooterString) and a roll-to-next-label sequence. Other printers, and several label line
' types, are formatted through FormatStdLines. Line ends are a line feed except on ZPL printers,
' where they are empty, and iLineNo and iYpos are passed ByRef through the formatters so the
' running line count and vertical position carry over from call to call.
Option Strict On

Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports EposDatabase
Imports EposWebComms

Partial Public Class cPrintDocLine


    ''' <summary>
    ''' A header line has one left-justified column holding szCol1, and szCol2 is ignored. A detail
    ''' line has two columns: szCol1 left-justified and szCol2 right-justified. Because ReDim runs
    ''' without Preserve, any columns already on this instance are discarded.
    ''' </summary>
    Public Sub AddClosedTablesLine(ByVal szCol1 As String, ByVal szCol2 As String, _
                                  ByVal bHeader As Boolean)
        If bHeader = True Then
            ReDim m_Colls(0)
            m_Colls(0) = New cPrinterCol(szCol1, True, enumJustify.eLeft, False, True, True, False, False, False)
            m_LineType = eLineType.eClosedTablesHeaderLine
        Else
            ReDim m_Colls(1)
            m_Colls(0) = New cPrinterCol(szCol1, False, enumJustify.eLeft, False, False, False, False, False, False)
            m_Colls(1) = New cPrinterCol(szCol2, False, enumJustify.eRight, False, False, False, False, False, False)
            m_LineType = eLineType.eClosedTablesDetailLine
        End If
        ' Both branches clear the template line type, so only m_LineType describes this line.
        m_eTemplateLineType = eTemplateLineType.eNone
    End Sub


    ''' <summary>
    ''' Three columns for the second open-track line: clerk and date left-justified, time
    ''' right-justified. Earlier columns on this instance are dropped by the ReDim.
    ''' </summary>
    Public Sub AddOpenTracksDetailLine2(ByVal szClerkDesc As String, _
                                              ByVal szDate As String, _
                                              ByVal szTime As String)

        ReDim m_Colls(2)
        m_Colls(0) = New cPrinterCol(szClerkDesc, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szDate, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(2) = New cPrinterCol(szTime, False, enumJustify.eRight, False, False, False, False, False, False)

        m_LineType = eLineType.eOpenTracksLine2
        m_eTemplateLineType = eTemplateLineType.eNone
    End Sub

    ''' <summary>
    ''' The third open-track line is a single left-justified column holding the track name.
    ''' </summary>
    Public Sub AddOpenTracksDetailLine3(ByVal szTrackName As String)

        ReDim m_Colls(0)
        m_Colls(0) = New cPrinterCol(szTrackName, False, enumJustify.eLeft, False, False, False, False, False, False)

        m_LineType = eLineType.eOpenTracksLine3
        m_eTemplateLineType = eTemplateLineType.eNone
    End Sub

    ''' <summary>
    ''' Bill and covers are both left-justified, each in its own column.
    ''' </summary>
    Public Sub AddOpenTracksDetailLine4(ByVal szBill As String, _
                                        ByVal szCovers As String)

        ReDim m_Colls(1)
        m_Colls(0) = New cPrinterCol(szBill, False, enumJustify.eLeft, False, False, False, False, False, False)
        m_Colls(1) = New cPrinterCol(szCovers, False, enumJustify.eLeft, False, False, False, False, False, False)

        m_LineType = eLineType.eOpenTracksLine4
        m_eTemplateLineType = eTemplateLineType.eNone
    End Sub

    ''' <summary>
    ''' Reads Num as binary digits, most significant first, adding 2 raised to the digit's power for
    ''' each "1"; any other character counts as 0. Example: "101" starts with lPos 2, so characters
    ''' 1, 2 and 3 add 4, 0 and 1, giving 5. An empty string gives 0 because the loop never runs.
    ''' </summary>
    Private Function Bin2Dec(ByVal Num As String) As Long
        Dim lDec As Long
        Dim lPos As Long = Len(Num) - 1
        Dim iLastPos As Integer = CInt(lPos)

        Do While lPos > -1
            ' iLastPos + 1 - lPos turns the current power back into a 1-based character index, so
            ' the leftmost character pairs with the highest power.
            lDec = CLng(IIf(Mid(Num, CInt(iLastPos + 1 - lPos), 1) = "1", lDec + 2 ^ lPos, lDec))
            lPos = lPos - 1
        Loop

        Return lDec
    End Function

    Private Function PluWeightString(ByVal dPluWeight As Double, ByVal szWeightString As String) As String
        Dim szResult As String = String.Empty

        If dPluWeight <> 0 Then
            szResult = "@" & Format(dPluWeight, "#0.000") & szWeightString
        End If

        Return szResult
    End Function

    ''' <summary>
    ''' Appends this line's formatted columns to szLine1. When the column at iDescIndex is wider
    ''' than its configured width, that column is split over several printed lines. Only the split
    ''' column carries on to the extra lines; the other columns print their text on the first line
    ''' and get empty text after that. Column widths are looked up 1-based through
    ''' ColWidth(m_LineType, iCol + 1).
    ''' </summary>
    Private Sub GetWrapText(ByVal objCodePage As cPrinters.cCodePageRec, ByVal iDescIndex As Integer, _
                            ByVal objPrinterRec As cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, _
                            ByVal bWantSpecialPrinterChars As Boolean, ByRef szLine1 As String, _
                            ByRef bWasRed As Boolean, ByRef iLineNo As Integer, ByRef iYpos As Integer)
        Dim iColWidth As Integer
        Dim iTextLen As Integer
        Dim szDesc As String = String.Empty
        Dim bWrap As Boolean = False
        Dim arrLines As New ArrayList
        ' One character height is the step added to iYpos for each extra printed line.
        Dim iHeight As Integer = CharHeight(objPrinterConfig)

        Dim szEndLine As String = String.Empty
        ' ZPL output gets no line-feed separator. When no configuration is given, the ESC/POS line
        ' feed is used.
        If objPrinterConfig IsNot Nothing Then
            If objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
                szEndLine = vbLf   'Standard for ESC/POS
            End If
        Else
            szEndLine = vbLf
        End If

        If m_Colls IsNot Nothing Then
            Dim szWrapLine As String
            Dim iLine As Integer
            Dim szText As String

            'Does the description column need wrapping?
            For iCol As Integer = 0 To m_Colls.Length - 1
                ' Double-width text takes two character cells per character, so its length is
                ' doubled before the width test. For example, 12 double-width characters count as
                ' 24 and wrap in a 20-wide column.
                If iDescIndex = iCol Then
                    szDesc = m_Colls(iCol).szText
                    If szDesc Is Nothing Then
                        szDesc = String.Empty
                    End If
                    iTextLen = szDesc.Length
                    If m_Colls(iCol).bDoubleWidth Then
                        iTextLen = iTextLen * 2
                    End If
                    ' From here ColWidth needs a configuration, and iDescIndex must index an
                    ' existing column because it is used directly below.
                    If iTextLen > objPrinterConfig.ColWidth(m_LineType, iCol + 1) Then
                        bWrap = True
                        Exit For
                    End If
                End If
            Next

            If bWrap Then
                ' Each piece returned by SplitLine for the column width becomes one printed line.
                arrLines = SplitLine(m_Colls(iDescIndex), objPrinterConfig.ColWidth(m_LineType, iDescIndex + 1))
            Else
                ' Without wrapping there is exactly one pass, which uses the description text
                ' unchanged.
                arrLines.Add(m_Colls(iDescIndex).szText)
            End If

            For iLine = 0 To arrLines.Count - 1
                szWrapLine = CStr(arrLines(iLine))

                ' Every column is formatted on every pass, so the column positions stay aligned on
                ' the continuation lines.
                For iCol As Integer = 0 To m_Colls.Length - 1
                    iColWidth = objPrinterConfig.ColWidth(m_LineType, iCol + 1)
                    szText = m_Colls(iCol).szText
                    If iCol = iDescIndex Then
                        szText = szWrapLine
                    ElseIf iLine > 0 Then
                        'Other columns only print on the first line
                        szText = String.Empty
                    End If

                    szLine1 = szLine1 & FormatCol(iCol + 1, objPrinterRec, objPrinterConfig, szText, iColWidth, m_Colls(iCol).Justify, _
                                                  m_Colls(iCol).bDoubleWidth, m_Colls(iCol).bDoubleHeight, m_Colls(iCol).bBold, _
                                                  m_Colls(iCol).bUnderLine, m_Colls(iCol).bRed, bWantSpecialPrinterChars, bWasRed, _
                                                  iLineNo, iYpos, iHeight, m_Colls(iCol).bInverted)
                Next

                ' The separator and the counters advance only between pieces, never after the last
                ' one, which leaves the final line end and its count to the caller. For example,
                ' three pieces add two separators and up to two to iLineNo.
                If iLine <> arrLines.Count - 1 Then
                    szLine1 = szLine1 & szEndLine
                    If szLine1 IsNot Nothing Then
                        If szLine1.Length > 0 Then
                            iLineNo = iLineNo + 1
                            iYpos = iYpos + iHeight
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the text printed above each kitchen label. Non-label printers get every non-blank
    ''' configured header line, formatted through FormatStdLines and followed by one line end. Label
    ''' printers that do not print a barcode get a single line with the order or bill reference on
    ''' the left and the track name or an "n of m" counter flush right. Label printers that print a
    ''' barcode get an empty header.
    ''' </summary>
    Public Shared Function KPLabelHeaderString(ByVal objCodePage As cPrinters.cCodePageRec, ByVal bWantSpecialPrinterChars As Boolean, _
                                          ByVal objPrinterRec As cPrintersRec, _
                                          ByVal objPrinterConfig As cPrinterConfig, _
                                          ByVal arrKPTicketHeaders As ArrayList, ByVal bPrintBillNo As Boolean, ByVal lBillNo As Long, ByVal lWebOrderNo As Long, ByVal szWebOrderDisplayNo As String, ByVal szWebOrderName As String, ByVal bPrintTrackName As Boolean, ByVal szWebOrderPhone As String, _
                                                ByVal szTrackName As String, ByVal eEndmarker As cPrintDocument.eFormatLineEndMarker, ByRef bWasRed As Boolean, ByVal iWebOrderNamePrintFlags As Integer, _
                                                ByRef iLineNo As Integer, ByVal iCurrentQty As Integer, ByVal iMaxQty As Integer, ByVal bPrintTicketCounterOnLabels As Boolean, _
                                                ByRef iYpos As Integer, ByRef iCharHeight As Integer) As String
        Dim szHeader As String = String.Empty

        ' Without a printer record the barcode flag stays False, so the text header line is built.
        Dim bPrintBarCodeOnLabel As Boolean = False
        If objPrinterRec IsNot Nothing Then
            bPrintBarCodeOnLabel = objPrinterRec.m_bPrintBarCodeOnLabel
        End If

        Dim szEndLine As String = String.Empty
        If objPrinterConfig IsNot Nothing Then
            If objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
                szEndLine = vbLf   'Standard for ESC/POS
            End If
        Else
            szEndLine = vbLf
        End If

        If objPrinterConfig.LabelPrinter = False Then

            If arrKPTicketHeaders IsNot Nothing Then
                If arrKPTicketHeaders.Count > 0 Then

                    For Each objLine As cPrintDocLine In arrKPTicketHeaders
                        If objLine.LineType <> eLineType.eBlankLine Then
                            Dim szLine1 As String = String.Empty
                            Dim szLine1b As String = String.Empty

                            ' Each header line is formatted into its own pair of strings, and both
                            ' strings are appended in order. Headers always use a copy count of 1,
                            ' no weight text and no price hiding.
                            objLine.FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szLine1, szLine1b, bWantSpecialPrinterChars, bWasRed, String.Empty, False, 1, eEndmarker, iLineNo, iYpos, iCharHeight)
                            If szLine1.Length > 0 Then
                                szHeader = szHeader & szLine1
                            End If
                            If szLine1b.Length > 0 Then
                                szHeader = szHeader & szLine1b
                            End If
                        End If
                    Next

                    ' One closing line end separates the header block from the item. It is added
                    ' only when the header list has entries.
                    szHeader = szHeader & szEndLine
                End If
            End If

        ElseIf bPrintBarCodeOnLabel = False Then

            Dim szBillLine As String = String.Empty
            Dim szRightText As String

            ' A web order number takes priority over the bill number. The display number is used
            ' as it is when present; otherwise the number is joined with the customer name, or
            ' with the translated "Order" label when there is no name, and the result is cut to
            ' MaxWidth. In that branch szWebOrderName must not be Nothing, because its Length is
            ' read.
            If bPrintBillNo Then
                If lWebOrderNo > 0 Then
                    If szWebOrderDisplayNo Is Nothing Then
                        szWebOrderDisplayNo = String.Empty
                    End If

                    Dim szOrder As String = String.Empty
                    If szWebOrderDisplayNo.Length > 0 Then
                        szOrder = szWebOrderDisplayNo
                        If szOrder.Length > objPrinterConfig.MaxWidth Then
                            szOrder = Mid(szOrder, 1, objPrinterConfig.MaxWidth)
                        End If
                    Else
                        If szWebOrderName.Length = 0 Then
                            szOrder = cUsrTxt.Txt("Order") & ":" & CStr(lWebOrderNo)
                        Else
                            szOrder = CStr(lWebOrderNo) & " " & szWebOrderName
                        End If
                        If szOrder.Length > objPrinterConfig.MaxWidth Then
                            szOrder = Mid(szOrder, 1, objPrinterConfig.MaxWidth)
                        End If
                    End If
                    szBillLine = szBillLine & szOrder
                ElseIf lBillNo > 0 Then
                    szBillLine = szBillLine & cUsrTxt.Txt("Bill") & ":" & CStr(lBillNo)
                End If
            End If

            ' Trimming leaves an empty string when no reference was chosen, so the right-hand text
            ' can still be placed on its own.
            szBillLine = Trim(szBillLine)

            'Right hand side of the line: track name, else the ticket counter
            szRightText = String.Empty
            ' The track name is shown only when it differs from the web order name, so the same
            ' text is not printed twice on one line.
            If bPrintTrackName Then
                If szTrackName.Length > 0 Then
                    If szWebOrderName <> szTrackName Then
                        szRightText = szTrackName
                    End If
                End If
            End If

            If szRightText.Length = 0 Then
                ' iCurrentQty counts from 0, and FormatLine passes its label counter here, so with
                ' no labels printed yet and three expected the text reads "1 of 3".
                If bPrintTicketCounterOnLabels Then
                    If iMaxQty >= 1 Then
                        szRightText = CStr(iCurrentQty + 1) & " of " & CStr(iMaxQty)
                    End If
                End If
            End If

            If szRightText.Length > 0 Then
                ' The right-hand text is added only when it fits beside the reference; otherwise
                ' the line keeps just the reference. Example: MaxWidth 20, a 7-character reference
                ' and "2 of 3" (6 characters) give 13 >= 6. The line is padded to 20, cut back to
                ' 14, and the counter is appended, so it ends flush right at 20 characters.
                If objPrinterConfig.MaxWidth - szBillLine.Length >= szRightText.Length Then
                    If szBillLine.Length < objPrinterConfig.MaxWidth Then
                        szBillLine = szBillLine.PadRight(objPrinterConfig.MaxWidth, " "c)
                    Else
                        szBillLine = Mid(szBillLine, 1, objPrinterConfig.MaxWidth)
                    End If

                    Dim iRightPos As Integer = szBillLine.Length - szRightText.Length
                    If iRightPos >= 0 Then
                        szBillLine = Mid(szBillLine, 1, iRightPos)
                    End If
                    szBillLine = szBillLine & szRightText
                End If
            End If

            If szBillLine.Length > 0 Then
                ' The header line ends with a carriage return plus the printer's line end, so on
                ' ZPL it ends with the carriage return alone.
                szHeader = szHeader & szBillLine & vbCr & szEndLine
            End If

        End If

        Return szHeader
    End Function

    ''' <summary>
    ''' Footer counterpart of the header. Only non-label printers get output: a leading line end,
    ''' then every configured footer line formatted through FormatStdLines, with blank lines
    ''' included (unlike the header). Label printers, and an empty or missing footer list, give an
    ''' empty string.
    ''' </summary>
    Public Shared Function KPLabelFooterString(ByVal objCodePage As cPrinters.cCodePageRec, ByVal bWantSpecialPrinterChars As Boolean, _
                                          ByVal objPrinterRec As cPrintersRec, _
                                          ByVal objPrinterConfig As cPrinterConfig, _
                                          ByVal arrKPTicketFooters As ArrayList, ByVal bPrintBillNo As Boolean, ByVal lBillNo As Long, ByVal lWebOrderNo As Long, szWebOrderDisplayNo As String, szWebOrderName As String, ByVal bPrintTrackName As Boolean, szWebOrderPhone As String, _
                                                ByVal szTrackName As String, ByVal eEndmarker As cPrintDocument.eFormatLineEndMarker, ByRef bWasRed As Boolean, ByVal iWebOrderNamePrintFlags As Integer, _
                                                ByRef iLineNo As Integer, ByRef iYpos As Integer, ByRef iCharHeight As Integer) As String
        Dim szHeader As String = String.Empty


        Dim szEndLine As String
        If objPrinterConfig IsNot Nothing Then
            If objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
                szEndLine = vbLf   'Standard for ESC/POS
            Else
                szEndLine = String.Empty  'Standard for ZPL
            End If
        Else
            szEndLine = vbLf    'Note was chr(10)
        End If

        If objPrinterConfig.LabelPrinter = False Then


            If arrKPTicketFooters IsNot Nothing Then
                If arrKPTicketFooters.Count > 0 Then
                    szHeader = szHeader & szEndLine

                    ' The loop index is 1-based and is shifted by one to read the 0-based list.
                    For iFooterLine As Integer = 1 To arrKPTicketFooters.Count
                        Dim objLine As cPrintDocLine = DirectCast(arrKPTicketFooters(iFooterLine - 1), cPrintDocLine)

                        Dim szLine1 As String = String.Empty
                        Dim szLine1b As String = String.Empty

                        objLine.FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szLine1, szLine1b, bWantSpecialPrinterChars, bWasRed, String.Empty, False, 1, eEndmarker, iLineNo, iYpos, iCharHeight)
                        If szLine1.Length > 0 Then
                            szHeader = szHeader & szLine1
                        End If
                        If szLine1b.Length > 0 Then
                            'Cantidad grande KP
                            szHeader = szHeader & szLine1b
                        End If


                    Next



                End If
            End If

        End If

        Return szHeader
    End Function


    ''' <summary>
    ''' Converts each configured roll byte into one character through Chr, keeping their order.
    ''' Without a configuration, or with no bytes configured, the result is empty and nothing is
    ''' sent.
    ''' </summary>
    Public Function RollToNextLabelString(ByVal objPrinterRec As cPrintersRec, ByVal objPrinterConfig As cPrinterConfig) As String
        Dim szLine1 As String = String.Empty

        If objPrinterConfig IsNot Nothing Then

            ' Send the configured command bytes that roll the printer on to the next label
            If objPrinterConfig.RollNextLabelBytes IsNot Nothing Then
                If objPrinterConfig.RollNextLabelBytes.Length > 0 Then
                    For Each b As Byte In objPrinterConfig.RollNextLabelBytes
                        szLine1 = szLine1 & Chr(b)
                    Next
                End If
            End If
        End If

        Return szLine1
    End Function

    ''' <summary>
    ''' Formats this line and returns it as a cFormatLine holding a first and a second string. On a
    ''' label printer the line type decides the output: kitchen item lines build whole labels, test
    ''' lines print one styled column with an optional roll or cut, PLU, roll and image lines go
    ''' through FormatStdLines, and the other listed types produce nothing. Other printers send
    ''' every line type through FormatStdLines. At the end, iLineNo and iYpos advance once for each
    ''' non-empty result string.
    ''' </summary>
    Public Function FormatLine(ByVal objCodePage As cPrinters.cCodePageRec, ByVal objPrinterRec As cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, ByVal iCopyCount As Integer, ByVal bWantSpecialPrinterChars As Boolean, ByVal eEndmarker As cPrintDocument.eFormatLineEndMarker, ByVal bHidePrices As Boolean, ByVal szWeightString As String, _
                                   ByRef bWasRed As Boolean, ByVal lBillNo As Long, ByVal bPrintBillNo As Boolean, ByVal szTrackName As String, ByVal bPrintTrackName As Boolean, ByVal lWebOrderNo As Long, ByVal szWebOrderDisplayNo As String, szWebOrderName As String, szWebOrderPhone As String, ByVal arrKPTicketHeaders As ArrayList, ByVal arrKPTicketFooters As ArrayList, ByVal iWebOrderNamePrintFlags As Integer, ByRef iLineNo As Integer, ByVal iMaxItems As Integer, _
                                   ByRef iLabelCounter As Integer, ByVal bPrintTicketCounterOnLabels As Boolean, ByRef iYpos As Integer) As cFormatLine

        Dim szFirstLine As String = String.Empty
        Dim szSecondLine As String = String.Empty
        Dim bIsLastItemOK As Boolean = True

        Dim objFormatLine As New cFormatLine
        Dim szIncQtyInName As String

        ' The same character height is passed to the header and footer builders as their
        ' iCharHeight.
        Dim iHeight As Integer = CharHeight(objPrinterConfig)

        ' objPrinterConfig must be set, because LabelPrinter is read before any Nothing check.
        Dim bLabelPrinter As Boolean = objPrinterConfig.LabelPrinter
        Dim bKPDetailQtyOnLabel As Boolean = False  ' For labels, print one label for the whole quantity
        Dim bPrintKPBarCodeOnLabel As Boolean = False   ' set if the creator wants the barcode on the printed label
        ' Both printer-record options apply only on label printers and stay False elsewhere.
        If bLabelPrinter Then
            If objPrinterRec IsNot Nothing Then
                bKPDetailQtyOnLabel = objPrinterRec.m_bGroupedCondimentsOnLabel
                bPrintKPBarCodeOnLabel = objPrinterRec.m_bPrintBarCodeOnLabel
            End If
        End If

        Dim szEndLine As String
        If objPrinterConfig IsNot Nothing Then
            If objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
                szEndLine = vbLf   'Standard for ESC/POS
            Else
                szEndLine = String.Empty  'Standard for ZPL
            End If
        Else
            szEndLine = vbLf    'Note was chr(10)
        End If

        If bLabelPrinter = True Then

            Dim iColumnWidth As Integer = objPrinterConfig.MaxWidth

            Select Case m_LineType

                Case eLineType.eBlankLine

                Case eLineType.eKPClerkAndTime

                    'Does not exist for labels

                Case eLineType.eKPItemLine

                    ' By default one label is printed per unit of Qty; for example, Qty 3 gives
                    ' three passes, each with its own header and footer.
                    Dim QtyIterMax As Integer = Qty

                    'tidy up cell contents
                    Dim szCondiment As String = m_Colls(1).szText.Trim

                    ' The item line's columns are read by fixed position: 1 is the visible text,
                    ' whose style flags are reused for the label, 2 is the text printed before the
                    ' barcode, and 3 is the barcode data. m_Colls must therefore hold at least
                    ' four columns.
                    Dim szCondimentHidden As String = m_Colls(2).szText
                    Dim szBarCode As String = m_Colls(3).szText

                    Dim bKPBold As Boolean = m_Colls(1).bBold
                    Dim bKPInverted As Boolean = m_Colls(1).bInverted
                    Dim bKPUnderLine As Boolean = m_Colls(1).bUnderLine
                    Dim bKPRed As Boolean = m_Colls(1).bRed
                    Dim bKPDoubleWidth As Boolean = m_Colls(1).bDoubleWidth
                    Dim bKPDoubleHeight As Boolean = m_Colls(1).bDoubleHeight
                    ' Column 5 is optional. Reading past the end of the array is caught and
                    ' treated as empty, and a Nothing text is also turned into empty below.
                    Try
                        szIncQtyInName = m_Colls(5).szText
                    Catch ex As Exception
                        szIncQtyInName = String.Empty
                    End Try
                    If szIncQtyInName Is Nothing Then
                        szIncQtyInName = String.Empty
                    End If
                    If szIncQtyInName.Length > 0 Then
                        Dim iDummy As Double
                        Try
                            iDummy = Val(szIncQtyInName)
                        Catch ex As Exception

                        End Try
                    End If


                    ' With grouped condiments on the label, a single pass covers the whole
                    ' quantity, the header is left out, and the footer waits for the line marked
                    ' as the last condiment.
                    If bKPDetailQtyOnLabel Then


                        QtyIterMax = 1

                    End If

                    For iCount As Integer = 1 To QtyIterMax

                        ' An item with empty visible text produces no label and does not advance
                        ' iLabelCounter.
                        If szCondiment.Length > 0 Then

                            If bKPDetailQtyOnLabel = False Then
                                ' iLabelCounter is passed as the current count, so the header's "n
                                ' of m" shows the label about to be printed, out of iMaxItems.
                                Dim szHeader1 As String = KPLabelHeaderString(objCodePage, bWantSpecialPrinterChars, objPrinterRec, objPrinterConfig, arrKPTicketHeaders, bPrintBillNo, lBillNo, lWebOrderNo, szWebOrderDisplayNo, szWebOrderName, bPrintTrackName, szWebOrderPhone, _
                                                                    szTrackName, eEndmarker, bWasRed, iWebOrderNamePrintFlags, iLineNo, iLabelCounter, iMaxItems, bPrintTicketCounterOnLabels, iYpos, iHeight)
                                If szHeader1.Length > 0 Then
                                    szFirstLine = szFirstLine & szHeader1
                                End If
                            End If

                            szFirstLine = szFirstLine & FormatCol(1, objPrinterRec, objPrinterConfig, szCondiment, iColumnWidth, enumJustify.eLeft, bKPDoubleWidth, bKPDoubleHeight, bKPBold, bKPUnderLine, bKPRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iHeight, bKPInverted)


                            ' Each text line ends with a carriage return and the printer's line
                            ' end.
                            szFirstLine = szFirstLine & vbCr & szEndLine 'Line feed

                            ' The hidden text is printed before the barcode and is added in every
                            ' case. The symbol replacements, the terminating null character and
                            ' the barcode control sequence are emitted only when special printer
                            ' characters are wanted.
                            If bPrintKPBarCodeOnLabel Then
                                'Print barcode also

                                If bWantSpecialPrinterChars Then

                                    'Handle £ and € for special printers
                                    If objPrinterConfig.PoundChar.Length > 0 Then
                                        'POUND - have a spare space in the PLU string and am filling it with configurable £ symbol
                                        If szCondimentHidden.IndexOf("£") > -1 Then
                                            szCondimentHidden = szCondimentHidden.Replace("£", objPrinterConfig.PoundChar)
                                        End If
                                    End If

                                    'EURO - placed in the data of the hidden message by POS and then configured to represent the symbol in this code page on this printer
                                    'Replacement character is not really the inverted exclaimation mark, its just somewhere relative to the position of £ symbol.
                                    If objPrinterConfig.EuroChar.Length > 0 Then
                                        ' The replacement runs only when a substitute character is
                                        ' configured, so printers without one keep the original
                                        ' symbol.
                                        szCondimentHidden = szCondimentHidden.Replace("€", objPrinterConfig.EuroChar)
                                    End If
                                End If
                                szFirstLine = szFirstLine & szCondimentHidden
                                If bWantSpecialPrinterChars Then
                                    szFirstLine = szFirstLine & Chr(0) & vbCr & szEndLine     'Line feed  was chr(12)

                                End If

                                If bWantSpecialPrinterChars Then
                                    'Barcode
                                    szFirstLine = szFirstLine & Chr(29) & "h" & Chr(60) 'Barcode height
                                    ' The barcode width comes from configuration rather than a
                                    ' fixed value.
                                    szFirstLine = szFirstLine & Chr(29) & "w" & Chr(objPrinterConfig.BarCodeWidth)     'WAS  Chr(3)

                                    szFirstLine = szFirstLine & Chr(29) & "H" & Chr(2)  'Text position

                                    ' The count sent before the barcode data is taken from
                                    ' szBarCode.Length, so it always matches the data that
                                    ' follows.
                                    szFirstLine = szFirstLine & Chr(29) & "k" & "E" & Chr(szBarCode.Length)

                                    szFirstLine = szFirstLine & szBarCode & Chr(0)

                                End If

                            End If        '  If bPrintKPBarCodeOnLabel Then

                            ' Without grouping, every pass is complete and gets a footer. With
                            ' grouping, only the line flagged as the last condiment gets one, so
                            ' the earlier grouped lines build up on the same label before it is
                            ' rolled.
                            bIsLastItemOK = True
                            If bKPDetailQtyOnLabel Then
                                If m_bLastCondiment = True Then
                                    bIsLastItemOK = True
                                Else
                                    bIsLastItemOK = False
                                End If
                            End If


                            If bIsLastItemOK Then
                                'Footer
                                Dim szFooter1 As String = KPLabelFooterString(objCodePage, bWantSpecialPrinterChars, objPrinterRec, objPrinterConfig, arrKPTicketFooters, bPrintBillNo, lBillNo, lWebOrderNo, szWebOrderDisplayNo, szWebOrderName, bPrintTrackName, szWebOrderPhone, szTrackName, eEndmarker, bWasRed, iWebOrderNamePrintFlags, iLineNo, iYpos, iHeight)
                                If szFooter1.Length > 0 Then
                                    szFirstLine = szFirstLine & szFooter1
                                End If

                                If ErrorCorrected Then
                                    ' Corrected items get a bold, centred marker line after the
                                    ' footer; the flag positions match the FormatCol call used for
                                    ' the item text.
                                    szFirstLine = szFirstLine & FormatCol(1, objPrinterRec, objPrinterConfig, "^^ CORRECTED ^^", iColumnWidth, enumJustify.eCentre, False, False, True, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iHeight, bKPInverted)
                                    szFirstLine = szFirstLine & vbCr & szEndLine 'Line feed

                                End If


                                If objPrinterConfig.LabelPrinter Then


                                    If bWantSpecialPrinterChars Then
                                        'Roll the label and cut

                                        szFirstLine = szFirstLine & RollToNextLabelString(objPrinterRec, objPrinterConfig)

                                    End If

                                    ' The counter advances even when no roll bytes are sent, so
                                    ' the next header's "n of m" still moves on.
                                    iLabelCounter = iLabelCounter + 1

                                Else
                                    If bWantSpecialPrinterChars Then
                                        Dim TotalCutterBytes As Byte() = Nothing
                                        If objPrinterConfig IsNot Nothing Then
                                            TotalCutterBytes = objPrinterConfig.TotalCutterBytes
                                        End If
                                        'Cut the paper and kick out drawer
                                        Dim szCutString As String = String.Empty
                                        If TotalCutterBytes IsNot Nothing Then
                                            For Each b As Byte In TotalCutterBytes
                                                szCutString = szCutString & Chr(b)
                                            Next
                                        End If
                                        szFirstLine = szFirstLine & szCutString & szEndLine
                                    End If
                                End If

                            End If

                        End If   ' If szCondiment.Length > 0 Then

                    Next


                ' These line types produce nothing on label printers. Both output strings stay
                ' empty, so the line counters do not move.
                Case eLineType.eBillNoLine
                Case eLineType.eGarlarexVoucher
                Case eLineType.eSeatAreaLine
                Case eLineType.eKPFooterLine
                Case eLineType.eCorrectionRefundLine
                Case eLineType.eQRCode, eLineType.eFullDashesLine, eLineType.ePartDashesLine, eLineType.eFixed16ThenValue, _
                     eLineType.eTrackNumberLine, eLineType.eTabLine, eLineType.eWebOrderLine, eLineType.eRoomNoLine, eLineType.eDeliveryLocationLine
                ' PLU label text, description and price, roll, barcode and image lines are laid
                ' out by FormatStdLines, with the copy count, weight text and price hiding passed
                ' through.
                Case eLineType.ePLULabelTextLine
                    FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)
                Case eLineType.ePluLabelDescPriceLine
                    FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)
                Case eLineType.eRollNextLabel
                    FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)
                Case eLineType.ePluLabelBarcodeLine
                    FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)
                Case eLineType.eImage
                    FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)

                ' A test line prints its first column full width and left-justified with that
                ' column's own style. The column's bForceRollLabel flag ends the current label or
                ' receipt after the text.
                Case eLineType.ePrintTestLine
                    ' PRINT Test Line - needs to respect <Text><HidePrice>
                    Dim szText As String = m_Colls(0).szText
                    Dim bBold As Boolean = m_Colls(0).bBold
                    Dim bUnderline As Boolean = m_Colls(0).bUnderLine
                    Dim bRed As Boolean = m_Colls(0).bRed
                    Dim bDoubleWidth As Boolean = m_Colls(0).bDoubleWidth
                    Dim bDoubleHeight As Boolean = m_Colls(0).bDoubleHeight
                    Dim bForceCut As Boolean = m_Colls(0).bForceRollLabel
                    Dim bInverted As Boolean = m_Colls(0).bInverted


                    szFirstLine = szFirstLine & FormatCol(1, objPrinterRec, objPrinterConfig, _
                        szText, iColumnWidth, enumJustify.eLeft, bDoubleWidth, bDoubleHeight, _
                        bBold, bUnderline, bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iHeight, bInverted)

                    szFirstLine = szFirstLine & vbCr & szEndLine 'Line feed

                    ' Forcing a roll or cut needs special printer characters; without them only
                    ' the text is sent.
                    If bForceCut Then
                        If bWantSpecialPrinterChars Then
                            ' the test lines are 1 label or roll after the header
                            ' the footer will roll and cut or send a cut command
                            If objPrinterConfig.LabelPrinter Then
                                szFirstLine = szFirstLine & RollToNextLabelString(objPrinterRec, objPrinterConfig)
                                ' Here the label counter advances only when the roll sequence is
                                ' actually sent.
                                iLabelCounter = iLabelCounter + 1
                            Else
                                ' Non-label printers get the configured cutter bytes, one
                                ' character per byte, followed by a line end. With no cutter bytes
                                ' configured, only the line end is added.
                                Dim TotalCutterBytes As Byte() = Nothing
                                If objPrinterConfig IsNot Nothing Then
                                    TotalCutterBytes = objPrinterConfig.TotalCutterBytes
                                End If
                                'Cut the paper and kick out drawer
                                Dim szCutString As String = String.Empty
                                If TotalCutterBytes IsNot Nothing Then
                                    For Each b As Byte In TotalCutterBytes
                                        szCutString = szCutString & Chr(b)
                                    Next
                                End If
                                szFirstLine = szFirstLine & szCutString & szEndLine
                            End If
                        End If
                    End If

            End Select
        Else

            ' Non-label printers send every line type through FormatStdLines.
            FormatStdLines(objCodePage, objPrinterRec, objPrinterConfig, szFirstLine, szSecondLine, bWantSpecialPrinterChars, bWasRed, szWeightString, bHidePrices, iCopyCount, eEndmarker, iLineNo, iYpos, iHeight)

        End If

        ' Each non-empty output string counts as one line and moves iYpos down one character
        ' height, no matter how many line ends it contains.
        If szFirstLine IsNot Nothing Then
            If szFirstLine.Length > 0 Then
                iLineNo = iLineNo + 1
                iYpos = iYpos + iHeight
            End If
        End If
        If szSecondLine IsNot Nothing Then
            If szSecondLine.Length > 0 Then
                iLineNo = iLineNo + 1

                iYpos = iYpos + iHeight
            End If

        End If

        ' Both strings are passed to AddLine in first-then-second order, whether empty or not.
        objFormatLine.AddLine(szFirstLine)
        objFormatLine.AddLine(szSecondLine)

        Return objFormatLine

    End Function

    ''' <summary>
    ''' Returns printer commands that draw szQRData as a QR code. ZPL printers get a field placed at
    ''' iYpos with fixed model and magnification. Other printers get the ESC/POS sequence that
    ''' selects the model, size and error level, stores the data and prints it, wrapped in centre
    ''' and left alignment when eJustify is centre. iSize is used only on the ESC/POS path, and
    ''' iYpos is read but never changed.
    ''' </summary>
    Private Overloads Function Print_Qr_Code(ByVal szQRData As String, ByVal eJustify As enumJustify,
                ByVal objPrinterRec As cPrintersRec, ByVal iSize As Integer, ByVal objPrinterConfig As cPrinterConfig,
                ByRef iYpos As Integer) As String

        ' The store command's length counts the data characters plus three header bytes, split
        ' into low and high bytes. For example, 300 characters give 303, sent as 47 and 1. Data of
        ' 65533 characters or more makes the high part too large for CByte, which throws.
        Dim iTemp As Integer = szQRData.Length + 3
        Dim iTotalLengthOfQrdata As Byte = CByte(iTemp Mod 256)
        Dim iTotalLenOfQrDataHighOrder As Byte = CByte(iTemp \ 256)


        Dim szReturnValue As String = String.Empty

        ' >>>>> Now check the printer type, and create the QR Data differently for Zebra printers
        Dim ePrinterType As cPrinterConfig.ePrintType =
        objPrinterConfig.PrintType()

        Select Case ePrinterType

            ' The field origin's x is fixed at 20 and only the vertical position follows iYpos.
            ' Neither justification nor iSize is applied on this path.
            Case cPrinterConfig.ePrintType.eZPL
                Dim ZplText As New ArrayList

                'FO20,ypos sets the top of the QR code and control size and position of the top LH corner
                ZplText.Add("^FO20," & iYpos)   'Set field origin (starting point for the QR code)

                ZplText.Add("^BQ,2,10")     'model 2, magnification. There is also an Error Correction option

                ZplText.Add("^FDHA," & szQRData)  'Contains the data
                ZplText.Add("^FS")  'End the field

                ' The ZPL commands are joined with no separators into one string.
                For Each sz As String In ZplText
                    szReturnValue = szReturnValue & sz
                Next

            Case Else

                'Command to set justify, if needed.
                '27,97,0    align left (0)
                '27,97,1    align center (1)
                '27,97,2    align right (2)
                If eJustify = enumJustify.eCentre Then  'current printer for eJustify centre
                    ' Centring is switched on before the symbol and switched back off after it, so
                    ' the lines that follow are not left centred.
                    szReturnValue = szReturnValue & Chr(27) & Chr(97) & Chr(1)
                End If

                ' Select the QR code model using ESC/POS commands
                '   29, 40, 107, 04, 00, 49, 65, n, 0
                'where n = 50 for model 2

                ' Define the byte to change 'size' of the QR code to display
                '   29, 40, 107, 03,00,49, 67, x
                'where x is desired size 1..16

                'Define the QR code error correction level using ESC/POS commands for the document Data
                '   29, 40, 107, 03, 00, 49, 69, n 
                'where n = value of  48,49,50,51 for levels L, M, Q, H

                'Store the data in the symbol storage area
                '   29, 40, 107, pL, pH, 49, 80, 48 <qData...>
                ' where pL, pH are the low and high bytes of the number of data bytes + 3
                '   <qData...> followed by data bytes

                'Print the stored symbol
                '   29, 40, 107, 03, 00, 49, 81, 48

                'model
                Dim btSelectModel As Byte() = {29, 40, 107, 4, 0, 49, 65, 50, 0}

                Dim iBarCodeSize As Integer = iSize
                ' Sizes below 1 fall back to 3. A size above 255 would fail in CByte below.
                If iBarCodeSize < 1 Then iBarCodeSize = 3

                'size
                Dim btDefineSize As Byte() =
                {29, 40, 107, 3, 0, 49, 67, CByte(iBarCodeSize)}

                'correction level
                Dim btCorrectionLevel As Byte() = {29, 40, 107, 3, 0, 49, 69, 49}

                'Pl,ph lowest 8 bits, highest 8 bits of the number of bytes being provided in qData
                Dim btStoreDataDefineSymbol As Byte() = {29, 40, 107, iTotalLengthOfQrdata, iTotalLenOfQrDataHighOrder, 49, 80, 48}

                Dim btPrintDefinedSymbol As Byte() = {29, 40, 107, 3, 0, 49, 81, 48}

                ' The blocks go out in a fixed order: model, size and error level first, then the
                ' store header immediately followed by the raw data, then the print command. The
                ' store header's length bytes describe exactly the data that follows them.
                Dim objSettingBytes As Byte() = btSelectModel

                For Each b As Byte In objSettingBytes
                    szReturnValue = szReturnValue & Chr(b)
                Next

                objSettingBytes = btDefineSize
                For Each b As Byte In objSettingBytes
                    szReturnValue = szReturnValue & Chr(b)
                Next

                objSettingBytes = btCorrectionLevel
                For Each b As Byte In objSettingBytes
                    szReturnValue = szReturnValue & Chr(b)
                Next

                objSettingBytes = btStoreDataDefineSymbol
                For Each b As Byte In objSettingBytes
                    szReturnValue = szReturnValue & Chr(b)
                Next

                ' The data is appended as characters, so it matches the length sent only when each
                ' character goes out as one byte.
                szReturnValue = szReturnValue & szQRData

                objSettingBytes = btPrintDefinedSymbol
                For Each b As Byte In objSettingBytes
                    szReturnValue = szReturnValue & Chr(b)
                Next

                ' Move back to left if centering
                If eJustify = enumJustify.eCentre Then
                    ' Restoring left alignment keeps the centring from carrying over to the lines
                    ' that follow.
                    szReturnValue = szReturnValue & Chr(27) & Chr(97) & Chr(0)
                End If

        End Select

        Return szReturnValue

    End Function

End Class
