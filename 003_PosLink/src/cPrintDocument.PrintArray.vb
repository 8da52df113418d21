' Builds the complete byte stream for printing one document on a receipt, KP or label printer, and
' lets callers add and read the document's lines. PrintArray picks one output mode. If
' m_arrGarlarexVouchersLines is filled, voucher templates are used and printer settings are
' ignored. Otherwise the modes are a receipt design read from the database, grouped condiment
' labels, one cut ticket per KP item, or plain line-by-line output. Every mode turns text into
' bytes, mostly through AscEX, and appends them to one growing array that FormatLineToArray and
' LineToBytes extend in place. bWasRed, iLineNo, iLabelCounter and iYpos are threaded through the
' formatting calls so state can carry from one printed line to the next.
Imports EposDatabase.cUtilities

Partial Public Class cPrintDocument


    ''' <summary>
    ''' Returns Nothing when nothing was produced, for example in voucher mode with no
    ''' eGarlarexVoucher lines; otherwise the stream ends with EndPrintArray. bWantSpecialPrintChars
    ''' gates most control sequences: init, slip, margin, width, font, logo, character set and the
    ''' final cut. It does not gate the start and end sequences, page mode, or the first paper feed.
    ''' </summary>
    Public Function PrintArray(ByVal objPrinterRec As EposDatabase.cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, ByVal bSendLogo As Boolean, ByVal iCopyCount As Integer, ByVal bWantSpecialPrintChars As Boolean) As Byte()

        Dim arrData() As Byte = Nothing
        Dim i As Integer
        Dim i2 As Integer
        Dim lStart As Integer
        Dim line As cPrintDocLine
        ' Becomes True once template or grouped-label output has been produced, so the later
        ' line-printing paths skip the document lines.
        Dim bHasTemplate As Boolean = False
        ' Set by either grouped KP path, because those paths cut each ticket themselves, and it
        ' suppresses the trailing feed and cut at the end.
        Dim bKPHasPrintedGrouped As Boolean = False
        Dim bWasRed As Boolean = False
        Dim iLineNo As Integer = 0
        Dim iLabelCounter As Integer = 0
        Dim iYpos As Integer = 0
        Dim bWantGarlarex As Boolean = False


        ' The default height of 30 is replaced by the configured value when a config is given;
        ' only the grouped-label header call reads it.
        Dim iCharHeight As Integer = 30
        If Not objPrinterConfig Is Nothing Then
            iCharHeight = objPrinterConfig.CharHeight
        End If

        ' Garlarex Receipts only Print PLU / Vouchercode only
        If Not m_arrGarlarexVouchersLines Is Nothing AndAlso m_arrGarlarexVouchersLines.Count > 0 Then
            bWantGarlarex = True
        End If

        ' If Garlarex, send our data here ignoring all other settings! 
        If bWantGarlarex Then
            ' Voucher mode: each eGarlarexVoucher line fills the placeholders of every template
            ' line in m_arrGarlarexVouchersLines, giving one block of template lines per voucher
            ' line; all other line types are dropped.
            Dim lVoucherPlu As Long = 0
            Dim szTrackName As String = String.Empty
            Dim szDate As String = String.Empty
            Dim szTicketType As String = String.Empty

            Dim barrBytes() As Byte
            ' Prompt values keyed by number. The table is created once, outside the line loop, so
            ' prompts from an earlier voucher line remain for later lines unless the same key is
            ' sent again.
            Dim arrPrompts As New Hashtable
            Dim szPluCount As String = String.Empty
            For Each line In m_CollLines
                If line.LineType = cPrintDocLine.eLineType.eGarlarexVoucher Then
                    If line.ItemDataString.Length > 0 Then
                        ' ItemDataString holds pairs separated by '|', each written as key '¬'
                        ' value; '1¬Red|3¬Blue' gives {1: Red, 3: Blue}. Pairs without exactly one
                        ' '¬', or whose key is not above zero after StringToInt, are skipped.
                        Dim szPrompts() As String = line.ItemDataString.Split("|")
                        If Not szPrompts Is Nothing Then
                            For Each szPair As String In szPrompts
                                If Not szPair Is Nothing AndAlso szPair.Length > 0 Then
                                    Dim arrPair() As String = szPair.Split("¬")
                                    If arrPair.Length = 2 Then
                                        Dim iKey As Integer = StringToInt(arrPair(0))
                                        Dim szVal As String = StringtoString(arrPair(1))
                                        If iKey > 0 Then
                                            ' A repeated key replaces the earlier value, so the
                                            ' last occurrence in the string wins.
                                            If arrPrompts.ContainsKey(iKey) Then
                                                arrPrompts.Remove(iKey)
                                            End If
                                            arrPrompts.Add(iKey, szVal)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Columns 0 to 4 supply PLU, track name, ticket type, date and PLU count. A
                    ' missing column, or a PLU that is not numeric, falls back to 0 or an empty
                    ' string instead of stopping the print.
                    Try
                        lVoucherPlu = CLng(line.GetCols(0).szText)
                    Catch ex As Exception
                        lVoucherPlu = 0
                    End Try

                    Try
                        szTrackName = line.GetCols(1).szText
                    Catch ex As Exception
                        szTrackName = String.Empty
                    End Try

                    Try
                        szTicketType = line.GetCols(2).szText
                    Catch ex As Exception
                        szTicketType = String.Empty
                    End Try

                    Try
                        szDate = line.GetCols(3).szText
                    Catch ex As Exception
                        szDate = String.Empty
                    End Try

                    Try
                        szPluCount = line.GetCols(4).szText
                    Catch ex As Exception
                        szPluCount = String.Empty
                    End Try


                    For Each szGarlarexLn As String In m_arrGarlarexVouchersLines
                        ' Only the loop variable is changed, never the template list itself, so
                        ' the same templates are reused for the next voucher line. The Long PLU is
                        ' turned into text implicitly when passed to Replace.
                        szGarlarexLn = szGarlarexLn.Replace("{VOUCHERPLU}", lVoucherPlu)
                        szGarlarexLn = szGarlarexLn.Replace("{TRACKNAME}", szTrackName)
                        szGarlarexLn = szGarlarexLn.Replace("{DATE}", szDate)
                        szGarlarexLn = szGarlarexLn.Replace("{TICKETTYPE}", szTicketType)
                        szGarlarexLn = szGarlarexLn.Replace("{PLUCOUNT}", szPluCount)

                        ' Only {PROMPT1} to {PROMPT20} are substituted, and numbers without a
                        ' value are blanked; keys above 20 stay in the table but never appear. The
                        ' closing brace keeps {PROMPT1} from matching inside {PROMPT10}.
                        For i2 = 1 To 20
                            If arrPrompts.ContainsKey(i2) Then
                                szGarlarexLn = szGarlarexLn.Replace("{PROMPT" & i2 & "}", arrPrompts(i2))
                            Else
                                szGarlarexLn = szGarlarexLn.Replace("{PROMPT" & i2 & "}", String.Empty)
                            End If
                        Next

                        ' Each filled template line ends with vbNewLine and goes through
                        ' ConvertStringToByteArray rather than through AscEX as in the other
                        ' modes.
                        barrBytes = ConvertStringToByteArray(szGarlarexLn & vbNewLine)
                        AddToArray(barrBytes, arrData)
                    Next
                End If
            Next

            ' Sleep(0) gives up the rest of the thread's time slice before the method goes on.
            System.Threading.Thread.Sleep(0)
        Else
            ' Normal mode: the printer's start sequence comes first, then setup commands in a
            ' fixed order before any text. The order is buffer clear, page mode, init, slip,
            ' margin, width, font, feed, logo, then character set.
            AddToArray(StartPrintArray(objPrinterRec), arrData)

            ' Get the Code Page to use
            Dim objCodePageRec As EposDatabase.cPrinters.cCodePageRec = Nothing
            If Not objPrinterRec Is Nothing Then
                ' Without a printer record the code page record stays Nothing; either way it is
                ' passed on to every formatting call.
                objCodePageRec = EposDatabase.cPrinters.GetCodePageRec(objPrinterRec.m_eCodePage)
            End If


            ' InitPrinter adds a buffer clear only when control characters are wanted, while page
            ' mode below clears the buffer regardless, so both clears may be sent.
            If InitPrinter Then
                If bWantSpecialPrintChars Then
                    AddToArray(ClearPrintBufferArray(objPrinterRec), arrData)
                End If
            End If

            If PageMode Then
                AddToArray(ClearPrintBufferArray(objPrinterRec), arrData)
                AddToArray(InitPageMode(objPrinterRec), arrData)
            End If

            If bWantSpecialPrintChars Then
                AddToArray(InitArray(objPrinterRec), arrData)
            End If

            If Not objPrinterConfig Is Nothing Then
                ' Slip printers get SlipArray here, and at the end they get SlipFeedArray instead
                ' of a partial cut.
                If objPrinterConfig.SlipPrinter Then
                    If bWantSpecialPrintChars Then
                        AddToArray(SlipArray(), arrData)
                    End If
                End If
            End If


            ' LeftMarginBytes, PrintAreaWidth and FontSize are taken from the config and passed
            ' unchanged to AddToArray whenever they are set.
            If Not objPrinterConfig Is Nothing AndAlso Not objPrinterConfig.LeftMarginBytes Is Nothing Then
                If bWantSpecialPrintChars Then
                    ' We are sending pixel left margin cmd
                    AddToArray(objPrinterConfig.LeftMarginBytes, arrData)
                End If
            End If

            If Not objPrinterConfig Is Nothing AndAlso Not objPrinterConfig.PrintAreaWidth Is Nothing Then
                If bWantSpecialPrintChars Then
                    AddToArray(objPrinterConfig.PrintAreaWidth, arrData)
                End If
            End If

            If Not objPrinterConfig Is Nothing AndAlso Not objPrinterConfig.FontSize Is Nothing Then
                If bWantSpecialPrintChars Then
                    AddToArray(objPrinterConfig.FontSize, arrData)
                End If
            End If


            ' Do we need to feed paper now?
            If Not objPrinterRec Is Nothing Then
                ' The feed is skipped when CutAfterEachItem is set, because the per-item path
                ' sends m_iFeedLines before the first line of every ticket instead.
                If objPrinterRec.m_iFeedLines > 0 Then
                    If Not objPrinterRec.CutAfterEachItem Then
                        AddToArray(LineFeed(objPrinterRec.m_iFeedLines), arrData)
                    End If
                End If
            End If

            ' Send the logo even if not printing a 10/20/9x receipt
            If bSendLogo AndAlso Not objPrinterRec Is Nothing Then
                If Not objPrinterRec.m_bDontSendGraphicLogo Then
                    ' Label printers never get the logo; a missing config counts as a non-label
                    ' printer.
                    If objPrinterConfig Is Nothing OrElse Not objPrinterConfig.LabelPrinter Then
                        If bWantSpecialPrintChars Then
                            AddToArray(PrintLogoArray(objPrinterRec, objPrinterConfig, cPrintDocLine.enumJustify.eCentre, iYpos), arrData)
                            ' A blank line separates the logo from the text that follows.
                            AddToArray(BlankLine, arrData)
                        End If
                    End If
                End If
            End If

            ' The character-set command is always computed but only appended when control
            ' characters are wanted.
            Dim arrCharSet() As Byte = CharSetArray(objPrinterRec, objPrinterConfig)
            If Not arrCharSet Is Nothing Then
                If bWantSpecialPrintChars Then
                    AddToArray(arrCharSet, arrData)
                End If
            End If

            Dim arrKPTicketHeaders As New ArrayList
            Dim arrKPTicketFooters As New ArrayList

            ' Auto widths are reset and CalcAutoWidth then sees every line before the first
            ' FormatLine call, so any width it derives covers the whole document.
            If Not objPrinterConfig Is Nothing Then objPrinterConfig.ClearAutoCalcWidths()
            If Not m_CollLines Is Nothing Then
                Dim iPrintPos As Integer = 0

                ' The duplicate message is added before the gift message, both before the lines
                ' are scanned, and both share iPrintPos.
                If PrintCount > 1 Then
                    AddDupReceiptMessage(iPrintPos)
                End If

                If HidePrices Then
                    AddGiftReceiptMessage(iPrintPos)
                End If

                For Each line In m_CollLines
                    If Not objPrinterConfig Is Nothing Then objPrinterConfig.CalcAutoWidth(line)

                    ' Sorts lines for KP tickets and labels. Footer lines go to the footer list,
                    ' and KP item and category lines are left out. Every other line type, ordinary
                    ' receipt lines included, counts as a header.
                    Select Case line.LineType
                        Case cPrintDocLine.eLineType.eKPFooterLine
                            arrKPTicketFooters.Add(line)
                        Case cPrintDocLine.eLineType.eKPItemLine ' Don't want KP Information printed on the receipt, only on the docket
                        Case cPrintDocLine.eLineType.eKPCategoryLine
                        Case Else
                            arrKPTicketHeaders.Add(line)
                    End Select

                Next
            End If

            '20070614 74201 Set Template Number for Printing Row and Column definitions in Print Rules file 16 bit supported
            If m_lTemplateNo > 0 Then

                ' Template mode: when a template number is set, the receipt is laid out from the
                ' design rows stored for that template instead of printing the document lines one
                ' by one.
                Dim objReceiptDesignDet As New EposDatabase.cReceiptDesignDet
                Dim objReceiptDesignHead As New EposDatabase.cReceiptDesignHead
                Dim objReceiptDesignHeadRec As EposDatabase.cReceiptDesignHeadRec = Nothing
                Dim objReceiptDesignRec As EposDatabase.cReceiptDesignRec = Nothing
                Dim collReceiptItems As New EposDatabase.cCollection
                Dim objReceiptDesignRow As EposDatabase.cReceiptDesignRowRec
                Dim sKey As String
                Dim bLineMatched As Boolean = False

                PopulateMembers()

                If objReceiptDesignHead.Find(m_lTemplateNo) Then
                    objReceiptDesignHeadRec = New EposDatabase.cReceiptDesignHeadRec
                    objReceiptDesignHeadRec.InitFromDatabase(objReceiptDesignHead)
                End If

                ' The head is closed whether or not the template was found; without a head record
                ' no rows are printed at all.
                objReceiptDesignHead.Close()

                If Not objReceiptDesignHeadRec Is Nothing Then

                    ' Ordering by row and then column means each row object receives its columns
                    ' in ascending column order, since AddCol is called in query order.
                    If objReceiptDesignDet.Open("Select * From ReceiptDesignDet Where TemplateNo=" & m_lTemplateNo & " ORDER BY ObjectRow,ObjectCol", True) Then

                        Do While objReceiptDesignDet.EOF = False
                            objReceiptDesignRec = New EposDatabase.cReceiptDesignRec
                            objReceiptDesignRec.InitFromDatabase(objReceiptDesignDet)

                            sKey = CStr(objReceiptDesignRec.m_lRow)

                            ' Design records are grouped by row number, used as a string key into
                            ' collReceiptItems; the first record of a row creates its
                            ' cReceiptDesignRowRec.
                            If Not collReceiptItems.Contains(sKey) Then
                                objReceiptDesignRow = New EposDatabase.cReceiptDesignRowRec(objReceiptDesignRec.m_lRow)
                                collReceiptItems.AddItem(sKey, objReceiptDesignRow)
                            Else
                                objReceiptDesignRow = collReceiptItems.Item(sKey)
                            End If

                            objReceiptDesignRow.AddCol(objReceiptDesignRec)

                            objReceiptDesignDet.MoveNext()
                        Loop

                    End If

                    objReceiptDesignDet.Close()

                    ' New Code for printing whole Template
                    Dim lRow As Integer = 1 ' Template Row Counter
                    Dim K As Integer ' Template Zone Row counter
                    Dim bInZone As Boolean
                    Dim iZoneRow As Integer = 0 ' Zone Row Counter

                    ' Rows run from 1 while below m_lRows plus the number of zone rows; with
                    ' m_lRows = 10 and two zone rows, rows 1 to 11 are visited. A row with design
                    ' items is formatted, a listed zone row without items prints nothing, and any
                    ' other empty row prints one blank line.
                    Do While lRow < (objReceiptDesignHeadRec.m_lRows + objReceiptDesignHeadRec.m_arrZoneRows.Length)

                        sKey = CStr(lRow)

                        If collReceiptItems.Contains(sKey) Then
                            objReceiptDesignRow = collReceiptItems.Item(sKey)

                            ' The shared bWasRed, iLineNo and iYpos are handed to every row call
                            ' in turn.
                            Dim szLine As String = FormatTemplateRow(objCodePageRec, objPrinterRec, collReceiptItems, objPrinterConfig, objReceiptDesignHeadRec, objReceiptDesignRow, lRow, bWantSpecialPrintChars, bWasRed, iLineNo, iYpos)

                            If Not arrData Is Nothing Then
                                lStart = arrData.Length
                            Else
                                lStart = 0
                            End If

                            ' The array grows by exactly the text length and is filled from its
                            ' old end, with AscEX turning each character into one byte for this
                            ' printer. An empty row string leaves the size unchanged.
                            ReDim Preserve arrData(lStart + szLine.Length - 1)

                            For i = 1 To szLine.Length
                                arrData(lStart) = AscEX(Mid(szLine, i, 1), objPrinterRec)

                                lStart += 1
                            Next

                            ' iZoneRow counts the printed rows that belong to a zone.
                            If objReceiptDesignRow.Zone > 0 Then

                                iZoneRow += 1

                            End If
                        Else
                            ' Check to see if this row is a Zone Row and if so then print Zone
                            bInZone = False
                            For K = 0 To objReceiptDesignHeadRec.m_arrZoneRows.Length - 1
                                If objReceiptDesignHeadRec.m_arrZoneRows(K) = lRow Then
                                    bInZone = True
                                    Exit For
                                End If
                            Next

                            If bInZone = False Then
                                AddToArray(BlankLine, arrData)
                            End If

                        End If
                        lRow += 1

                    Loop

                End If

                ' Set whenever a template number is given, even if no head record was found, so
                ' all line-based modes below are skipped in that case too.
                bHasTemplate = True
            End If

            ' At most one of the next two flags is taken from the printer record: cut-per-item
            ' only for non-label KP prints, and condiment grouping only for label printers.
            Dim bIsLabel As Boolean = Not objPrinterConfig Is Nothing AndAlso objPrinterConfig.LabelPrinter  ' Label Printing only implemnted for KP printing at present as is only supported for Wands
            Dim bGroupCondimentsOnLabel As Boolean = False
            Dim bCutAfterEachItem As Boolean = False

            If Not bIsLabel Then
                If Not objPrinterRec Is Nothing Then
                    '20070712 KPCUT
                    If KPPrint Then
                        bCutAfterEachItem = objPrinterRec.CutAfterEachItem
                    End If
                End If
            Else
                If Not objPrinterRec Is Nothing Then
                    bGroupCondimentsOnLabel = objPrinterRec.m_bGroupedCondimentsOnLabel
                End If
            End If

            ' Quantities over KP item lines: iTotalQty_KP ignores condiments, while iTotalQty
            ' counts them. An item of quantity 2 with one condiment of quantity 2 gives 2 and 4.
            ' The grouped paths receive the first total and the plain path the second.
            Dim arrKPItems As New ArrayList
            Dim iTotalQty_KP As Integer = 0
            Dim iTotalQty As Integer = 0

            If Not m_CollLines Is Nothing Then
                For Each line In m_CollLines
                    Select Case line.LineType
                        Case cPrintDocLine.eLineType.eKPItemLine
                            arrKPItems.Add(line)
                            If Not line.IsCondiment Then
                                iTotalQty_KP += line.Qty
                            End If
                            iTotalQty += line.Qty
                    End Select
                Next
            End If

            If Not bHasTemplate Then
                ' Grouped labels: KP item lines are gathered until a line marked LastCondiment
                ' closes the block. The block is then printed once per unit of its first line's
                ' quantity. An item of quantity 3 with two condiments gives three labels, each
                ' holding the header string and all three lines. A trailing block without a
                ' LastCondiment line produces no label.
                If KPPrint And bGroupCondimentsOnLabel Then
                    Dim arrKPItemsToLabel As New ArrayList

                    Dim iQuant As Integer

                    Dim iItemQty As Integer = 0

                    bKPHasPrintedGrouped = True
                    For Each line In arrKPItems
                        Select Case line.LineType

                            Case cPrintDocLine.eLineType.eKPItemLine
                                ' The quantity is read only while the list is empty, so it always
                                ' comes from the block's first line.
                                If arrKPItemsToLabel.Count = 0 Then
                                    iItemQty = line.Qty
                                End If

                                arrKPItemsToLabel.Add(line)

                                If line.LastCondiment Then
                                    ' We have a condiments block to deal with!
                                    If arrKPItemsToLabel.Count > 0 Then
                                        For iQuant = 1 To iItemQty

                                            ' Print the Ticket Header Sequence
                                            Dim szLabelHeaders As String = cPrintDocLine.KPLabelHeaderString(objCodePageRec, bWantSpecialPrintChars, objPrinterRec, objPrinterConfig, arrKPTicketHeaders, _
                                            PrintBillNo, BillNo, WebOrderNo, WebOrderDisplayNo, WebOrderName, PrintTrackName, WebOrderPhone, TrackName, _
                                            cPrintDocument.eFormatLineEndMarker.eCr, bWasRed, WebOrderNamePrintFlags, iLineNo, iLabelCounter, iTotalQty_KP, PrintTicketCounterOnLabels, iYpos, iCharHeight)

                                            ' The header text is appended by growing the array and
                                            ' writing one AscEX byte per character; each formatted
                                            ' line below is appended the same way.
                                            If szLabelHeaders.Length > 0 Then
                                                If Not arrData Is Nothing Then
                                                    i = arrData.Length
                                                Else
                                                    i = 0
                                                End If

                                                ReDim Preserve arrData(i + szLabelHeaders.Length - 1)

                                                For Each c As Char In szLabelHeaders
                                                    arrData(i) = AscEX(c, objPrinterRec)
                                                    i += 1
                                                Next
                                            End If

                                            For Each sline As cPrintDocLine In arrKPItemsToLabel
                                                ' Here the bill and track print flags are False and
                                                ' web order values are empty, unlike the calls made
                                                ' through FormatLineToArray.
                                                Dim cFL As cPrintDocLine.cFormatLine = sline.FormatLine(objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, _
                                                bWasRed, BillNo, False, TrackName, False, 0, String.Empty, String.Empty, String.Empty, Nothing, arrKPTicketFooters, 0, iLineNo, iTotalQty_KP, iLabelCounter, PrintTicketCounterOnLabels, iYpos)

                                                For Each szLineX As String In cFL.GetLines
                                                    If Not arrData Is Nothing Then
                                                        i = arrData.Length
                                                    Else
                                                        i = 0
                                                    End If

                                                    ReDim Preserve arrData(i + szLineX.Length - 1)

                                                    For Each c As Char In szLineX
                                                        arrData(i) = AscEX(c, objPrinterRec)
                                                        i += 1
                                                    Next
                                                Next
                                            Next

                                            If WantFeedAndCut AndAlso Not bIsLabel Then
                                                AddToArray(PartialCut(objPrinterRec, objPrinterConfig), arrData)
                                            End If

                                        Next
                                    End If

                                    iItemQty = 1

                                    ' Clearing the list lets the next item line start a new block
                                    ' and set iItemQty again.
                                    arrKPItemsToLabel.Clear()
                                End If
                        End Select
                    Next

                    ' Marking the output as done keeps the cut-per-item and plain paths below from
                    ' printing the same lines again.
                    bHasTemplate = True
                End If
            End If

            If Not bHasTemplate Then
                ' Cut-per-item mode: each KP item with its condiments becomes its own ticket. A
                ' ticket holds header lines, its category heading, the item lines, any correction
                ' lines and footer lines, and ends with a feed and partial cut.
                If bCutAfterEachItem Then
                    bKPHasPrintedGrouped = True

                    Dim arrKPHeadersEachItem As New ArrayList
                    Dim arrKPFootersEachItem As New ArrayList

                    Dim arrCatHd_EachItem As New Hashtable
                    Dim arrKPTickets_EachItem As New ArrayList

                    ' One pass sorts every line twice: by KPLineType into ticket header and footer
                    ' lists, and by LineType to collect KP item lines and one category heading per
                    ' print group.
                    For Each line In m_CollLines

                        Select Case line.KPLineType
                            Case cPrintDocLine.eKPLineType.eHeader
                                arrKPHeadersEachItem.Add(line)
                            Case cPrintDocLine.eKPLineType.eFooter
                                arrKPFootersEachItem.Add(line)
                            Case cPrintDocLine.eKPLineType.eNone
                        End Select

                        Select Case line.LineType
                            Case cPrintDocLine.eLineType.eDefault
                            Case cPrintDocLine.eLineType.eBlankLine
                            Case cPrintDocLine.eLineType.eKPClerkAndTime
                            Case cPrintDocLine.eLineType.eKPItemLine
                                arrKPTickets_EachItem.Add(line)
                            Case cPrintDocLine.eLineType.eTableLine
                            Case cPrintDocLine.eLineType.eCoversLine
                            Case cPrintDocLine.eLineType.eBillNoLine
                            Case cPrintDocLine.eLineType.eSeatAreaLine
                            Case cPrintDocLine.eLineType.eKPFooterLine
                            Case cPrintDocLine.eLineType.eCorrectionRefundLine
                            Case cPrintDocLine.eLineType.eOtherTotalLine
                            Case cPrintDocLine.eLineType.eAddTextWrapLine
                            Case cPrintDocLine.eLineType.eImage
                            Case cPrintDocLine.eLineType.eQRCode
                            Case cPrintDocLine.eLineType.eFullDashesLine
                            Case cPrintDocLine.eLineType.ePartDashesLine
                            Case cPrintDocLine.eLineType.ePrintTestLine
                            Case cPrintDocLine.eLineType.eFixed16ThenValue
                            Case cPrintDocLine.eLineType.eGarlarexVoucher
                            Case cPrintDocLine.eLineType.eTrackNumberLine
                            Case cPrintDocLine.eLineType.eTabLine
                            Case cPrintDocLine.eLineType.eWebOrderLine
                            Case cPrintDocLine.eLineType.eRoomNoLine
                            Case cPrintDocLine.eLineType.eRollNextLabel
                            Case cPrintDocLine.eLineType.ePLULabelTextLine
                            Case cPrintDocLine.eLineType.ePluLabelDescPriceLine
                            Case cPrintDocLine.eLineType.eDeliveryLocationLine
                            Case cPrintDocLine.eLineType.eKPCategoryLine

                                ' The first category line seen for a print group is kept; Continue
                                ' For skips later ones without replacing it.
                                If arrCatHd_EachItem.ContainsKey(line.PrintGroup) Then
                                    Continue For
                                End If

                                arrCatHd_EachItem.Add(line.PrintGroup, line)
                        End Select

                    Next

                    Dim bIs1stItem As Boolean = True
                    If arrKPTickets_EachItem.Count > 0 Then
                        Dim oKP_CatHead As cPrintDocLine

                        For Each line In arrKPTickets_EachItem
                            ' At the start of each ticket come the feed lines, the header lines,
                            ' and the category heading for the opening item's print group if one
                            ' was collected. objPrinterRec exists here because bCutAfterEachItem
                            ' is only set from it.
                            If bIs1stItem Then
                                If (objPrinterRec.m_iFeedLines > 0) Then
                                    AddToArray(LineFeed(objPrinterRec.m_iFeedLines), arrData)
                                End If

                                ' Print the Ticket Header Sequence
                                For Each line2 As cPrintDocLine In arrKPHeadersEachItem
                                    FormatLineToArray(arrData, line2, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty_KP, iLabelCounter, iYpos)
                                Next

                                If arrCatHd_EachItem.Count > 0 Then

                                    If arrCatHd_EachItem.ContainsKey(line.PrintGroup) Then
                                        oKP_CatHead = arrCatHd_EachItem.Item(line.PrintGroup)

                                        If Not oKP_CatHead Is Nothing Then
                                            ' Print SubCategory in here
                                            FormatLineToArray(arrData, oKP_CatHead, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty_KP, iLabelCounter, iYpos)

                                        End If
                                    End If
                                End If

                                bIs1stItem = False
                            End If

                            FormatLineToArray(arrData, line, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty_KP, iLabelCounter, iYpos)

                            ' A corrected item is followed by the lines OutPutCorrectionRefund
                            ' builds for it, formatted in the same way.
                            If line.ErrorCorrected Then
                                Dim arrLines As New ArrayList

                                OutPutCorrectionRefund(line, arrLines)

                                If arrLines.Count > 0 Then
                                    For Each line2 As cPrintDocLine In arrLines
                                        FormatLineToArray(arrData, line2, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty_KP, iLabelCounter, iYpos)
                                    Next
                                End If
                            End If


                            ' LastCondiment closes the ticket, and resetting bIs1stItem makes the
                            ' next item open a new one with feed and headers. Items after the
                            ' final LastCondiment line get no footer or cut.
                            If line.LastCondiment Then
                                ' Print the Ticket Footer Sequence
                                For Each line2 As cPrintDocLine In arrKPFootersEachItem
                                    FormatLineToArray(arrData, line2, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty_KP, iLabelCounter, iYpos)
                                Next
                                AddToArray(FeedAndPartialCut(objPrinterRec, objPrinterConfig), arrData)
                                bIs1stItem = True
                            End If

                        Next
                    End If

                Else

                    ' Plain mode: every document line, of any type, is formatted in order, with
                    ' iTotalQty (condiments included) as the item count.
                    For Each line In m_CollLines
                        '*****20070718****************Print Item*******************
                        FormatLineToArray(arrData, line, objCodePageRec, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrintChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, WebOrderNamePrintFlags, iLineNo, iTotalQty, iLabelCounter, iYpos)
                        '*****20070718****************Print Item*******************
                    Next
                End If
            End If

            ' Trailing cut: skipped for label printers and after a grouped path has already cut
            ' per ticket. A slip printer gets its own feed sequence. Template output still reaches
            ' this point and receives the final cut.
            If Not bIsLabel Then
                If Not bKPHasPrintedGrouped Then
                    If PageMode Then
                        AddToArray(PrintPageMode(objPrinterRec), arrData)
                    End If
                    If WantFeedAndCut Then
                        If Not objPrinterConfig Is Nothing AndAlso objPrinterConfig.SlipPrinter Then
                            ' Feed and cut for Slipmate
                            If bWantSpecialPrintChars Then
                                AddToArray(SlipFeedArray, arrData)
                            End If
                        Else
                            If bWantSpecialPrintChars Then
                                AddToArray(FeedAndPartialCut(objPrinterRec, objPrinterConfig), arrData)
                            End If
                        End If
                    End If

                End If
            End If
        End If


        ' The end sequence is added in every mode but only when some data was produced, so an
        ' empty voucher print returns Nothing.
        If Not arrData Is Nothing Then
            AddToArray(EndPrintArray(objPrinterRec), arrData)
        End If

        Return arrData

    End Function


    ''' <summary>
    ''' Formats one document line and appends each text line it yields to arrData, growing the array
    ''' by that line's length. The counters are taken by reference, so changes made during
    ''' formatting can reach PrintArray's own variables. An eRawNoConvert line is copied as Asc
    ''' codes without AscEX, and CByte raises an overflow for any code outside 0 to 255.
    ''' </summary>
    Private Sub FormatLineToArray(ByRef arrData() As Byte, ByVal PrintLine As cPrintDocLine, _
    ByVal objCodePage As EposDatabase.cPrinters.cCodePageRec, _
    ByVal objPrinterRec As EposDatabase.cPrintersRec, _
    ByVal objPrinterConfig As cPrinterConfig, _
    ByVal iCopyCount As Integer, _
    ByVal bWantSpecialPrinterChars As Boolean, _
    ByVal eEndmarker As cPrintDocument.eFormatLineEndMarker, _
    ByVal bHidePrices As Boolean, _
    ByVal szWeightString As String, _
    ByRef bWasRed As Boolean, _
    ByVal lBillNo As Long, ByVal bPrintBillNo As Boolean, _
    ByVal szTrackName As String, _
    ByVal bPrintTrackName As Boolean, _
    ByVal lWebOrderNo As Long, _
    ByVal szWebOrderDisplayNo As String, _
    ByVal szWebOrderName As String, _
    ByVal szWebOrderPhone As String, _
    ByVal arrKPTicketHeaders As ArrayList, _
    ByVal arrKPTicketFooters As ArrayList, _
    ByVal iWebOrderNamePrintFlags As Integer, ByRef iLineNo As Integer, ByVal iMaxItems As Integer, ByRef iLabelCounter As Integer, ByRef iYpos As Integer)


        Dim cFL As cPrintDocLine.cFormatLine = PrintLine.FormatLine(objCodePage, objPrinterRec, objPrinterConfig, iCopyCount, bWantSpecialPrinterChars, cPrintDocument.eFormatLineEndMarker.eCr, HidePrices, WeightString, bWasRed, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, arrKPTicketHeaders, arrKPTicketFooters, iWebOrderNamePrintFlags, iLineNo, iMaxItems, iLabelCounter, PrintTicketCounterOnLabels, iYpos)

        Dim i As Integer

        For Each szLine As String In cFL.GetLines
            ' On the first text line, i stays 0 and the array is created at exactly that size;
            ' after that, writing starts at the old length.
            If arrData Is Nothing Then
                ReDim arrData(szLine.Length - 1)
            Else
                i = arrData.Length
                ReDim Preserve arrData(i + szLine.Length - 1)
            End If

            If PrintLine.LineType = cPrintDocLine.eLineType.eRawNoConvert Then
                For Each c As Char In szLine
                    arrData(i) = CByte(Asc(c))
                    i += 1
                Next
            Else
                ' LineToBytes moves i past the bytes it wrote, although i is taken from the array
                ' length again for the next line.
                LineToBytes(objCodePage, objPrinterRec, szLine, arrData, i)
            End If

        Next


    End Sub

    ''' <summary>
    ''' Writes one AscEX byte per character starting at lPos and leaves lPos just after the last
    ''' byte. The caller must already have sized arrData to fit, and a Nothing string writes
    ''' nothing.
    ''' </summary>
    Private Sub LineToBytes(ByVal objCodePage As EposDatabase.cPrinters.cCodePageRec, _
    ByVal objPrinterRec As EposDatabase.cPrintersRec, _
    ByVal szLine As String, _
    ByRef arrData() As Byte, _
    ByRef lPos As Integer)

        If Not szLine Is Nothing Then
            For Each c As Char In szLine
                ' The arrBytes function will handle any conversion required for 8 bit printers and so on for international 
                ' character conversion

                arrData(lPos) = AscEX(c, objPrinterRec)
                lPos += 1
            Next
        End If

    End Sub


    ' Properties

    Public WriteOnly Property AddLine() As cPrintDocLine
        Set(ByVal Value As cPrintDocLine)
            ' Assigning a line hands it to AddPrintDocLine rather than adding it to m_CollLines
            ' directly.
            AddPrintDocLine(Value)
        End Set
    End Property

    Public ReadOnly Property PrintDocLines() As ArrayList
        Get
            ' Returns the document's own m_CollLines list rather than a copy, so any change a
            ' caller makes to it alters what PrintArray prints.
            Return m_CollLines
        End Get
    End Property


End Class
