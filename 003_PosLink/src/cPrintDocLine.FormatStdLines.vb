' Turns one print document line into printer-ready strings for the configured print type, either
' ZPL label commands or escape-sequence receipt output. FormatStdLines picks a path by m_LineType:
' barcodes go through GetBarCodeType, dash lines and plain columns through FormatCol, wrapped item
' descriptions through SplitLine, and images, QR codes and cutter commands through their own
' builders. Results come back through the ByRef szLine1 and szLine2, while iYpos, iLineNo,
' iCharHeight and bWasRed are passed by reference through the builders so later output sees the
' position and colour state left by earlier output. Unless a branch marks the line as finished,
' szLine1 is then padded to the printer width and given the requested end marker.
Imports System.ServiceProcess
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports EposDatabase
Imports EposComms
Imports EposWebComms

Partial Public Class cPrintDocLine

    ''
    ' Return a String that contains the code to print the passed Barcode.
    '
    ' Parameters:-
    ' eBarCodeType : Type of Barcode to print (Uses same values as Printer (30 = Etc).
    ' szBarCode : String
    '
    ' Returns string ie to pass to printer
    '#
    ' Variant     | Date      | Change
    ' ----------------------------------------------------------------------------
    ' 2.2.0.0     | 05/07/12  | Eos Support for Var2, Var3
    ' 1.5.1.4     | 05/12/05  | Proper fix of print barcode not eJustify = eCentre
    '#
    Private Function GetBarCodeType(ByVal objPrinterRec As cPrintersRec, ByVal eBarCodeType As cPrintDocument.eBarcodePrintType2, ByVal szBarCode As String, ByVal iBarCodeHeight As Integer, ByVal iBarCodeWidth As Integer, ByVal objConfig As cPrinterConfig, ByVal eJustify As cPrintDocLine.enumJustify, ByRef iYPos As Integer) As String

        ' Stays empty, and iYPos is left unchanged, when the barcode text is null or empty or when
        ' a ZPL printer is given a type with no mapping below.
        Dim sPrintedLine As String = String.Empty
        ' In the escape-sequence branch the enum value is sent unchanged as the barcode type byte,
        ' so eBarcodePrintType2 values must be the numbers the printer expects.
        Dim eint As Integer = CInt(eBarCodeType)
        Dim szBarcodeType As String

        If ((szBarCode IsNot Nothing) AndAlso (szBarCode.Length > 0)) Then

            ' ZPL printers get positioned field commands driven by iYPos; every other print type
            ' falls to the escape-sequence branch, which prints at the printer's current position
            ' and leaves iYPos alone.
            Select Case objConfig.PrintType

                Case cPrinterConfig.ePrintType.eZPL

                    szBarcodeType = String.Empty
                    ' Maps each supported type to its ZPL barcode command letters; any other type
                    ' leaves the string empty, so no barcode is produced.
                    Select Case eBarCodeType
                        Case cPrintDocument.eBarcodePrintType2.UPCA
                            szBarcodeType = "BU"
                        Case cPrintDocument.eBarcodePrintType2.UPCE
                            szBarcodeType = "B9"
                        Case cPrintDocument.eBarcodePrintType2.EAN13
                            szBarcodeType = "BE"
                        Case cPrintDocument.eBarcodePrintType2.EAN8
                            szBarcodeType = "B8"
                        Case cPrintDocument.eBarcodePrintType2.CODE39
                            szBarcodeType = "B3"
                        Case cPrintDocument.eBarcodePrintType2.ITF
                            szBarcodeType = "B2"
                        Case cPrintDocument.eBarcodePrintType2.CODABAR
                            szBarcodeType = "BK"
                        Case cPrintDocument.eBarcodePrintType2.CODE128
                            szBarcodeType = "BC"
                        Case cPrintDocument.eBarcodePrintType2.CODE93
                            szBarcodeType = "BA"
                    End Select

                    If (szBarcodeType.Length > 0) Then

                        Dim dblWidth As Double = objConfig.CharWidth - 6
                        Dim iMaxBarcodeWidth As Integer = CInt((objConfig.MaxWidth * dblWidth))
                        Dim arrCommands As New ArrayList

                        ' ZPL barcode, e.g.
                        '^FO10,40
                        '^BY2
                        '^BCN,100,Y,N,N
                        '^FD123456890^FS

                        arrCommands.Add("^FO10," & iYPos)
                        ' Field origin at x 10 and the current y, module width 2, then the barcode
                        ' command with normal orientation and a fixed height of 100 dots, so
                        ' iBarCodeHeight, iBarCodeWidth and eJustify have no effect on this path.
                        arrCommands.Add("^BY2")
                        arrCommands.Add("^" & szBarcodeType & "N,100,Y,N,N")
                        arrCommands.Add("^FD" & szBarCode)
                        arrCommands.Add("^FS")

                        ' The commands are joined with no separator, since each ZPL command is
                        ' delimited by its leading caret.
                        For Each szCommand As String In arrCommands
                            sPrintedLine &= szCommand
                        Next

                        ' Moves the shared y position down by four character heights so the next
                        ' field starts below the barcode, e.g. CharHeight 30 advances iYPos by
                        ' 120.
                        iYPos += (objConfig.CharHeight * 4)

                    End If

                Case Else

                    ' Centring is switched on only around the barcode and switched back off after
                    ' the terminating byte, so following text is not left centred.
                    If eJustify = cPrintDocLine.enumJustify.eCentre Then
                        sPrintedLine &= (Chr(27) & "a" & Chr(1))
                    End If

                    ' Height and width are each sent as a single byte via Chr, so values of 255 or
                    ' more are not sent and the printer keeps whatever setting it already had.
                    If (iBarCodeHeight < 255) Then
                        sPrintedLine &= (Chr(29) & "h" & Chr(iBarCodeHeight))
                    End If
                    If (iBarCodeWidth < 255) Then
                        sPrintedLine &= (Chr(29) & "w" & Chr(iBarCodeWidth))
                    End If

                    sPrintedLine &= (Chr(29) & "H" & Chr(2))  ' Print narrowly

                    ' GS k m d1...dk NUL
                    ' Print bar code. You cannot specify home or an absolute position with this command
                    sPrintedLine &= Chr(29)
                    sPrintedLine &= "k"

                    ' After the type byte come the data length as one byte, the data and a zero
                    ' byte, e.g. "12345678" is preceded by a length byte of 8.
                    sPrintedLine &= Chr(eint)

                    sPrintedLine &= Chr(szBarCode.Length)
                    sPrintedLine &= szBarCode

                    sPrintedLine &= Chr(0)

                    If eJustify = cPrintDocLine.enumJustify.eCentre Then
                        sPrintedLine &= (Chr(27) & "a" & Chr(0))
                    End If

            End Select

        End If
        Return sPrintedLine
    End Function


    ''' <summary>
    ''' Used for line spacing: the config's CharHeight, or 30 when no config is passed;
    ''' FormatStdLines doubles this when any column of the line is double height.
    ''' </summary>
    Public Function CharHeight(ByVal objPrinterConfig As cPrinterConfig) As Integer
        '
        ' return the (max) height of any char in this printdocline for printernum iprinter
        '
        Dim iCharHeight As Integer = 30

        ' Set the character Height from the PrinterConfig object.
        If objPrinterConfig IsNot Nothing Then
            iCharHeight = objPrinterConfig.CharHeight
        End If

        Return iCharHeight

    End Function

    Private Sub FormatStdLines(ByVal objCodePage As cPrinters.cCodePageRec, ByVal objPrinterRec As cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, ByRef szLine1 As String, ByRef szLine2 As String, ByVal bWantSpecialPrinterChars As Boolean, ByRef bWasRed As Boolean, ByVal szWeightString As String, ByVal bHidePrices As Boolean, ByVal iCopyCount As Int32, ByVal eEndmarker As cPrintDocument.eFormatLineEndMarker, ByRef iLineNo As Int32, ByRef iYpos As Integer, ByRef iCharHeight As Integer)
        '
        ' Variant     | Date      | Change
        ' --------------------------------
        ' 1.1.0.91    | 25/01/07  | Handle Align Centre on Printing a Barcode
        ' 1.5.6.2     | 26/09/08  | m_bDoubleHeight
        Dim iw As Integer = 0

        Dim szBarcodeType As cPrintDocument.eBarcodePrintType2
        Dim iBarcodeType As Integer
        Dim dlenCol2 As Integer
        Dim szItemWeight As String
        Dim szItemAlpha2 As String = String.Empty
        Dim szCol2 As String = String.Empty
        Dim lenCol2 As Double = 0
        Dim bPrintedLine As Boolean = False
        Dim iColWidth As Integer
        Dim szCols As String = String.Empty
        Dim style As System.Drawing.FontStyle = FontStyle.Regular
        Dim szNL As String = String.Empty


        ' Doubled at most once however many columns are double height, e.g. a config height of 24
        ' with two double-height columns gives 48; the ByRef value is passed to every FormatCol
        ' call and back to the caller.
        iCharHeight = CharHeight(objPrinterConfig)
        If m_Colls IsNot Nothing Then
            For i As Integer = 0 To m_Colls.Length - 1
                If (m_Colls(i) IsNot Nothing) Then
                    If m_Colls(i).bDoubleHeight Then
                        iCharHeight *= 2
                        Exit For
                    End If
                End If
            Next
        End If

        ' ZPL output gets no line feed because each field carries its own position; all other
        ' printers, and a missing config, use LF. szNL is also what the eCr end marker appends.
        If objPrinterConfig IsNot Nothing Then

            Select Case objPrinterConfig.PrintType
                Case cPrinterConfig.ePrintType.eZPL
                    szNL = String.Empty

                Case Else
                    szNL = vbLf

            End Select
        Else
            szNL = vbLf

        End If

        ' Branches that set bPrintedLine produce a finished string and skip the padding and end
        ' marker at the bottom; the others leave szLine1 to be padded and terminated there.
        Select Case m_LineType

            Case eLineType.eQRCode
                ' bPrintedLine is set even when the column text is empty, so a QR line without
                ' data yields no output at all rather than a blank line; m_lItemData2 is handed to
                ' Print_Qr_Code as an integer with the first column's text and justification.
                If bWantSpecialPrinterChars Then
                    bPrintedLine = True
                    If ((m_Colls IsNot Nothing) AndAlso (m_Colls.Length >= 1)) Then
                        Try
                            szCol2 = m_Colls(0).szText
                        Catch ex As Exception
                            szCol2 = String.Empty
                        End Try
                        If ((szCol2 IsNot Nothing) AndAlso (szCol2.Length > 0)) Then
                            szLine1 = Print_Qr_Code(szCol2, m_Colls(0).Justify, objPrinterRec, CInt(m_lItemData2), objPrinterConfig, iYpos)
                        End If
                    End If
                End If


            Case eLineType.eRollNextLabel
                ' Emitted whether or not special printer characters are wanted, and never padded
                ' or terminated.
                szLine1 = RollToNextLabelString(objPrinterRec, objPrinterConfig)
                bPrintedLine = True

            ' Each column's first character is repeated to fill its configured width via PadLeft,
            ' e.g. "-" at width 24 gives 24 dashes; text already at or over the width passes
            ' unchanged, and with no config the width is 0 so the text is unchanged too.
            Case eLineType.eFullDashesLine
                Dim szColChar As String
                Dim szColString As String
                For i As Integer = 0 To m_Colls.Length() - 1
                    szColChar = String.Empty
                    szColString = String.Empty

                    Try
                        szCol2 = m_Colls(i).szText
                    Catch ex As Exception
                        szCol2 = String.Empty
                    End Try

                    If (objPrinterConfig IsNot Nothing) Then
                        iColWidth = objPrinterConfig.ColWidth(m_LineType, i + 1)
                    Else
                        iColWidth = 0
                    End If

                    If ((szCol2 IsNot Nothing) AndAlso (szCol2.Length > 0)) Then
                        szColChar = Mid(szCol2, 1, 1)
                        szColString = szCol2.PadLeft(iColWidth, szColChar)
                    End If

                    szLine1 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, szColString, iColWidth, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                Next

            ' Same steps as the full dashes branch; the result differs only through ColWidth,
            ' which is looked up with this line type.
            Case eLineType.ePartDashesLine
                Dim szColChar As String
                Dim szColString As String
                For i As Integer = 0 To m_Colls.Length() - 1
                    szColChar = String.Empty
                    szColString = String.Empty

                    Try
                        szCol2 = m_Colls(i).szText
                    Catch ex As Exception
                        szCol2 = String.Empty
                    End Try

                    If (objPrinterConfig IsNot Nothing) Then
                        iColWidth = objPrinterConfig.ColWidth(m_LineType, i + 1)
                    Else
                        iColWidth = 0
                    End If

                    If ((szCol2 IsNot Nothing) AndAlso (szCol2.Length > 0)) Then
                        szColChar = Mid(szCol2, 1, 1)
                        szColString = szCol2.PadLeft(iColWidth, szColChar)
                    End If

                    szLine1 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, szColString, iColWidth, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                Next


            Case eLineType.eImage
                ' Image data comes from GetImageData using the first column's text and
                ' justification; on error or empty data szLine1 is left as it was, and the line
                ' still counts as printed so no padding or end marker is added.
                If bWantSpecialPrinterChars Then
                    bPrintedLine = True
                    If ((m_Colls IsNot Nothing) AndAlso (m_Colls.Length >= 1)) Then
                        Try
                            szCol2 = m_Colls(0).szText
                        Catch ex As Exception
                            szCol2 = String.Empty
                        End Try

                        If ((szCol2 IsNot Nothing) AndAlso (szCol2.Length > 0)) Then
                            Dim ImageData As New cImageData
                            Dim objImage As cImageData.cGetImageDataResult = ImageData.GetImageData(szCol2, m_Colls(0).Justify, objPrinterRec, objPrinterConfig, iYpos)
                            If ((Not (objImage.m_bError)) AndAlso (objImage.m_szData IsNot Nothing) AndAlso (objImage.m_szData.Length > 0)) Then
                                szLine1 = objImage.m_szData
                            End If
                        End If
                    End If
                End If

            Case eLineType.ePluLabelBarcodeLine
                If bWantSpecialPrinterChars Then
                    ' Defaults are CODE39, height 60 and the config's BarCodeWidth; m_lItemData,
                    ' m_lItemData2 and m_lItemData3 override them when above 0, above 0 and above
                    ' -1 respectively, and a failed conversion is swallowed so the default stays.
                    szBarcodeType = cPrintDocument.eBarcodePrintType2.CODE39
                    If m_lItemData > 0 Then
                        Try
                            szBarcodeType = CType(m_lItemData, Int32)
                        Catch ex As Exception
                        End Try
                    End If

                    dlenCol2 = 60
                    If objPrinterConfig IsNot Nothing Then
                        iBarcodeType = objPrinterConfig.BarCodeWidth
                    End If

                    If m_lItemData2 > 0 Then
                        Try
                            dlenCol2 = CInt(m_lItemData2)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Applied after the m_lItemData2 override, so a one-inch label always wins,
                    ' e.g. m_lItemData2 = 80 on a one-inch label still prints at height 30.
                    If objPrinterConfig IsNot Nothing Then
                        Select Case objPrinterConfig.LabelSize
                            Case cPrintersRec.eNumLabelSize.e1inchLabel
                                dlenCol2 = 30
                        End Select
                    End If

                    If (m_lItemData3 > -1) Then
                        Try
                            iBarcodeType = CInt(m_lItemData3)
                        Catch ex As Exception
                        End Try
                    End If

                    ' PLU label barcodes are not centred and mark the line printed, so no padding
                    ' or newline follows; with no config the width stays 0 unless m_lItemData3
                    ' supplies one.
                    szLine1 &= GetBarCodeType(objPrinterRec, szBarcodeType, m_Colls(0).szText, dlenCol2, iBarcodeType, objPrinterConfig, enumJustify.eNone, iYpos)

                    bPrintedLine = True
                End If


            Case eLineType.eBarCodeLine
                '
                ' assumption is that the first col contains the barcode to print
                ' other cols can contain options that can/must be set before printing
                '
                If bWantSpecialPrinterChars Then
                    ' Same defaults and overrides as the PLU label barcode, without the one-inch
                    ' label rule.
                    szBarcodeType = cPrintDocument.eBarcodePrintType2.CODE39
                    If m_lItemData > 0 Then
                        Try
                            szBarcodeType = CType(m_lItemData, Int32)
                        Catch ex As Exception
                        End Try
                    End If

                    dlenCol2 = 60
                    If objPrinterConfig IsNot Nothing Then
                        iBarcodeType = objPrinterConfig.BarCodeWidth
                    Else
                        iBarcodeType = 0
                    End If


                    If m_lItemData2 > 0 Then
                        Try
                            dlenCol2 = CInt(m_lItemData2)
                        Catch ex As Exception
                        End Try
                    End If


                    If (m_lItemData3 > -1) Then
                        Try
                            iBarcodeType = CInt(m_lItemData3)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Centred, and bPrintedLine stays false, so the barcode string is followed by
                    ' the padding and end marker below.
                    szLine1 &= GetBarCodeType(objPrinterRec, szBarcodeType, m_Colls(0).szText, dlenCol2, iBarcodeType, objPrinterConfig, enumJustify.eCentre, iYpos)
                End If

            Case eLineType.ePartialCutterLine
                '
                ' This is a maintenance Function to allow you to print a line
                ' and just issue the cutter command to cut the slip.
                ' used when you have a separate printer for small slips (1 inch so less paper wastage)
                ' and only need to cut those slips.
                ' The code is a string of bytes that are sent to the printer to cut the slip as per the printers manual.
                If bWantSpecialPrinterChars Then

                    ' Each configured byte becomes one character via Chr, giving the cutter
                    ' sequence followed by szNL; with no config or no bytes only szNL is produced,
                    ' and since bPrintedLine stays false the padding and end marker are added as
                    ' well.
                    Dim PartialCutterBytes() As Byte = Nothing
                    If (objPrinterConfig IsNot Nothing) Then
                        PartialCutterBytes = objPrinterConfig.PartialCutterBytes
                    End If

                    Dim buildString As String = String.Empty
                    If Not (PartialCutterBytes Is Nothing) Then
                        For Each [sByte] As Byte In PartialCutterBytes
                            buildString &= Chr([sByte])
                        Next
                    End If

                    szLine1 = buildString & szNL
                End If

            Case eLineType.eTotalCutterLine
                '
                ' This is a maintenance Function to allow you to print a line
                ' and just issue the cutter command to cut the slip.
                ' used when you have a separate printer for small slips (1 inch so less paper wastage)
                ' and only need to cut those slips.
                ' The code is a string of bytes that are sent to the printer to cut the slip as per the printers manual.
                If bWantSpecialPrinterChars Then


                    ' Same steps as the partial cutter, using TotalCutterBytes.
                    Dim TotalCutterBytes() As Byte = Nothing
                    If (objPrinterConfig IsNot Nothing) Then
                        TotalCutterBytes = objPrinterConfig.TotalCutterBytes
                    End If

                    Dim buildString As String = String.Empty
                    If Not (TotalCutterBytes Is Nothing) Then
                        For Each [sByte] As Byte In TotalCutterBytes
                            buildString &= Chr([sByte])
                        Next
                    End If

                    szLine1 = buildString & szNL
                End If


            Case eLineType.eRawDataLine
                '
                ' This is a Maintenance feature that lets you print exactly the
                ' data that is in the 1st column (col) to the printer.
                '
                szLine1 = m_Colls(0).szText


            Case eLineType.ePrintTestLine
                '
                ' This is a test Mode that allows you to print different line types from the
                ' DB, with no 1st col, and with just col2 onwards printed.
                '
                If (m_Colls IsNot Nothing) Then
                    Dim bPrintThisLine As Boolean = True
                    For i As Integer = 0 To m_Colls.Length - 1

                        If (objPrinterConfig IsNot Nothing) Then
                            iw = objPrinterConfig.ColWidth(m_LineType, i + 1)
                        Else
                            iw = 0
                        End If

                        bPrintThisLine = True    'always on a print test

                        If bHidePrices AndAlso IsValueLine Then
                            ' can set option to hide in DB
                            If i = 2 Then
                                bPrintThisLine = False
                            End If
                            ' but force some lines to have no price
                            Select Case m_LineType
                                Case cPrintDocLine.eLineType.eChangeLine, cPrintDocLine.eLineType.eTaxItem, cPrintDocLine.eLineType.eDRSItem, cPrintDocLine.eLineType.eTotalLine, cPrintDocLine.eLineType.eOtherTotalLine, cPrintDocLine.eLineType.eSubTotalLine
                                    bPrintThisLine = False
                            End Select
                        End If

                        If bPrintThisLine = True Then
                            szLine1 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, m_Colls(i).szText, iw, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                        End If
                    Next

                    ' For the eGARLAREXLabel print type the joined columns are wrapped in a TEXT
                    ' command at x 10 and y 20 per line number, e.g. iLineNo 3 gives y 60; an
                    ' empty line gets no command.
                    If Not (objPrinterConfig Is Nothing) AndAlso szLine1.Length > 0 Then
                        Select Case objPrinterConfig.PrintType
                            Case cPrinterConfig.ePrintType.eGARLAREXLabel

                                Dim iX As Integer = 10
                                Dim iY As Integer = 20 * iLineNo

                                szLine1 = "TEXT " & iX & "," & iY & ",""2"",0,1,1,""" & szLine1 & """"
                        End Select
                    End If
                End If

            ' eKPItemLine gets its own wrapping layout below; every other line type goes through
            ' the nested Case Else.
            Case Else
                Dim colLen As Integer
                Dim szColData As String = String.Empty
                Dim bWrapCol As Boolean = False
                Dim alCol2 As New ArrayList

                Select Case m_LineType

                    Case eLineType.eKPItemLine
                        If (m_Colls IsNot Nothing) Then
                            '
                            ' 24 character (or lineColWidth character) line
                            ' again as here on receipt see if desc (col3 etc) fits char3
                            ' if not, split line such that each line fits into col3 (etc)
                            '
                            Try
                                ' The weight sits in the sixth column and must be read before the
                                ' loop below blanks columns from index 2 on; a missing column
                                ' leaves lenCol2 at 0, which suppresses the weight line.
                                szItemWeight = m_Colls(5).szText
                            Catch ex As Exception
                                szItemWeight = String.Empty
                            End Try
                            If (szItemWeight Is Nothing) Then
                                szItemWeight = String.Empty
                            End If

                            If szItemWeight.Length > 0 Then
                                lenCol2 = cUtilities.StringToDouble(szItemWeight)
                            End If

                            ' From here on only the first two columns carry text on this line
                            ' type.
                            For i As Integer = 2 To m_Colls.Length() - 1
                                m_Colls(i).szText = String.Empty
                            Next

                            ' Any column wider than its configured width triggers wrapping, with
                            ' double-width text counted twice, e.g. 13 double-width characters
                            ' need 26 cells; with no config no wrapping happens.
                            For i As Integer = 0 To m_Colls.Length() - 1
                                szColData = m_Colls(i).szText
                                If szColData Is Nothing Then
                                    szColData = String.Empty
                                End If
                                colLen = szColData.Length
                                If (m_Colls(i).bDoubleWidth) Then
                                    colLen *= 2
                                End If
                                If (objPrinterConfig IsNot Nothing) Then
                                    If (colLen > objPrinterConfig.ColWidth(m_LineType, i + 1)) Then
                                        bWrapCol = True
                                        Exit For
                                    End If
                                End If
                            Next

                            Const colToWrap As Integer = 1

                            ' Only column index 1 is wrapped, at its own width; bWrapCol can only
                            ' become true when a config exists, which is why ColWidth is read here
                            ' without a null check.
                            If bWrapCol Then
                                alCol2 = SplitLine(m_Colls(colToWrap), objPrinterConfig.ColWidth(m_LineType, colToWrap + 1))
                            Else
                                alCol2.Add(m_Colls(colToWrap).szText)
                            End If

                            Dim szSplitCol As String
                            ' One printed row per split piece: column 1 takes the piece, column 0
                            ' is blank after the first row, and rows are separated by szNL while
                            ' the last is left for the end marker below.
                            For j As Integer = 0 To alCol2.Count - 1
                                szSplitCol = CStr(alCol2(j))
                                For i As Integer = 0 To m_Colls.Length - 1
                                    If objPrinterConfig IsNot Nothing Then
                                        iColWidth = objPrinterConfig.ColWidth(m_LineType, i + 1)
                                    Else
                                        iColWidth = 0
                                    End If
                                    szCols = m_Colls(i).szText
                                    If (i = colToWrap) Then
                                        szCols = szSplitCol
                                    End If
                                    If ((i = 0) And (j > 0)) Then
                                        ' qty column blank on rest of lines
                                        szCols = String.Empty
                                    End If
                                    szLine1 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, szCols, iColWidth, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                                Next
                                If (j <> alCol2.Count - 1) Then
                                    szLine1 &= szNL
                                End If
                            Next
                            ' A non-zero weight adds a second line in szLine2 with PluWeightString
                            ' in the description column and blanks elsewhere, ending in its own
                            ' szNL because the end-marker block below only terminates szLine1
                            ' here.
                            If lenCol2 <> 0 Then
                                For i As Integer = 0 To m_Colls.Length() - 1
                                    If objPrinterConfig IsNot Nothing Then
                                        iColWidth = objPrinterConfig.ColWidth(m_LineType, i + 1)
                                    Else
                                        iColWidth = 0
                                    End If
                                    If (i = colToWrap) Then
                                        szCols = PluWeightString(lenCol2, szWeightString)
                                    Else
                                        szCols = String.Empty
                                    End If
                                    szLine2 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, szCols, iColWidth, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                                Next
                                If (szLine2.Length > 0) Then
                                    szLine2 &= szNL
                                End If
                            End If
                        End If

                    Case Else

                        If m_Colls IsNot Nothing Then

                            ' Wrapped lines are built entirely by GetWrapText into szLine1, and
                            ' any item extra description is then not picked up.
                            If (m_bWrapText) Then
                                GetWrapText(objCodePage, 0, objPrinterRec, objPrinterConfig, bWantSpecialPrinterChars, szLine1, bWasRed, iLineNo, iYpos)
                            Else
                                Dim bPrintCol As Boolean = True
                                For i As Integer = 0 To m_Colls.Length - 1

                                    If (objPrinterConfig IsNot Nothing) Then
                                        iColWidth = objPrinterConfig.ColWidth(m_LineType, i + 1)
                                    Else
                                        iColWidth = 0
                                    End If

                                    ' Reset for each column; with bHidePrices on a value line
                                    ' column index 2 is dropped, and change, tax, eDRSItem, total,
                                    ' other total and subtotal lines drop every column, leaving
                                    ' only padding.
                                    bPrintCol = True    ' be careful with pricing

                                    If bHidePrices AndAlso IsValueLine Then
                                        If i = 2 Then
                                            bPrintCol = False
                                        End If
                                        Select Case m_LineType
                                            Case cPrintDocLine.eLineType.eChangeLine, cPrintDocLine.eLineType.eTaxItem, cPrintDocLine.eLineType.eDRSItem, cPrintDocLine.eLineType.eTotalLine, cPrintDocLine.eLineType.eOtherTotalLine, cPrintDocLine.eLineType.eSubTotalLine
                                                bPrintCol = False
                                        End Select
                                    End If

                                    ' Null column entries are skipped rather than formatted.
                                    If bPrintCol AndAlso Not (m_Colls(i) Is Nothing) Then
                                        szLine1 &= FormatCol((i + 1), objPrinterRec, objPrinterConfig, m_Colls(i).szText, iColWidth, m_Colls(i).Justify, m_Colls(i).bDoubleWidth, m_Colls(i).bDoubleHeight, m_Colls(i).bBold, m_Colls(i).bUnderLine, m_Colls(i).bRed, bWantSpecialPrinterChars, bWasRed, iLineNo, iYpos, iCharHeight, m_Colls(i).bInverted)
                                    End If
                                Next
                                ' Extra description text for item lines, handled after the end
                                ' marker at the bottom.
                                If m_LineType = eLineType.eItemLine AndAlso ItemDataString.Length > 0 Then
                                    szItemAlpha2 = ItemDataString
                                End If
                            End If

                        End If

                End Select
        End Select

        If (m_LineType = eLineType.eSignatureLine) And (iCopyCount = 1) Then
            '
            ' making a signature line on the signed copy of the docket (of which there is only one)
            '
            szLine1 = String.Empty
            bPrintedLine = True
        End If

        If Not bPrintedLine Then
            '
            ' should make each line the right length then add space to fill to end of line
            ' then add the end of line marker
            ' finally set line1 if line2 has content
            '
            Select Case eEndmarker
                Case cPrintDocument.eFormatLineEndMarker.eCr
                    ' eCr pads to MaxWidth and appends szNL, which is LF or nothing on ZPL; eCRLF
                    ' pads the same way and always appends CR LF; eNone adds nothing. Lines
                    ' already at or over MaxWidth are not trimmed.
                    If (Not (objPrinterConfig Is Nothing) AndAlso (szLine1.Length < objPrinterConfig.MaxWidth)) Then
                        szLine1 = szLine1.PadRight(objPrinterConfig.MaxWidth, " "c)
                    End If
                    szLine1 &= szNL

                Case cPrintDocument.eFormatLineEndMarker.eCRLF
                    If (Not (objPrinterConfig Is Nothing) AndAlso (szLine1.Length < objPrinterConfig.MaxWidth)) Then
                        szLine1 = szLine1.PadRight(objPrinterConfig.MaxWidth, " "c)
                    End If
                    szLine1 &= vbCrLf

                Case cPrintDocument.eFormatLineEndMarker.eNone
            End Select

            If szItemAlpha2.Length > 0 Then
                '
                ' handle col2 the int or extra description col
                ' ?? for now assume the extra description is to go in col2
                ' allows us to use font2 in this case
                '

                Dim objTextImage As New cImageData

                ' The width comes from the item line's first column whatever the current line
                ' type.
                If Not (objPrinterConfig Is Nothing) Then
                    iw = objPrinterConfig.ColWidth(cPrintDocLine.eLineType.eItemLine, 1)
                Else
                    iw = 0
                End If
                ' The two printer models checked by ModelNo, and output without special
                ' characters, get the text as plain characters in szLine2; other printers get it
                ' rendered as an image, and with no config bSplitText stays false so the image
                ' path is taken.
                Dim bSplitText As Boolean = False
                If Not (objPrinterConfig Is Nothing) Then
                    If (objPrinterConfig.ModelNo = cPrinters.eNumPrinterModels.eSTAR_TSP800) Then
                        bSplitText = True
                    End If
                    If (objPrinterConfig.ModelNo = cPrinters.eNumPrinterModels.eSTAR_TSP_E30) Then
                        bSplitText = True
                    End If
                    If Not bWantSpecialPrinterChars Then
                        bSplitText = True
                    End If
                End If

                If Not bSplitText Then
                    ' Rendered left-aligned at the current iYpos in the fixed font and size shown
                    ' and appended to szLine1 after its end marker; on error the text is dropped.
                    Dim objTextData As cImageData.cGetTextToImageResult = objTextImage.TextToImage(szItemAlpha2, _
                    "Arial", 24, StringAlignment.Near, style, enumJustify.eLeft, iw, objPrinterRec, objPrinterConfig, iYpos)

                    If Not (objTextData.m_bError) Then
                        szLine1 &= objTextData.m_szData
                    End If
                Else
                    ' Only reachable when a config exists, which is why MaxWidth is read below
                    ' without a null check.
                    szLine2 &= szItemAlpha2

                    Select Case eEndmarker
                        Case cPrintDocument.eFormatLineEndMarker.eCr
                            If (szLine2.Length < objPrinterConfig.MaxWidth) Then
                                szLine2 = szLine2.PadRight(objPrinterConfig.MaxWidth, " "c)
                            End If
                            szLine2 &= szNL

                        Case cPrintDocument.eFormatLineEndMarker.eCRLF
                            If (szLine2.Length < objPrinterConfig.MaxWidth) Then
                                szLine2 = szLine2.PadRight(objPrinterConfig.MaxWidth, " "c)
                            End If
                            szLine2 &= vbCrLf

                        Case cPrintDocument.eFormatLineEndMarker.eNone
                    End Select
                End If
            End If
        End If

    End Sub


    Private Function SplitLine(ByVal objColInfo As cPrinterCol, ByVal iColWidth As Integer) As ArrayList
        '
        ' split long line into lines by spaces
        '
        Dim alRes As New ArrayList
        ' Greedy word wrap: words join the current line while it plus a joining space fits,
        ' otherwise the line is stored and the word starts a new one; a word longer than the width
        ' becomes its own overlong line, and empty text returns an empty list.
        Dim szThisLine As String = String.Empty
        Dim iThisWidth As Integer = iColWidth

        Dim szWord As String
        Dim iWordLen As Integer
        Dim szColText As String = objColInfo.szText
        If (objColInfo.bDoubleWidth) Then
            ' Double-width text takes two cells per character, so the usable width is halved, e.g.
            ' 20 becomes 10; CInt rounds half to even, so 21 also gives 10.
            iThisWidth = CInt(iThisWidth / 2)
        End If

        ' Trace at width 10 with "CHICKEN CURRY LARGE": "CHICKEN" fits at 7; "CURRY" needs 7 + 6 =
        ' 13, so "CHICKEN" is stored; "LARGE" needs 5 + 6 = 11, so "CURRY" is stored; "LARGE" is
        ' left for the final store, giving three lines. Consecutive spaces yield empty words,
        ' which only add a space.
        For Each szWord In szColText.Split(" "c)
            iWordLen = szWord.Length
            If (szThisLine.Length > 0) Then
                iWordLen += 1
            End If

            If (szThisLine.Length + iWordLen) <= iThisWidth Then
                If (szThisLine.Length > 0) Then
                    szThisLine &= " "
                End If
                szThisLine &= szWord
            Else
                If (szThisLine.Length > 0) Then
                    alRes.Add(szThisLine)
                End If
                szThisLine = szWord
            End If

        Next
        ' The loop stores a line only when the next word overflows, so the last partial line is
        ' stored here.
        If (szThisLine.Length > 0) Then
            alRes.Add(szThisLine)
            szThisLine = String.Empty
        End If
        Return alRes

    End Function

End Class
