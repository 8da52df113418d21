' Turns a print document into a label bitmap, a saved picture, plain text or typed text rows, and
' also opens printer ports and reads paper status. AddGraphicLabel draws a fixed 355 by 190 label
' onto a bitmap, passes it to AddImage and then calls RollToNextLabel. PrintText and PrintText2
' both call PopulateMembers, walk m_CollLines and format each entry through FormatLine. PrintText
' joins the results into one string, while PrintText2 keeps them as text and barcode rows, which
' SaveGraphic measures and then paints into an image file. The private methods retry opening
' Windows or OPOS ports and send two status queries over serial, LPT, USB or socket connections.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports EposDatabase.cPrinters
Imports EposDatabase.cUtilities
Imports EposDatabase.MySharedFunctions
Imports EposDatabase
Imports EposComms
Imports EposComms.cTCPClient2

Imports CustomControl
Partial Public Class cPrintDocument



    'Urgh gets a bit messy here!

    Public Overloads Sub AddGraphicLabel(ByVal szFontName As String, ByVal iFontSize As Single, ByVal szBarCode As String, ByVal objPluRec As cPluRec, ByVal dtDate As Date, ByVal eBarCodeCodeType As eBarcodePrintType2, ByVal szAppPath As String)
        ' Builds the label top to bottom on its own bitmap: optional logo, description, a rule,
        ' Date and Time captions with their values in two columns, a second rule, then an optional
        ' barcode with its digits. imageLocTemp starts at 0 and is handed to every cUtilities
        ' drawing call as the position argument. The method never computes coordinates of its own.
        Dim objRect As Rectangle
        objRect = New Rectangle
        objRect.Width = 355
        objRect.Height = 190
        Dim objFontColor As Color = Color.Black
        Dim imageTemp As New Bitmap(objRect.Width, objRect.Height)
        Dim objGraphicTemp As Graphics = Graphics.FromImage(imageTemp)
        Dim objSolidBrush2 As New SolidBrush(Color.White)
        ' A new Bitmap starts out transparent, so the whole rectangle is filled white before
        ' anything is drawn.
        objGraphicTemp.FillRectangle(objSolidBrush2, objRect)
        Dim objFont As Font = New Font(szFontName, iFontSize)
        ' With iFontSize 24 the three fonts are 24 (description), 12 (column captions) and 22
        ' (date, time and barcode digits). iFontSize must be above 12, or the Font constructor
        ' throws on a size that is not positive.
        Dim objFontSmall As Font = New Font(szFontName, iFontSize - 12)
        Dim objFontSmaller As Font = New Font(szFontName, iFontSize - 2)
        Dim imageLocTemp As Integer = 0
        ' The logo is optional. A missing file, or a file that cannot be loaded as a Bitmap,
        ' simply leaves it off and the text starts at position 0.
        Dim szFileName As String = szAppPath & "\Images\PrinterLogo\LabelLogo.bmp"
        If cUtilities.FileExists(szFileName) = True Then
            Dim objImage As Bitmap = Nothing
            Try
                objImage = New Bitmap(szFileName)
            Catch ex As Exception
                objImage = Nothing
            End Try
            If Not objImage Is Nothing Then
                cUtilities.OutPutImage(objGraphicTemp, objImage, StringAlignment.Center, objRect.Width, 0, imageLocTemp)
                ' The logo has already been drawn onto imageTemp, so its own bitmap is released at
                ' once.
                objImage.Dispose()
                objImage = Nothing
            End If
        End If
        cUtilities.OutPutText(objGraphicTemp, objPluRec.Description, objFont, objFontColor, StringAlignment.Center, objRect.Width, 0, imageLocTemp)
        cUtilities.OutPutLine(objGraphicTemp, objFontColor, objRect.Width - 20, 3, objRect.Width, imageLocTemp)
        ' 355 / 2 is 177.5. VB's conversion to Integer rounds halves to even, giving 178 as both
        ' the column width and the right column's x offset.
        Dim iHalfWidth As Integer = (objRect.Width / 2)
        ' The left column is drawn with imageLocTemp and the right column with imageLoc2, both
        ' starting from the same value. Afterwards imageLocTemp is set from imageLoc2, so the next
        ' row continues from the right column's position.
        Dim imageLoc2 As Integer = imageLocTemp
        cUtilities.OutPutText(objGraphicTemp, "Date", objFontSmall, objFontColor, StringAlignment.Center, iHalfWidth, 0, imageLocTemp)
        cUtilities.OutPutText(objGraphicTemp, "Time", objFontSmall, objFontColor, StringAlignment.Center, iHalfWidth, iHalfWidth, imageLoc2)
        imageLocTemp = imageLoc2
        ' The date and the time both come from the single dtDate argument. The date uses "/" as
        ' its separator.
        Dim szDate As String = cUtilities.FormatDateString(dtDate, True, "/")
        Dim szTime As String = cUtilities.FormatTimeString(dtDate, False)
        cUtilities.OutPutText(objGraphicTemp, szDate, objFontSmaller, objFontColor, StringAlignment.Center, iHalfWidth, 0, imageLocTemp)
        cUtilities.OutPutText(objGraphicTemp, szTime, objFontSmaller, objFontColor, StringAlignment.Center, iHalfWidth, iHalfWidth, imageLoc2)
        imageLocTemp = imageLoc2
        cUtilities.OutPutLine(objGraphicTemp, objFontColor, objRect.Width - 20, 3, objRect.Width, imageLocTemp)
        ' Leaves a two-unit gap after the second rule before the barcode area.
        imageLocTemp += 2
        ' An empty szBarCode skips the barcode section entirely. If GenBarCode reports m_bOK
        ' False, neither the image nor the digits are drawn, but the label is still added.
        If szBarCode.Length > 0 Then
            Dim objQR As New cQRCodeUtility
            Dim qrResult As cQRCodeUtility.cGenResult = objQR.GenBarCode(szBarCode, 0, 30, eBarCodeCodeType)
            If qrResult.m_bOK = True Then
                cUtilities.OutPutImage(objGraphicTemp, qrResult.m_objImage, StringAlignment.Center, objRect.Width, 0, imageLocTemp)
                cUtilities.OutPutText(objGraphicTemp, szBarCode, objFontSmaller, objFontColor, StringAlignment.Center, objRect.Width, 0, imageLocTemp)
            End If
        End If
        ' The fonts and brush are disposed once drawing is finished.
        objFont.Dispose()
        objFont = Nothing
        objFontSmall.Dispose()
        objFontSmall = Nothing
        objFontSmaller.Dispose()
        objFontSmaller = Nothing
        objSolidBrush2.Dispose()
        objSolidBrush2 = Nothing
        ' The finished bitmap goes in left-justified and is disposed as soon as AddImage returns.
        ' RollToNextLabel then runs once for each label.
        AddImage(imageTemp, cPrintDocLine.enumJustify.eLeft)
        imageTemp.Dispose()
        imageTemp = Nothing
        objGraphicTemp.Dispose()
        objGraphicTemp = Nothing
        RollToNextLabel()
    End Sub

    ''' <summary>
    ''' Renders the rows from PrintText2 into a bitmap in two passes and saves it to szFileName. The
    ''' first pass measures, on a throwaway bitmap, the widest text and the total height. The second
    ''' pass draws onto a bitmap sized from those totals. bRes becomes True only after Save
    ''' succeeds. A Nothing font, a False from DeleteFile, a zero total height, or an exception
    ''' while building or saving the final image all return False.
    ''' </summary>
    Public Function SaveGraphic(ByVal szAppPath As String, ByVal objFont As Font, ByVal szFileName As String) As Boolean
        Dim bRes As Boolean = False
        If objFont Is Nothing = False Then
            ' Nothing is measured or drawn unless cUtilities.DeleteFile returns True for the
            ' target path.
            If cUtilities.DeleteFile(szFileName) = True Then
                ' Rows are produced with no printer record, the EposStrip model, headers and
                ' footers kept, and CR line ends.
                Dim objCollOfText As cPrintText2Result = PrintText2(Nothing, eNumPrinterModels.EposStrip, False, eFormatLineEndMarker.eCr)
                Dim iMaxWidth As Integer = 200 '66mm should be 528
                Dim iImageHeightLines As Integer = 0
                Dim objBitmapLines As Bitmap = Nothing
                Dim objGraphicTemp2 As Graphics = Nothing
                Dim iFmtBorderTopBottom As Integer = 10
                Dim objSizeF As SizeF
                Dim iFmtLineSpace As Integer = 2
                ' The 20-unit border is used as the margin on every side and as the gap below the
                ' logo. iFmtBorderTopBottom later becomes the running y position of the drawing
                ' pass.
                Dim iFmtBarfcodeBorder As Integer = 20
                ' The 50 by 50 bitmap exists only to provide a Graphics for MeasureString. It is
                ' disposed before the real bitmap is created.
                objBitmapLines = New Bitmap(50, 50)
                Try
                    objGraphicTemp2 = Graphics.FromImage(objBitmapLines)
                Catch ex As Exception
                    objGraphicTemp2 = Nothing
                End Try
                Dim objImageLogo As Bitmap = Nothing
                ' The logo is optional. Its height and width are read here so the final bitmap can
                ' reserve room above the text.
                Dim szLogoImage As String = szAppPath & "Images\PrinterLogo\Logo.bmp"
                Dim iHtLogo As Integer = 0
                Dim iHtWidth As Integer = 0
                Dim iHtLines As Integer = 0
                If objGraphicTemp2 Is Nothing = False Then
                    Try
                        iImageHeightLines = 0
                        ' The starting 200 is replaced by 0 before measuring. The final width
                        ' therefore comes only from measured text plus the borders.
                        iMaxWidth = 0
                        If (cUtilities.FileExists(szLogoImage) = True) Then
                            Try
                                objImageLogo = New Bitmap(szLogoImage)
                            Catch ex As Exception
                                objImageLogo = Nothing
                            End Try
                            If Not objImageLogo Is Nothing Then
                                iHtLogo = objImageLogo.Height
                                iHtWidth = objImageLogo.Width
                            End If
                        End If
                        Dim iWidth As Integer
                        ' Measuring pass. Text rows are split on vbLf; each piece's rounded height
                        ' is added up and the widest piece is tracked. A barcode row reserves
                        ' three times the height of its own text in objFont and does not affect
                        ' the width.
                        For Each objCollLine As cPrintText2Result.cPrintText2Line In objCollOfText.m_arrLines
                            iWidth = 0
                            If objCollLine Is Nothing = False Then
                                If objCollLine.m_szText Is Nothing = False Then
                                    Select Case objCollLine.m_eType
                                        Case cPrintText2Result.cPrintText2Line.eLineType.eText
                                            If objCollLine.m_szText.Length > 0 Then
                                                Dim arrString() As String = objCollLine.m_szText.Split(vbLf)
                                                ' Holds the number of vbLf separators, not the
                                                ' number of pieces: "A" gives 0 and "A\nB\nC" gives
                                                ' 2.
                                                iHtLines = arrString.Length - 1
                                                Dim szLine As String
                                                For Each szLine In arrString
                                                    objSizeF = objGraphicTemp2.MeasureString(szLine, objFont)
                                                    iWidth += cUtilities.RoundUp(objSizeF.Height, 0)
                                                    If objSizeF.Width > iMaxWidth Then
                                                        iMaxWidth = objSizeF.Width
                                                    End If
                                                Next
                                            End If
                                        Case cPrintText2Result.cPrintText2Line.eLineType.eBarCode
                                            objSizeF = objGraphicTemp2.MeasureString(objCollLine.m_szText, objFont)
                                            iWidth = cUtilities.RoundUp(objSizeF.Height, 0)
                                            ' A barcode whose text measures 16 high reserves 48.
                                            iWidth *= 3
                                    End Select
                                End If
                            End If
                            ' Row advance. For "A\nB\nC" with each piece at 16, the row adds 48 +
                            ' 2*2 = 52. A single-piece row of 16 adds 16 + 2 = 18. A two-piece row
                            ' has iHtLines 1, so it takes the else branch and gets only one line
                            ' space.
                            If iHtLines > 1 Then
                                iImageHeightLines += iWidth + (iFmtLineSpace * iHtLines)
                            Else
                                iImageHeightLines += iWidth + iFmtLineSpace
                            End If
                        Next
                        objGraphicTemp2.Dispose()
                        objGraphicTemp2 = Nothing
                    Catch ex As Exception

                    End Try
                End If
                If objBitmapLines Is Nothing = False Then
                    objBitmapLines.Dispose()
                    objBitmapLines = Nothing
                End If
                Try
                    ' Sizing example: widest text 180, rows totalling 300 and a 60-high logo give
                    ' a width of 180 + 40 = 220 and a height of 300 + 40 + 60 + 20 = 420. Without
                    ' a logo iHtLogo stays 0 and the height is 360. If only barcode rows exist,
                    ' the width is just the 40 of border.
                    If (iImageHeightLines > 0) Then
                        iMaxWidth += iFmtBarfcodeBorder * 2
                        iImageHeightLines += iFmtBarfcodeBorder * 2
                        iImageHeightLines += iHtLogo + iFmtBarfcodeBorder
                        'Ok Now we are almsot read to print
                        objBitmapLines = New Bitmap(iMaxWidth, iImageHeightLines)
                        Try
                            objGraphicTemp2 = Graphics.FromImage(objBitmapLines)
                        Catch ex As Exception
                            objGraphicTemp2 = Nothing
                        End Try
                        If objGraphicTemp2 Is Nothing = False Then
                            ' Clears to white so areas that are not drawn come out white rather
                            ' than transparent.
                            objGraphicTemp2.Clear(Color.White)
                            'Ok ready to draw
                            Dim iObjHt As Single
                            Dim iObjTop As Integer
                            ' Drawing starts 20 down from the top.
                            iFmtBorderTopBottom = iFmtBarfcodeBorder
                            If objImageLogo Is Nothing = False Then
                                iObjHt = objBitmapLines.Width - iHtWidth
                                If iObjHt > 0 Then
                                    iObjTop = iObjHt / 2
                                End If
                                Try
                                    ' The logo is stretched to the full bitmap width at its own
                                    ' height, in the top-left corner. Text then starts below it,
                                    ' for example 20 + 60 + 2 = 82. If DrawImage throws, the
                                    ' position does not move.
                                    Dim rectDest As Rectangle = New Rectangle(0, 0, iMaxWidth, iHtLogo)
                                    cUtilities.DrawImage(objGraphicTemp2, objImageLogo, rectDest)
                                    iFmtBorderTopBottom += iHtLogo + iFmtLineSpace
                                Catch ex As Exception

                                End Try
                            End If
                            'Ok lets write out our text
                            Dim objBrush As Brush
                            Dim szLine As String
                            ' Drawing pass. iHtLines and iObjHt are reset for each row, and the
                            ' position advances by the same rule the measuring pass used to size
                            ' the bitmap.
                            For Each objCollLine As cPrintText2Result.cPrintText2Line In objCollOfText.m_arrLines
                                iHtLines = 0
                                iObjHt = 0
                                If objCollLine Is Nothing = False Then
                                    If objCollLine.m_szText Is Nothing = False Then
                                        Select Case objCollLine.m_eType
                                            Case cPrintText2Result.cPrintText2Line.eLineType.eText
                                                If objCollLine.m_szText.Length > 0 Then
                                                    Dim arrString() As String = objCollLine.m_szText.Split(vbLf)
                                                    iHtLines = arrString.Length - 1
                                                    For Each szLine In arrString
                                                        objSizeF = objGraphicTemp2.MeasureString(szLine, objFont)
                                                        iObjHt += cUtilities.RoundUp(objSizeF.Height, 0)
                                                    Next
                                                    objBrush = Brushes.Black
                                                    ' The whole row text, vbLf breaks included, goes to
                                                    ' cBaseDraw.Drawstring in one call at x 20.
                                                    ' Measuring each piece only sets how far the
                                                    ' position moves afterwards.
                                                    cBaseDraw.Drawstring(objGraphicTemp2, objCollLine.m_szText, objFont, objBrush, iFmtBarfcodeBorder, iFmtBorderTopBottom)
                                                End If
                                            Case cPrintText2Result.cPrintText2Line.eLineType.eBarCode
                                                objSizeF = objGraphicTemp2.MeasureString(objCollLine.m_szText, objFont)
                                                iObjHt = cUtilities.RoundUp(objSizeF.Height, 0)
                                                iObjHt *= 3 'Fat
                                                Dim objQR As New cQRCodeUtility
                                                ' The barcode is requested at iMaxWidth minus both
                                                ' borders, which equals the widest measured text
                                                ' width, and at three times its text height. The
                                                ' type is always ITF, whatever kind of line the row
                                                ' came from. If m_bOK is False, the space is still
                                                ' skipped.
                                                Dim qrResult As cQRCodeUtility.cGenResult = objQR.GenBarCode(objCollLine.m_szText, iMaxWidth - (iFmtBarfcodeBorder * 2), CInt(iObjHt), cPrintDocument.eBarcodePrintType2.ITF)
                                                If qrResult.m_bOK = True Then
                                                    objGraphicTemp2.DrawImage(qrResult.m_objImage, iFmtBarfcodeBorder, iFmtBorderTopBottom)
                                                End If
                                        End Select
                                    End If
                                End If
                                If iHtLines > 1 Then
                                    iFmtBorderTopBottom += iObjHt + (iFmtLineSpace * iHtLines)
                                Else
                                    iFmtBorderTopBottom += iObjHt + iFmtLineSpace
                                End If
                            Next
                            Try
                                ' Only a successful Save sets bRes to True. A failed save is
                                ' swallowed and the method returns False.
                                objBitmapLines.Save(szFileName)
                                bRes = True
                            Catch ex As Exception

                            End Try
                        End If
                        ' The graphics, logo and bitmap are released here after a drawing attempt,
                        ' whether or not the save worked.
                        If objGraphicTemp2 Is Nothing = False Then
                            objGraphicTemp2.Dispose()
                            objGraphicTemp2 = Nothing
                        End If
                        If objImageLogo Is Nothing = False Then
                            objImageLogo.Dispose()
                            objImageLogo = Nothing
                        End If
                        If objBitmapLines Is Nothing = False Then
                            objBitmapLines.Dispose()
                            objBitmapLines = Nothing
                        End If
                    End If
                Catch ex As Exception

                Finally
                    ' The Finally block releases the logo on paths where the inner cleanup never
                    ' ran, such as a zero total height or an exception before it.
                    If objImageLogo Is Nothing = False Then
                        objImageLogo.Dispose()
                        objImageLogo = Nothing
                    End If
                End Try
            End If
        End If
        Return bRes
    End Function

    ''' <summary>
    ''' Formats every m_CollLines entry through FormatLine and appends each resulting line with no
    ''' separator of its own. Any line breaks therefore come only from what FormatLine puts in each
    ''' line for eEndLineMarker. Every parameter is optional: no printer record, the eJournal model,
    ''' headers and footers kept, and CRLF endings by default.
    ''' </summary>
    Public Function PrintText(Optional ByVal objPrinterRec As cPrintersRec = Nothing, Optional ByVal eModel As eNumPrinterModels = eNumPrinterModels.eJournal, Optional ByVal bignoreHeadersAndFooters As Boolean = False, Optional ByVal eEndLineMarker As eFormatLineEndMarker = eFormatLineEndMarker.eCRLF) As String
        Dim szText As String = String.Empty
        Dim bAddSpace As Boolean
        Dim objPrintDocLines As cPrintDocLine
        Dim objFormattedLine As cPrintDocLine.cFormatLine
        ' These counters, plus bAddSpace, are created once per call and handed to every FormatLine
        ' call. Whatever FormatLine leaves in them is what the next line sees.
        Dim iPrevPrintLine As Integer = 0
        Dim iLongest As Integer = 0
        Dim iSmallest As Integer = 0
        ' The config chosen for the model and record supplies MaxWidth for the padding below.
        Dim objConfig As cPrinterConfig = FindConfig(eModel, objPrinterRec)
        ' A code page is looked up only when a printer record is given; otherwise FormatLine
        ' receives Nothing.
        Dim objCodePage As cCodePageRec = Nothing
        If Not objPrinterRec Is Nothing Then
            objCodePage = GetCodePageRec(objPrinterRec.m_eCodePage)
        End If
        ' PopulateMembers runs on every call, before any line is formatted.
        PopulateMembers()
        Dim bIgnore As Boolean = False
        For Each objPrintDocLines In m_CollLines
            bIgnore = False
            ' With the flag set, header and footer text lines are dropped completely. All other
            ' line types are still formatted.
            If bignoreHeadersAndFooters Then
                If objPrintDocLines.LineType = cPrintDocLine.eLineType.eHeaderLineText Then
                    bIgnore = True
                End If
                If objPrintDocLines.LineType = cPrintDocLine.eLineType.eFooterLineText Then
                    bIgnore = True
                End If
            End If
            If Not bIgnore Then
                objFormattedLine = objPrintDocLines.FormatLine(objCodePage, objPrinterRec, objConfig, 1, False, eEndLineMarker, HidePrices, WeightString, bAddSpace, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, Nothing, Nothing, WebOrderNamePrintFlags, iPrevPrintLine, 0, iSmallest, PrintTicketCounterOnLabels, iLongest)
                Dim lineTemp As String
                For Each lineTemp In objFormattedLine.GetLines
                    Select Case eEndLineMarker
                        Case eFormatLineEndMarker.eCr
                            If lineTemp.Length > objConfig.MaxWidth + 1 Then
                            End If
                        Case eFormatLineEndMarker.eCRLF
                            If lineTemp.Length > objConfig.MaxWidth + 2 Then
                            End If
                        Case eFormatLineEndMarker.eNone
                            ' With no end marker, a shorter line is padded with spaces to
                            ' MaxWidth: at MaxWidth 42, a 30-character line gains 12 spaces.
                            ' Longer lines are left as they are.
                            If lineTemp.Length < objConfig.MaxWidth Then
                                lineTemp = lineTemp.PadRight(objConfig.MaxWidth, " ")
                            End If
                        Case Else
                    End Select
                    szText += lineTemp
                Next
            End If
        Next
        Return szText
    End Function

    ''' <summary>
    ''' Uses the same config, code page, counters, header and footer filtering and padding as
    ''' PrintText. The difference is that each formatted line becomes an eText row of a
    ''' cPrintText2Result instead of being joined into a string.
    ''' </summary>
    Public Function PrintText2(ByVal objPrinterRec As cPrintersRec, ByVal eModel As eNumPrinterModels, ByVal bignoreHeadersAndFooters As Boolean, ByVal eEndLineMarker As eFormatLineEndMarker) As cPrintText2Result
        Dim objResult As New cPrintText2Result
        Dim objConfig As cPrinterConfig = FindConfig(eModel, objPrinterRec)
        Dim bAddSpace As Boolean
        Dim iPrevPrintLine As Integer = 0
        Dim iLongest As Integer = 0
        Dim iSmallest As Integer = 0
        Dim objCodePage As cCodePageRec = Nothing
        If Not objPrinterRec Is Nothing Then
            objCodePage = GetCodePageRec(objPrinterRec.m_eCodePage)
        End If
        PopulateMembers()
        Dim bIgnore As Boolean = False
        Dim objFormattedLine As cPrintDocLine.cFormatLine
        For Each objPrintDocLines As cPrintDocLine In m_CollLines
            bIgnore = False
            If bignoreHeadersAndFooters Then
                If objPrintDocLines.LineType = cPrintDocLine.eLineType.eHeaderLineText Then
                    bIgnore = True
                End If
                If objPrintDocLines.LineType = cPrintDocLine.eLineType.eFooterLineText Then
                    bIgnore = True
                End If
            End If
            If bIgnore = False Then
                objFormattedLine = objPrintDocLines.FormatLine(objCodePage, objPrinterRec, objConfig, 1, False, eEndLineMarker, HidePrices, WeightString, bAddSpace, BillNo, PrintBillNo, TrackName, PrintTrackName, WebOrderNo, WebOrderDisplayNo, WebOrderName, WebOrderPhone, Nothing, Nothing, WebOrderNamePrintFlags, iPrevPrintLine, 0, iSmallest, PrintTicketCounterOnLabels, iLongest)
                Dim lineTemp As String
                For Each lineTemp In objFormattedLine.GetLines
                    Select Case eEndLineMarker
                        Case eFormatLineEndMarker.eCr
                            If lineTemp.Length > objConfig.MaxWidth + 1 Then
                            End If
                        Case eFormatLineEndMarker.eCRLF
                            If lineTemp.Length > objConfig.MaxWidth + 2 Then
                            End If
                        Case eFormatLineEndMarker.eNone
                            If lineTemp.Length < objConfig.MaxWidth Then
                                lineTemp = lineTemp.PadRight(objConfig.MaxWidth, " ")
                            End If
                        Case Else
                    End Select
                    objResult.AddLine(cPrintText2Result.cPrintText2Line.eLineType.eText, lineTemp)
                Next
            End If
            ' Both barcode line kinds add an eBarCode row holding the raw LineString. That row
            ' comes after any text rows FormatLine produced for the same entry, which SaveGraphic
            ' relies on to draw text before its barcode.
            If objPrintDocLines.LineType = cPrintDocLine.eLineType.eBarCodeLine Then
                objResult.AddLine(cPrintText2Result.cPrintText2Line.eLineType.eBarCode, objPrintDocLines.LineString)
            End If
            If objPrintDocLines.LineType = cPrintDocLine.eLineType.ePluLabelBarcodeLine Then
                objResult.AddLine(cPrintText2Result.cPrintText2Line.eLineType.eBarCode, objPrintDocLines.LineString)
            End If
        Next
        Return objResult
    End Function

    ''' <summary>
    ''' Tries to open the Windows printer port up to iMaxTrys times, showing the attempt number on
    ''' lblStatus each time. A port that is already open counts as connected without reopening.
    ''' m_eResult ends as eConnected or 0. When every attempt fails, m_szError keeps the last
    ''' exception message.
    ''' </summary>
    Private Function OpenWindowsPort(ByRef lblStatus As Label, ByRef objPort As cWindowsPrinting, ByVal objPrinterRec As cPrintersRec, ByVal iMaxTrys As Integer, ByVal bGetPaperStatus As Boolean) As cOpenPortResult
        Dim objResult As cOpenPortResult = New cOpenPortResult
        Dim objPortResult As cWindowsPrinting.cWindowsPortResult
        Dim iLoop As Integer
        objResult.m_szError = String.Empty
        objResult.m_eResult = 0
        Dim szPortName As String = objPrinterRec.WindowsPort
        ' Zero or negative values still give one attempt.
        If iMaxTrys < 1 Then
            iMaxTrys = 1
        End If
        If objPort Is Nothing = False Then
            If Not objPrinterRec Is Nothing Then
                For iLoop = 1 To iMaxTrys
                    SetLabelText(lblStatus, "Connecting Attempt: " & iLoop)
                    If objPort.ISOpen = True Then
                        objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected
                    Else
                        Try

                            objPortResult = objPort.OpenPort(szPortName)
                            ' The paper status from OpenPort is copied even when the port did not
                            ' end up open.
                            objResult.m_ePaperStatus = objPortResult.m_ePaperStatus
                            If objPort.ISOpen = True Then
                                objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected
                            End If
                        Catch ex As Exception
                            objResult.m_szError = ex.Message
                            objResult.m_eResult = 0
                        End Try
                    End If
                    If objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected Then
                        objResult.m_szError = String.Empty
                        If lblStatus Is Nothing = False Then
                            SetLabelText(lblStatus, "Connected To Printer")
                            ' Blocks the calling thread for one second after showing the connected
                            ' message, and only when a label was given.
                            System.Threading.Thread.Sleep(1000)
                        End If
                        Exit For
                    Else
                        ' Failed attempts are separated by 300 ms with no wait after the last one,
                        ' so three failed attempts spend 600 ms sleeping.
                        If iLoop <> iMaxTrys Then
                            System.Threading.Thread.Sleep(300)
                        End If
                    End If
                Next
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Same retry pattern as OpenWindowsPort, with the same clamping, pauses and result values. It
    ''' opens the port through cOpos as a printer device, using OPOSPort and m_szAppPath. No paper
    ''' status is filled in.
    ''' </summary>
    Private Function OpenOposPort(ByRef lblStatus As Label, ByRef objPort As cOpos, ByVal objPrinterRec As cPrintersRec, ByVal iMaxTrys As Integer, ByVal objConfig As cPrinterConfig, ByVal bGetPrinterStatus As Boolean) As cOpenPortResult
        Dim objResult As cOpenPortResult = New cOpenPortResult
        Dim iLoop As Integer
        objResult.m_szError = String.Empty
        objResult.m_eResult = 0
        Dim szPortName As String = objPrinterRec.OPOSPort
        If iMaxTrys < 1 Then
            iMaxTrys = 1
        End If
        If objPort Is Nothing = False Then
            If Not objPrinterRec Is Nothing Then
                For iLoop = 1 To iMaxTrys
                    SetLabelText(lblStatus, "Connecting Attempt: " & iLoop)
                    If objPort.ISOpen = True Then
                        objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected
                    Else
                        Try
                            objPort.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.ePrinter, szPortName)
                            If objPort.ISOpen = True Then
                                objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected
                            End If
                        Catch ex As Exception
                            objResult.m_szError = ex.Message
                            objResult.m_eResult = 0
                        End Try
                    End If
                    If objResult.m_eResult = cTCPClient2.eComPortStatus.eConnected Then
                        objResult.m_szError = String.Empty
                        If lblStatus Is Nothing = False Then
                            SetLabelText(lblStatus, "Connected To Printer")
                            System.Threading.Thread.Sleep(1000)
                        End If
                        Exit For
                    Else
                        If iLoop <> iMaxTrys Then
                            System.Threading.Thread.Sleep(300)
                        End If
                    End If
                Next
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Sends the printer-status bytes and, only when a reply comes back, the offline-status bytes.
    ''' Both replies go to GetPaperStatus, the second being Nothing when the first failed. The four
    ''' overloads differ only in port type, and the compiler picks one from the static type of the
    ''' port passed in.
    ''' </summary>
    Private Function GetPaperStatusComms(ByVal objPrinterRec As cPrintersRec, ByVal objConfig As cPrinterConfig, ByRef objPort As System.IO.Ports.SerialPort) As eNumPrinterPaperStatus
        Dim arrByteToSend As Byte()
        Dim arrByteRead As Byte() = Nothing
        Dim arrByteRead2 As Byte() = Nothing
        arrByteToSend = PrinterStatusBytes(objPrinterRec)
        arrByteRead = SendAndRead(arrByteToSend, objConfig, objPort)
        If arrByteRead Is Nothing = False Then
            arrByteToSend = PrinterOffLineBytes(objPrinterRec)
            arrByteRead2 = SendAndRead(arrByteToSend, objConfig, objPort)
        End If
        Return GetPaperStatus(arrByteRead, arrByteRead2)
    End Function

    ''' <summary>
    ''' LPT variant: Nothing to send returns Nothing. It flushes the port, writes with the
    ''' configured printer delay and no handshake, and reads a reply only when the write reports
    ''' True.
    ''' </summary>
    Private Function SendAndRead(ByVal arrSendBytes As Byte(), ByVal objConfig As cPrinterConfig, ByVal objPort As cLPT) As Byte()
        Dim arrResult As Byte() = Nothing
        If arrSendBytes Is Nothing = False Then
            objPort.Flush()
            If WritePortBytes(objPort, arrSendBytes, 0, arrSendBytes.Length, objConfig.PrinterDelay, eHandShake.eNone, 0, True, True) = True Then
                arrResult = ReadPortBytes(objPort, 1)
            End If
        End If
        Return arrResult
    End Function

    ''' <summary>
    ''' USB variant: same flush, write and read sequence as the LPT one, with the write logged under
    ''' the UsbComms log type.
    ''' </summary>
    Private Function SendAndRead(ByVal arrSendBytes As Byte(), ByVal objConfig As cPrinterConfig, ByVal objPort As cUSB) As Byte()
        Dim arrResult As Byte() = Nothing
        If arrSendBytes Is Nothing = False Then
            objPort.Flush()
            If WritePortBytes(objPort, arrSendBytes, 0, arrSendBytes.Length, objConfig.PrinterDelay, eHandShake.eNone, 0, True, True, EposDatabase.cLog.eLogType.UsbComms) = True Then
                arrResult = ReadPortBytes(objPort, 1)
            End If
        End If
        Return arrResult
    End Function

    ''' <summary>
    ''' Serial variant: there is no flush before the write. Otherwise it follows the same rules as
    ''' the LPT one.
    ''' </summary>
    Private Function SendAndRead(ByVal arrSendBytes As Byte(), ByVal objConfig As cPrinterConfig, ByVal objPort As System.IO.Ports.SerialPort) As Byte()
        Dim arrResult As Byte() = Nothing
        If arrSendBytes Is Nothing = False Then
            If WritePortBytes(objPort, arrSendBytes, 0, arrSendBytes.Length, objConfig.PrinterDelay, eHandShake.eNone, True) = True Then
                arrResult = ReadPortBytes(objPort, 1)
            End If
        End If
        Return arrResult
    End Function

    ''' <summary>
    ''' Socket variant: sends through SendTCPData and logs each outcome (sending, send failure,
    ''' reply or no reply) to the TCPComms log under m_szAppPath.
    ''' </summary>
    Private Function SendAndRead(ByVal arrSendBytes As Byte(), ByVal objConfig As cPrinterConfig, ByVal objPort As Net.Sockets.Socket) As Byte()

        Dim arrResult As Byte() = Nothing
        If arrSendBytes Is Nothing = False Then
            cLog.Log(m_szAppPath, cLog.eLogType.TCPComms, "Sending Data")
            If SendTCPData(arrSendBytes, objPort, Nothing, Nothing) = True Then
                arrResult = ReadPortBytes(objPort, 1)
                If arrResult Is Nothing = False Then
                    cLog.Log(m_szAppPath, cLog.eLogType.TCPComms, "Got Data")
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.TCPComms, "Failed To Get Data")
                End If
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.TCPComms, "Sending Failed")
            End If
        End If

        Return arrResult

    End Function

    ''' <summary>
    ''' LPT overload of the two-step status query, with the same rules as the serial one.
    ''' </summary>
    Private Function GetPaperStatusComms(ByVal objPrinterRec As cPrintersRec, ByVal objConfig As cPrinterConfig, ByVal objPort As cLPT) As eNumPrinterPaperStatus
        Dim arrByteToSend As Byte()
        Dim arrByteRead As Byte() = Nothing
        Dim arrByteRead2 As Byte() = Nothing
        arrByteToSend = PrinterStatusBytes(objPrinterRec)
        arrByteRead = SendAndRead(arrByteToSend, objConfig, objPort)
        If arrByteRead Is Nothing = False Then
            arrByteToSend = PrinterOffLineBytes(objPrinterRec)
            arrByteRead2 = SendAndRead(arrByteToSend, objConfig, objPort)
        End If
        Return GetPaperStatus(arrByteRead, arrByteRead2)

    End Function

    ''' <summary>
    ''' USB overload of the two-step status query, with the same rules as the serial one.
    ''' </summary>
    Private Function GetPaperStatusComms(ByVal objPrinterRec As cPrintersRec, ByVal objConfig As cPrinterConfig, ByVal objPort As cUSB) As eNumPrinterPaperStatus
        Dim arrByteToSend As Byte()
        Dim arrByteRead As Byte() = Nothing
        Dim arrByteRead2 As Byte() = Nothing
        arrByteToSend = PrinterStatusBytes(objPrinterRec)
        arrByteRead = SendAndRead(arrByteToSend, objConfig, objPort)
        If arrByteRead Is Nothing = False Then
            arrByteToSend = PrinterOffLineBytes(objPrinterRec)
            arrByteRead2 = SendAndRead(arrByteToSend, objConfig, objPort)
        End If
        Return GetPaperStatus(arrByteRead, arrByteRead2)

    End Function

    ''' <summary>
    ''' Socket overload of the two-step status query. Each send and read is logged by the socket
    ''' SendAndRead.
    ''' </summary>
    Private Function GetPaperStatusComms(ByVal objPrinterRec As cPrintersRec, ByVal objConfig As cPrinterConfig, ByVal objPort As Net.Sockets.Socket) As eNumPrinterPaperStatus
        Dim arrByteToSend As Byte()
        Dim arrByteRead As Byte() = Nothing
        Dim arrByteRead2 As Byte() = Nothing
        arrByteToSend = PrinterStatusBytes(objPrinterRec)
        arrByteRead = SendAndRead(arrByteToSend, objConfig, objPort)
        If arrByteRead Is Nothing = False Then
            arrByteToSend = PrinterOffLineBytes(objPrinterRec)
            arrByteRead2 = SendAndRead(arrByteToSend, objConfig, objPort)
        End If
        Return GetPaperStatus(arrByteRead, arrByteRead2)

    End Function

End Class
