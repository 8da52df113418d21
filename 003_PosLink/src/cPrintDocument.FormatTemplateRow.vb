' Turns receipt-design template rows into printable text, and answers two small questions the
' print path asks. FormatTemplateRow places each column of a row at its designed character
' position, fills the gaps with spaces and passes each column's text to cPrintDocLine.FormatCol.
' Header and footer rows print once. The item, transaction-info, items-line, tax and media zones
' repeat their block of template rows once for each entry in the matching member array, then
' report the block's last row back through lTemplateRow. bWasRed, iLineNo and iYpos are passed by
' reference to every FormatCol call, so whatever it changes in them carries on to the next column
' and back to the caller. KPPrint scans m_CollLines for an eKPItemLine, and AscEX reduces a
' character to one byte through the printer's encoding.
Imports System.Drawing.Printing

Imports EposDatabase.cPrinters
Imports EposDatabase.cZPL

Imports EposDatabase.EposPrivilege

Partial Public Class cPrintDocument

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Returns the text for one template row, or for a whole repeating zone, with the terminator in
    ''' sPaperCut after each output line. lTemplateRow is both input and output. For repeating zones
    ''' it arrives as the first row of the block and leaves as the block's last row. For other zones
    ''' it is left unchanged.
    ''' </summary>
    Private Function FormatTemplateRow(objCodePage As EposDatabase.cPrinters.cCodePageRec, objPrinterRec As EposDatabase.cPrintersRec, collRows As EposDatabase.cCollection, objPrinterConfig As PosLink.cPrinterConfig, objHeadRec As EposDatabase.cReceiptDesignHeadRec, objRowRec As EposDatabase.cReceiptDesignRowRec, ByRef lTemplateRow As Integer, bWantSpecialPrinterChars As Boolean, ByRef bWasRed As Boolean, ByRef iLineNo As Integer, ByRef iYpos As Integer) As String
        Dim objDocLine As New cPrintDocLine
        Dim objLineRec As EposDatabase.cReceiptDesignRec

        Dim strLine As String = String.Empty, strColMatch As String = String.Empty

        Dim i As Integer
        Dim iTextAlign As cPrintDocLine.enumJustify

        Dim bBold As Boolean

        Dim iPosition As Integer, strTemp As String
        Dim iPos As Integer

        Dim str2 As String

        ' The character height is worked out once from the printer config and given to every
        ' FormatCol call, so all columns produced by one call share the same height.
        Dim iThisHeight As Integer = objDocLine.CharHeight(objPrinterConfig)
        Dim sPaperCut As String = String.Empty

        ' ZPL output gets no separator, so its lines are joined directly. Every other case,
        ' including a missing config, ends each output line with a line feed.
        If objPrinterConfig Is Nothing OrElse objPrinterConfig.PrintType <> cPrinterConfig.ePrintType.eZPL Then
            sPaperCut = vbLf
        End If

        ' The zone chosen here decides the branch, and objRowRec's zone is also what indexes the
        ' zone-height array in the repeating branches.
        Dim iRow As Integer = objRowRec.Zone

        Select Case iRow
            Case eReceiptDesignRec.eZone.eHeaders, eReceiptDesignRec.eZone.eFooters  'Header or Footer Row
                If Not objRowRec Is Nothing Then

                    ' A header or footer row formats just this one row, always with data index 0, so it
                    ' never repeats.
                    For Each objLineRec In objRowRec.Details.Items

                        strColMatch = GetColMatch(objLineRec, 0)

                        ' Only an exact match counts as bold: a style such as Bold Or Italic is
                        ' not equal to FontStyle.Bold, so it prints as not bold.
                        If objLineRec.m_eFontStyle = FontStyle.Bold Then
                            bBold = True
                        Else
                            bBold = False
                        End If

                        ' Center maps to centre and Far to right. Near, and any other value, falls
                        ' to left.
                        Select Case objLineRec.m_eJustification
                            Case StringAlignment.Center
                                iTextAlign = cPrintDocLine.enumJustify.eCentre

                            Case StringAlignment.Far
                                iTextAlign = cPrintDocLine.enumJustify.eRight

                            Case Else
                                iTextAlign = cPrintDocLine.enumJustify.eLeft
                        End Select

                        ' iPos is the position just after the previous field's designed end.
                        ' Example: a field at column 4 of width 10 gets 4 spaces and moves iPos to
                        ' 14, and a next field at column 20 then gets 6 spaces. A field starting
                        ' at or before iPos gets no padding, so fields land in place only when
                        ' Details lists them left to right without overlap.
                        If iPos < objLineRec.m_lCol Then

                            iPosition = (objLineRec.m_lCol - iPos)
                            strTemp = String.Empty
                            strTemp = strTemp.PadRight(iPosition, " "c)
                            str2 += strTemp

                        End If

                        ' iPos follows the designed field end, not the length of the text
                        ' FormatCol returned, so padding is counted from design positions even
                        ' when that text holds printer control characters.
                        iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                        ' The leading 1 and the False flags are fixed for every template column.
                        ' bWasRed, iLineNo and iYpos go in ByRef, so any change FormatCol makes to
                        ' them reaches later columns and the caller.
                        str2 += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                    Next

                End If
                ' All the row's columns make up a single output line.
                strLine = strLine & str2 & sPaperCut
            ' Item zone: the block is repeated once for each entry in m_arrHeaders.
            Case eReceiptDesignRec.eZone.eItem 'Item Lines

                Dim iNextLine As Integer

                ' iNextLine is the block's last template row. Zone heights are stored zero-based,
                ' hence Zone - 1. Example: lTemplateRow 7 with height 3 gives 9, so rows 7, 8 and
                ' 9 form the block.
                iNextLine = (lTemplateRow + objHeadRec.m_arrZoneHeights(objRowRec.Zone - 1) - 1)

                ' The outer loop runs over data entries and the inner loop over template rows.
                ' With 2 entries and rows 7 to 9, the output is rows 7, 8, 9 for entry 0, then 7,
                ' 8, 9 for entry 1: six lines. An empty array prints nothing, but lTemplateRow is
                ' still moved to the block's end.
                For i2 = 0 To m_arrHeaders.Count - 1
                    iPos = 0

                    For i = lTemplateRow To iNextLine
                        strTemp = String.Empty
                        ' Rows are keyed by their number as text. Reusing objRowRec does not reach
                        ' the caller, because the parameter is ByVal.
                        objRowRec = collRows.Item(i.ToString())
                        ' A row that is not found still adds an empty line plus terminator further
                        ' down, so the block keeps its full height in the output.
                        If Not objRowRec Is Nothing Then
                            ' Each template row becomes its own output line, so its padding starts
                            ' again from column 0.
                            iPos = 0
                            For Each objLineRec In objRowRec.Details.Items

                                ' The data index i2 picks which entry's value this column shows,
                                ' unlike header and footer rows, which always use 0.
                                strColMatch = GetColMatch(objLineRec, i2)

                                If objLineRec.m_eFontStyle = FontStyle.Bold Then
                                    bBold = True
                                Else
                                    bBold = False
                                End If

                                Select Case objLineRec.m_eJustification
                                    Case StringAlignment.Center
                                        iTextAlign = cPrintDocLine.enumJustify.eCentre

                                    Case StringAlignment.Far
                                        iTextAlign = cPrintDocLine.enumJustify.eRight

                                    Case Else
                                        iTextAlign = cPrintDocLine.enumJustify.eLeft
                                End Select

                                If iPos < objLineRec.m_lCol Then

                                    iPosition = (objLineRec.m_lCol - iPos)
                                    str2 = String.Empty
                                    str2 = str2.PadRight(iPosition, " "c)
                                    strTemp += str2

                                End If

                                iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                                strTemp += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                            Next

                        End If 'if ending row is nothing

                        ' One output line is added per template row per entry, whether or not the
                        ' row had any columns.
                        strLine = strLine & strTemp & sPaperCut
                    Next

                Next

                ' Hands back the block's last row number (9 in the example above) through the
                ' ByRef lTemplateRow.
                lTemplateRow = iNextLine

            ' Transaction-info zone: same layout as the item zone, repeated once for each entry in
            ' m_arrTransInfo.
            Case eReceiptDesignRec.eZone.eTransInfo

                Dim iNextLine As Integer

                ' Same block-end calculation as the item zone, from this zone's height.
                iNextLine = (lTemplateRow + objHeadRec.m_arrZoneHeights(objRowRec.Zone - 1) - 1)

                ' One pass of the block per transaction-info entry. None means no output, but the
                ' row index still advances.
                For i2 = 0 To m_arrTransInfo.Count - 1
                    iPos = 0

                    For i = lTemplateRow To iNextLine
                        strTemp = String.Empty
                        objRowRec = collRows.Item(i.ToString())
                        If Not objRowRec Is Nothing Then
                            iPos = 0
                            For Each objLineRec In objRowRec.Details.Items

                                strColMatch = GetColMatch(objLineRec, i2)

                                If objLineRec.m_eFontStyle = FontStyle.Bold Then
                                    bBold = True
                                Else
                                    bBold = False
                                End If

                                Select Case objLineRec.m_eJustification
                                    Case StringAlignment.Center
                                        iTextAlign = cPrintDocLine.enumJustify.eCentre

                                    Case StringAlignment.Far
                                        iTextAlign = cPrintDocLine.enumJustify.eRight

                                    Case Else
                                        iTextAlign = cPrintDocLine.enumJustify.eLeft
                                End Select

                                If iPos < objLineRec.m_lCol Then

                                    iPosition = (objLineRec.m_lCol - iPos)
                                    str2 = String.Empty
                                    str2 = str2.PadRight(iPosition, " "c)
                                    strTemp += str2

                                End If

                                iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                                strTemp += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                            Next

                        End If 'if ending row is nothing

                        strLine = strLine & strTemp & sPaperCut
                    Next

                Next

                lTemplateRow = iNextLine

            ' Items-line zone: the same block repetition, driven by m_arrItemLines.
            Case eReceiptDesignRec.eZone.eItemsLine 'Item Lines

                Dim iNextLine As Integer

                iNextLine = (lTemplateRow + objHeadRec.m_arrZoneHeights(objRowRec.Zone - 1) - 1)

                ' One pass of the block per entry in m_arrItemLines.
                For i2 = 0 To m_arrItemLines.Count - 1
                    iPos = 0

                    For i = lTemplateRow To iNextLine
                        strTemp = String.Empty
                        objRowRec = collRows.Item(i.ToString())
                        If Not objRowRec Is Nothing Then
                            iPos = 0
                            For Each objLineRec In objRowRec.Details.Items

                                strColMatch = GetColMatch(objLineRec, i2)

                                If objLineRec.m_eFontStyle = FontStyle.Bold Then
                                    bBold = True
                                Else
                                    bBold = False
                                End If

                                Select Case objLineRec.m_eJustification
                                    Case StringAlignment.Center
                                        iTextAlign = cPrintDocLine.enumJustify.eCentre

                                    Case StringAlignment.Far
                                        iTextAlign = cPrintDocLine.enumJustify.eRight

                                    Case Else
                                        iTextAlign = cPrintDocLine.enumJustify.eLeft
                                End Select

                                If iPos < objLineRec.m_lCol Then

                                    iPosition = (objLineRec.m_lCol - iPos)
                                    str2 = String.Empty
                                    str2 = str2.PadRight(iPosition, " "c)
                                    strTemp += str2

                                End If

                                iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                                strTemp += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                            Next

                        End If 'if ending row is nothing

                        strLine = strLine & strTemp & sPaperCut
                    Next

                Next

                lTemplateRow = iNextLine

            ' Tax zone: the same block repetition, driven by m_arrTaxLines.
            Case eReceiptDesignRec.eZone.eTaxLine
                Dim iNextLine As Integer

                iNextLine = (lTemplateRow + objHeadRec.m_arrZoneHeights(objRowRec.Zone - 1) - 1)

                ' One pass of the block per tax entry. With no tax entries the zone prints
                ' nothing.
                For i2 = 0 To m_arrTaxLines.Count - 1
                    iPos = 0

                    For i = lTemplateRow To iNextLine
                        strTemp = String.Empty
                        objRowRec = collRows.Item(i.ToString())

                        If Not objRowRec Is Nothing Then
                            iPos = 0

                            For Each objLineRec In objRowRec.Details.Items

                                strColMatch = GetColMatch(objLineRec, i2)

                                If objLineRec.m_eFontStyle = FontStyle.Bold Then
                                    bBold = True
                                Else
                                    bBold = False
                                End If

                                Select Case objLineRec.m_eJustification
                                    Case StringAlignment.Center
                                        iTextAlign = cPrintDocLine.enumJustify.eCentre

                                    Case StringAlignment.Far
                                        iTextAlign = cPrintDocLine.enumJustify.eRight

                                    Case Else
                                        iTextAlign = cPrintDocLine.enumJustify.eLeft
                                End Select

                                If iPos < objLineRec.m_lCol Then

                                    iPosition = (objLineRec.m_lCol - iPos)
                                    str2 = String.Empty
                                    str2 = str2.PadRight(iPosition, " "c)
                                    strTemp += str2

                                End If

                                iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                                strTemp += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                            Next

                        End If 'if ending row is nothing

                        strLine = strLine & strTemp & sPaperCut
                    Next

                Next

                lTemplateRow = iNextLine
            ' Media zone: the same block repetition, driven by m_arrMediaLines.
            Case eReceiptDesignRec.eZone.eMedia

                Dim iNextLine As Integer
                iNextLine = (lTemplateRow + objHeadRec.m_arrZoneHeights(objRowRec.Zone - 1) - 1)

                ' One pass of the block per media entry.
                For i2 = 0 To m_arrMediaLines.Count - 1
                    iPos = 0

                    For i = lTemplateRow To iNextLine
                        strTemp = String.Empty
                        objRowRec = collRows.Item(i.ToString())

                        If Not objRowRec Is Nothing Then
                            iPos = 0
                            For Each objLineRec In objRowRec.Details.Items

                                strColMatch = GetColMatch(objLineRec, i2)

                                If objLineRec.m_eFontStyle = FontStyle.Bold Then
                                    bBold = True
                                Else
                                    bBold = False
                                End If

                                Select Case objLineRec.m_eJustification
                                    Case StringAlignment.Center
                                        iTextAlign = cPrintDocLine.enumJustify.eCentre

                                    Case StringAlignment.Far
                                        iTextAlign = cPrintDocLine.enumJustify.eRight

                                    Case Else
                                        iTextAlign = cPrintDocLine.enumJustify.eLeft
                                End Select

                                If iPos < objLineRec.m_lCol Then

                                    iPosition = (objLineRec.m_lCol - iPos)
                                    str2 = String.Empty
                                    str2 = str2.PadRight(iPosition, " "c)
                                    strTemp += str2

                                End If

                                iPos = objLineRec.m_lCol + objLineRec.m_lWidth

                                strTemp += objDocLine.FormatCol(1, objPrinterRec, objPrinterConfig, strColMatch, objLineRec.m_lWidth, iTextAlign, objLineRec.m_bDblWidth, objLineRec.m_bDblHeight, bBold, False, False, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iThisHeight, False)

                            Next

                        End If 'if ending row is nothing

                        strLine = strLine & strTemp & sPaperCut
                    Next

                Next

                lTemplateRow = iNextLine
            ' Any other zone produces no text and leaves lTemplateRow unchanged.
            Case Else

        End Select

        ' An empty string is returned when the zone matched no branch.
        Return strLine
    End Function

    ''' <summary>
    ''' True as soon as any document line has type eKPItemLine, and False for an empty m_CollLines.
    ''' The lines are rescanned on every read.
    ''' </summary>
    Private ReadOnly Property KPPrint As Boolean
        Get
            For Each objLine As cPrintDocLine In m_CollLines
                If objLine.LineType = PosLink.cPrintDocLine.eLineType.eKPItemLine Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns one byte for chData. m_objCusomEncoding is used first when it is set. Otherwise the
    ''' byte is the first byte the printer's encoding gives, and with no printer encoding it falls
    ''' back to Asc.
    ''' </summary>
    Private Function AscEX(chData As Char, objPrinterRec As EposDatabase.cPrintersRec) As Byte  'Odd things happen with the python symbol. Some printers struggle to print it

        Dim objEncoding As System.Text.Encoding

        'retrieve the required encoding object as required
        objEncoding = GetEncoding(objPrinterRec)

        'checks that the current printer object does have an encoding object - there may not as the default thermal receipt printer did not exist for older databases
        If Not objEncoding Is Nothing Then

            ' l_lResult starts at 0, so an exception below or an empty byte array makes the
            ' function return 0.
            Dim l_lResult As Byte

            Try

                ' The custom encoding takes precedence over the printer's encoding whenever it is
                ' present.
                If Not m_objCusomEncoding Is Nothing Then
                    l_lResult = m_objCusomEncoding.GetASCII(chData)
                Else

                    ' A character that encodes to several bytes keeps only its first byte. For
                    ' example, a two-byte result returns just the lead byte.
                    Dim bytSample() As Byte = objEncoding.GetBytes(chData)
                    Dim lLen As Integer = bytSample.Length

                    If lLen >= 1 Then
                        ' This encodes the character a second time. The value is the same as
                        ' bytSample(0).
                        l_lResult = objEncoding.GetBytes(chData)(0)
                    End If
                End If

            Catch ex As Exception

            End Try

            'this issue is with the python printers and the special square, it converts to a ?
            If l_lResult = Asc("?") And chData <> "?" Then

            End If

            ' Returns 0 when the encoding step threw, because the exception is swallowed.
            Return l_lResult

        Else
            Try
                ' Asc gives the character's code under the current code page. If this throws, the
                ' exception is swallowed and the function ends without a Return, so it yields 0.
                Return Asc(chData)
            Catch ex As Exception

            End Try
        End If


    End Function

End Class
