' Turns images into byte streams for receipt and label printers. A Bitmap, either loaded from a
' file or drawn from text by TextToImage, is saved as BMP bytes and written as a dash-separated
' hex string by FileHexString. GetImageData decodes that string back into a Bitmap and emits
' either ZPL graphic commands built by GetZebraImageData or an ESC-prefixed bit-image stream built
' by MakeBMPData. Every builder appends through AddToArray, which also mirrors each byte as a
' character in the result's m_szData, keeping the byte array and the string in step.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class cImageData

    ''' <summary>
    ''' Result of the hex and image builders. m_arrBytes holds the bytes, m_szData holds the same
    ''' bytes as one character each, and m_szHexStringData holds their dash-separated hex form.
    ''' </summary>
    Public Class cGetImageDataResult
        Public m_arrBytes As Byte()
        Public m_szError As String
        Public m_bError As Boolean
        Public m_iCols As Integer
        Public m_iRows As Integer
        Public m_szData As String
        Public m_szHexStringData As String

        Public Sub New()
            m_szData = String.Empty
            m_szHexStringData = String.Empty
        End Sub
    End Class

    Public Class cGetTextToImageResult
        Public m_szError As String
        Public m_bError As Boolean
        Public m_arrBytes As Byte()
        Public m_szData As String

        Public Sub New()
            m_szData = String.Empty
        End Sub
    End Class

    Public Class cBitmapData
        ''' <summary>
        ''' One Boolean per pixel in row-major order at index y * Width + x, True for a dark dot.
        ''' </summary>
        Private m_objDots As System.Collections.BitArray
        Private m_iHeight As Int32
        Private m_iWidth As Int32
        Private m_bError As Boolean
        Private m_szError As String

#Region "ErrorText"
        Public Property ErrorText() As String
            Get
                If m_szError Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szError
                End If
            End Get
            Set(ByVal value As String)
                m_szError = value
            End Set
        End Property
#End Region

#Region "HasError"
        Public Property HasError() As Boolean
            Get
                Return m_bError
            End Get
            Set(ByVal value As Boolean)
                m_bError = value
            End Set
        End Property
#End Region

#Region "Dots"
        Public Property Dots() As System.Collections.BitArray
            Get
                Return m_objDots
            End Get
            Set(ByVal value As System.Collections.BitArray)
                m_objDots = value
            End Set
        End Property
#End Region

#Region "Height"
        Public Property Height() As Int32
            Get
                Return m_iHeight
            End Get
            Set(ByVal value As Int32)
                m_iHeight = value
            End Set
        End Property
#End Region

#Region "Width"
        Public Property Width() As Int32
            Get
                Return m_iWidth
            End Get
            Set(ByVal value As Int32)
                m_iWidth = value
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' m_iCols is the number of bytes per row, m_iRows is the row count, and m_iTotal is their
    ''' product, the three figures the ZPL ^GFA command needs.
    ''' </summary>
    Private Class cGetBmpDataResult
        Public m_arrBytes As Byte()
        Public m_iCols As Integer
        Public m_iRows As Integer
        Public m_iTotal As Integer
    End Class

    ''' <summary>
    ''' Appends arrToAdd to arrMain, creating arrMain when it is Nothing. An empty or Nothing
    ''' arrToAdd changes nothing. szData receives one Chr per appended byte only when it is not
    ''' Nothing, which is why the result classes start m_szData as String.Empty.
    ''' </summary>
    Private Sub AddToArray(ByVal arrToAdd As Byte(), ByRef arrMain As Byte(), ByRef szData As String)
        Dim objByte As Byte
        Dim lArrayLen As Long

        If arrToAdd IsNot Nothing AndAlso arrToAdd.Length > 0 Then
            If arrMain IsNot Nothing Then
                lArrayLen = arrMain.Length
                ReDim Preserve arrMain(CInt(lArrayLen + arrToAdd.Length - 1))
            Else
                ReDim arrMain(arrToAdd.Length - 1)
            End If
            ' lArrayLen stays 0 when arrMain was Nothing, so the first copy lands at index 0.
            System.Array.Copy(arrToAdd, 0, arrMain, lArrayLen, arrToAdd.Length)
            If Not szData Is Nothing Then
                For Each objByte In arrToAdd
                    szData = szData & Chr(objByte)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Measures the text with a scratch bitmap, draws it black on white in a bitmap of exactly that
    ''' size, then passes it through FileHexString and GetImageData and returns the printer bytes.
    ''' If the font can't be created, nothing is drawn and the result holds neither bytes nor an
    ''' error.
    ''' </summary>
    Public Function TextToImage(ByVal szTextData As String, ByVal szFont As String, ByVal iFontSize As Integer, ByVal eFormat As StringAlignment, ByVal eFontStyle As FontStyle, ByVal eJustify As cPrintDocLine.enumJustify, ByVal iPad As Integer, ByVal objPrinterRec As EposDatabase.cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, ByRef iyPos As Integer) As cGetTextToImageResult
        Dim objRet As cGetTextToImageResult
        Dim bmpMain As Bitmap
        Dim bmp As Bitmap
        Dim bdResult As cBitmapData
        Dim objFont As Font
        Dim sz As SizeF
        Dim iWidth As Integer
        Dim iHeight As Integer
        Dim g As Graphics
        Dim r As cGetImageDataResult
        Dim ob As cImageData

        objRet = New cGetTextToImageResult
        objRet.m_szError = String.Empty

        bmpMain = Nothing
        bdResult = New cBitmapData
        Try
            objFont = New Font(szFont, iFontSize, eFontStyle)
        Catch ex As Exception
            objFont = Nothing
        End Try

        iWidth = 0
        iHeight = 0
        Dim szMsg As String = String.Empty
        If objFont IsNot Nothing Then

            ' The 100 by 100 bitmap only supplies a Graphics object for MeasureString. Its size
            ' does not limit the measurement.
            bmp = New Bitmap(100, 100)
            g = Graphics.FromImage(bmp)
            If g IsNot Nothing Then
                sz = g.MeasureString(szTextData, objFont)
                g.Dispose()
                g = Nothing
                ' Sizes are rounded up so that the last, partly covered pixel of the text still
                ' fits.
                iWidth = CInt(EposDatabase.cUtilities.RoundUp(CDbl(sz.Width), 0))
                iHeight = CInt(EposDatabase.cUtilities.RoundUp(CDbl(sz.Height), 0))
            End If
            bmp.Dispose()
            Try
                ' A zero measured size makes this constructor throw, and the failure is reported
                ' as an error in the result.
                bmpMain = New Bitmap(iWidth, iHeight)
            Catch ex As Exception
                bdResult.HasError = True
                bdResult.ErrorText = "Failed To Load Bitmap: " & ex.Message
                objRet.m_bError = True
                objRet.m_szError = bdResult.ErrorText
                bmpMain = Nothing
            End Try
            If bmpMain IsNot Nothing Then

                Try
                    g = Graphics.FromImage(bmpMain)
                Catch ex As Exception
                    g = Nothing
                End Try
                If g IsNot Nothing Then
                    g.Clear(Color.White)
                    Dim sf As New StringFormat()
                    sf.Alignment = eFormat
                    ' Centres the text vertically within a rectangle of exactly the measured
                    ' height. eFormat controls only horizontal placement.
                    sf.LineAlignment = StringAlignment.Center
                    Dim bdRect As RectangleF = New RectangleF(0, 0, iWidth, iHeight)
                    CustomControl.cBaseDraw.DrawString(g, szTextData, objFont, Brushes.Black, bdRect, sf)
                    sf.Dispose()
                    sf = Nothing
                    ob = New cImageData()
                    r = ob.FileHexString(bmpMain)
                    ' Always passes eNone, so text images are never wrapped in the centring
                    ' commands. iyPos is passed on for the ZPL field origin.
                    r = ob.GetImageData(r.m_szHexStringData, cPrintDocLine.enumJustify.eNone, objPrinterRec, objPrinterConfig, iyPos)
                    ' Bytes are copied only on success with data, so a failed conversion leaves
                    ' m_arrBytes as Nothing.
                    If r.m_bError = False AndAlso r.m_szData IsNot Nothing AndAlso r.m_szData.Length > 0 Then
                        AddToArray(r.m_arrBytes, objRet.m_arrBytes, objRet.m_szData)
                    End If
                    g.Dispose()
                    g = Nothing

                End If
                bmpMain.Dispose()
                bmpMain = Nothing

            End If

            objFont.Dispose()
            objFont = Nothing

        End If

        Return objRet
    End Function

#Region "File To HexString"
    ''' <summary>
    ''' Loads the file into a Bitmap and hands it to the Bitmap overload. A missing file or a load
    ''' failure is returned through m_bError with a message instead of throwing.
    ''' </summary>
    Public Function FileHexString(ByVal szFileName As String) As cGetImageDataResult
        Dim bmp As Bitmap
        Dim objRet As cGetImageDataResult

        objRet = New cGetImageDataResult
        objRet.m_szError = String.Empty
        If System.IO.File.Exists(szFileName) = True Then
            bmp = Nothing
            Try
                bmp = New Bitmap(szFileName)
            Catch ex As Exception
                objRet.m_bError = True
                objRet.m_szError = "Failed To Load Bitmap: " & ex.Message
                bmp = Nothing
            End Try
            If bmp IsNot Nothing Then
                objRet = FileHexString(bmp)
                ' The overload has already written the image out as bytes, so the Bitmap can be
                ' released here.
                bmp.Dispose()
                bmp = Nothing
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "Image Does Not Exist"
        End If
        Return objRet
    End Function

    Public Function FileHexString(ByVal objImage As Bitmap) As cGetImageDataResult
        Dim ms As MemoryStream
        Dim bmpData As cGetImageDataResult
        Dim arrBytes As Byte()

        ms = New MemoryStream
        bmpData = New cGetImageDataResult
        ' The image is saved as BMP whatever its source format, so DecodeFileHexString always
        ' receives a BMP stream.
        objImage.Save(ms, ImageFormat.Bmp)
        arrBytes = ms.ToArray
        ms.Close()
        ms.Dispose()
        ms = Nothing
        bmpData.m_arrBytes = arrBytes
        If arrBytes IsNot Nothing Then
            ' Produces two hex digits per byte joined by dashes, so bytes 1 and 255 give "01-FF".
            ' DecodeFileHexString splits on the same dash.
            bmpData.m_szHexStringData = BitConverter.ToString(arrBytes)
        Else
            bmpData.m_szHexStringData = String.Empty
        End If
        Return bmpData
    End Function
#End Region

#Region "DecodeFileHexString"
    ''' <summary>
    ''' Reverses FileHexString: each dash-separated pair is parsed as a hex byte, and the bytes are
    ''' loaded as an image. If the bytes can't be loaded as an image, the result is Nothing.
    ''' </summary>
    Public Function DecodeFileHexString(ByVal szHexString As String) As Bitmap
        Dim bmp As Bitmap
        Dim arrSplit As String()
        Dim arrBytes As Byte() = New Byte(0) {}
        Dim szStr As String
        Dim stream As MemoryStream
        Dim bImageData As Byte()
        Dim i As Integer

        arrSplit = szHexString.Split(CChar("-"))
        bmp = Nothing
        bImageData = Nothing
        If arrSplit.Length > 0 Then
            ReDim bImageData(arrSplit.Length - 1)
            For Each szStr In arrSplit
                ' The "&H" prefix makes CByte read the token as hexadecimal, so "FF" becomes 255.
                bImageData(i) = CByte("&H" & szStr)
                i = (i + 1)
            Next
            If bImageData IsNot Nothing Then
                stream = New MemoryStream(bImageData)
                Try
                    Using bmpTemp As New Bitmap(stream)
                        ' The image is copied because a Bitmap built from a stream needs that
                        ' stream open for its whole life. The copy lets the stream be closed
                        ' below.
                        bmp = New Bitmap(bmpTemp)
                    End Using
                Catch ex As Exception
                    bmp = Nothing
                End Try
                stream.Close()
                stream.Dispose()
                stream = Nothing
            End If
        End If
        Return bmp
    End Function
#End Region

#Region "MakeBMPData"
    ''' <summary>
    ''' Turns each pixel into a dot or a blank by a threshold, then packs the dots into bands of 24
    ''' rows made of column bytes, each band led by a bit-image header and ended by a line feed.
    ''' </summary>
    Private Function MakeBMPData(ByVal objImage As Bitmap) As cGetImageDataResult
        Dim bmpData As cGetImageDataResult
        Dim bmpSizedData As cBitmapData
        Dim iVal As Integer
        Dim iPos As Integer
        Dim iThreshold As Integer
        Dim iOffset As Integer
        Dim dRatio As Double

        bmpData = New cGetImageDataResult
        bmpData.m_szError = String.Empty
        iThreshold = 127
        iPos = 0
        iOffset = 0
        bmpSizedData = New cBitmapData
        ' iOffset is set to 0 above, so the image keeps its own size and dRatio stays 0. The pixel
        ' lookup below therefore reads each pixel directly.
        If iOffset > 0 Then
            dRatio = iOffset / objImage.Width
            bmpSizedData.Height = CInt(objImage.Height * dRatio)
            bmpSizedData.Width = CInt(objImage.Width * dRatio)
        Else
            bmpSizedData.Height = objImage.Height
            bmpSizedData.Width = objImage.Width
        End If
        bmpSizedData.Dots = New System.Collections.BitArray(bmpSizedData.Width * bmpSizedData.Height)

        For ypos As Integer = 0 To bmpSizedData.Height - 1
            For xpos As Integer = 0 To bmpSizedData.Width - 1
                Dim nx As Integer
                Dim ny As Integer
                Dim oc As Color
                If dRatio > 0 Then
                    nx = CInt(xpos / dRatio)
                    ny = CInt(ypos / dRatio)
                Else
                    nx = xpos
                    ny = ypos
                End If

                Try
                    oc = objImage.GetPixel(nx, ny)
                    ' Computes a weighted grey level from 0 to 255, and anything below 127 counts
                    ' as dark. Example: (100, 50, 0) gives 30 + 29.5 + 0, rounded to 60, which is
                    ' a dot, while (200, 200, 200) gives 200, which is blank.
                    iVal = CInt(oc.R * 0.3 + oc.G * 0.59 + oc.B * 0.11)
                    bmpSizedData.Dots(iPos) = iVal < iThreshold
                Catch ex As Exception
                End Try
                iPos = iPos + 1
            Next
        Next

        ' Bit image mode
        Dim arrwidth As Byte() = BitConverter.GetBytes(bmpSizedData.Width)
        Dim y As Integer = 0
        Dim yPixel As Integer
        Dim objByteVal As Integer
        Dim arrNewLine As Byte()
        ' The five-byte header is ESC (27), "*" (42) and mode 33, followed by the width's two
        ' lowest bytes in BitConverter order, low byte first on little-endian machines. Widths
        ' above 65535 therefore do not fit.
        Dim arrIMG As Byte() = New Byte(4) {}
        arrIMG(0) = 27
        arrIMG(1) = 42
        arrIMG(2) = 33
        arrIMG(3) = CByte(arrwidth(0))
        arrIMG(4) = CByte(arrwidth(1))
        ' Each pass emits one band of 24 pixel rows, and the header is repeated for every band.
        While y < bmpSizedData.Height
            AddToArray(arrIMG, bmpData.m_arrBytes, bmpData.m_szData)
            For x As Integer = 0 To bmpSizedData.Width - 1
                ' Three bytes per column cover the band's 24 rows, 8 rows each, with the topmost
                ' row in the high bit (128).
                For k As Integer = 0 To 2
                    iVal = 0
                    yPixel = 128
                    For j As Integer = 0 To 7
                        ' Because y steps by 24, y \ 8 + k selects the k-th group of 8 rows in the
                        ' band, so the row is y + 8k + j. Example: Width 10, y 24, k 1, j 0 and x
                        ' 2 give (4 * 8 + 0) * 10 + 2 = 322, which is row 32, column 2.
                        Dim iPosition As Integer = (((y \ 8 + k) * 8 + j) * bmpSizedData.Width + x)
                        Dim bDot As Boolean = False
                        ' In the last band, rows past the bottom of the image index beyond Dots
                        ' and print as blank.
                        If iPosition < bmpSizedData.Dots.Length Then bDot = bmpSizedData.Dots(iPosition)
                        If bDot Then
                            iVal = (iVal + yPixel)
                        End If
                        yPixel = CInt(yPixel / 2)
                    Next
                    objByteVal = CByte(iVal)
                    arrNewLine = New Byte(0) {}
                    arrNewLine(0) = CByte(objByteVal)
                    AddToArray(arrNewLine, bmpData.m_arrBytes, bmpData.m_szData)
                Next
            Next
            y = y + 24
            arrNewLine = New Byte(0) {}
            ' Line feed 10 ends the band, and GetImageData sets the line spacing so that
            ' consecutive bands meet.
            arrNewLine(0) = 10
            AddToArray(arrNewLine, bmpData.m_arrBytes, bmpData.m_szData)
        End While
        bmpData.m_szHexStringData = BitConverter.ToString(bmpData.m_arrBytes)
        Return bmpData
    End Function
#End Region

#Region "MakeImageData"
    ''' <summary>
    ''' Makes the same file checks as FileHexString but returns the bit-image bytes from MakeBMPData
    ''' instead of BMP hex.
    ''' </summary>
    Private Function MakeImageData(ByVal szFileName As String) As cGetImageDataResult
        Dim bmp As Bitmap
        Dim objRet As cGetImageDataResult

        objRet = New cGetImageDataResult
        objRet.m_szError = String.Empty
        If System.IO.File.Exists(szFileName) = True Then
            bmp = Nothing
            Try
                bmp = New Bitmap(szFileName)
            Catch ex As Exception
                objRet.m_bError = True
                objRet.m_szError = "Failed To Load Bitmap: " & ex.Message
                bmp = Nothing
            End Try
            If bmp IsNot Nothing Then
                objRet = MakeBMPData(bmp)
                bmp.Dispose()
                bmp = Nothing
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "Image Does Not Exist"
        End If
        Return objRet
    End Function
#End Region

#Region "GetZebraImageData"
    ''' <summary>
    ''' Packs the bitmap into rows of bytes for a ZPL graphic field, 8 pixels per byte with the most
    ''' significant bit first. A pixel counts as a dot unless R, G and B all exceed 230.
    ''' </summary>
    Private Function GetZebraImageData(ByVal objLogoBMP As Bitmap) As cGetBmpDataResult
        Dim iRemainder As Integer
        Dim iCnt As Integer = 0
        Dim iLen As Integer
        Dim arr As ArrayList
        Dim iByteCnt As Integer
        Dim iByteVal As Integer
        Dim iNum As Integer
        Dim iCols As Integer
        Dim iRows As Integer
        Dim iTotal As Integer
        Dim iCol As Integer
        Dim iRow As Integer
        Dim iStartPixel As Integer
        Dim colPixel As Color
        Dim objRet As cGetBmpDataResult


        arr = New ArrayList
        iByteVal = 0
        iByteCnt = 0
        objRet = New cGetBmpDataResult

        EposDatabase.cUtilities.DivRem(objLogoBMP.Width, 8, iRemainder)
        iLen = objLogoBMP.Width
        ' Width is rounded up to a multiple of 8 so that no byte spans two rows. Example: width 50
        ' gives iLen 56, which is seven bytes per row.
        If iRemainder > 0 Then
            iLen = 0
            While iLen < objLogoBMP.Width
                iLen = iLen + 8
            End While
        End If

        iStartPixel = 128
        iNum = 0
        ' Despite its name, iCols holds the pixel height and serves as the row count.
        iCols = objLogoBMP.Height
        Try
            objRet.m_iCols = CInt(iLen / 8)
            objRet.m_iRows = iCols
        Catch ex As Exception
        End Try
        objRet.m_arrBytes = Nothing
        For iRow = 0 To (iCols - 1)
            For iCol = 0 To (iLen - 1)
                ' Padding columns past the image width add no bit, so they print blank.
                If iRow >= objLogoBMP.Height Or iCol >= objLogoBMP.Width Then
                Else
                    colPixel = objLogoBMP.GetPixel(iCol, iRow)
                    If Not (colPixel.R > 230 And colPixel.G > 230 And colPixel.B > 230) Then
                        iNum = iNum + iStartPixel
                    End If
                End If
                ' After the eighth pixel, the byte is stored and the bit weight restarts at 128.
                If iByteCnt = 7 Then
                    arr.Add(iNum)
                    Dim iSize As Integer
                    If objRet.m_arrBytes Is Nothing Then
                        iSize = 0
                    Else
                        iSize = objRet.m_arrBytes.Length
                    End If
                    ReDim Preserve objRet.m_arrBytes(iSize)
                    objRet.m_arrBytes(iSize) = CByte(iNum)
                    iByteCnt = 0
                    iStartPixel = 128
                    iNum = 0
                Else
                    iByteCnt = iByteCnt + 1
                    iStartPixel = CInt(iStartPixel / 2)
                End If
            Next
        Next
        ' Example: a 50 by 20 bitmap gives 7 * 20 = 140 bytes.
        objRet.m_iTotal = objRet.m_iCols * objRet.m_iRows
        Return objRet
    End Function
#End Region

#Region "GetImageData"
    ''' <summary>
    ''' Decodes the BMP hex from FileHexString and builds printer bytes according to
    ''' objPrinterConfig.PrintType. eZPL gets ZPL field commands, and every other type gets the
    ''' bit-image stream with line spacing and optional centring commands. An empty string or an
    ''' image that can't be decoded returns an empty result with no error.
    ''' </summary>
    Public Function GetImageData(ByVal szHexString As String, ByVal eJustify As cPrintDocLine.enumJustify, ByVal objPrinterRec As EposDatabase.cPrintersRec, ByVal objPrinterConfig As cPrinterConfig, ByRef iyPos As Integer) As cImageData.cGetImageDataResult
        Dim objImagedata As cGetImageDataResult
        Dim objBmpData As cGetBmpDataResult
        Dim szHex As String
        Dim arr As ArrayList
        Dim arrData As Byte()
        Dim objImage As Bitmap

        objImagedata = New cGetImageDataResult
        objImagedata.m_szError = String.Empty

        If szHexString IsNot Nothing AndAlso szHexString.Length > 0 Then

            objImage = Me.DecodeFileHexString(szHexString)

            If objImage IsNot Nothing Then
                Select Case objPrinterConfig.PrintType
                    Case cPrinterConfig.ePrintType.eZPL
                        objBmpData = GetZebraImageData(objImage)
                        szHex = BitConverter.ToString(objBmpData.m_arrBytes)
                        ' ^GFA takes one continuous run of hex digits without separators.
                        szHex = Replace(szHex, "-", String.Empty)
                        arr = New ArrayList
                        ' ^FO sets the field origin at x 10 and y iyPos. iyPos is only read here.
                        arr.Add("^FO10," & CStr(iyPos))
                        ' The byte total is given twice, as the binary byte count and the graphic
                        ' field count, followed by the bytes per row and the data.
                        arr.Add("^GFA," & CStr(objBmpData.m_iTotal) & "," & CStr(objBmpData.m_iTotal) & "," & CStr(objBmpData.m_iCols) & "," & szHex)
                        For Each szHex In arr
                            arrData = EposDatabase.cUtilities.ConvertStringToByteArray(szHex, EposDatabase.cUtilities.EncodingFormat.ASCII)
                            AddToArray(arrData, objImagedata.m_arrBytes, objImagedata.m_szData)
                        Next
                    Case Else
                        Dim objBmpDataHex As cGetImageDataResult
                        objBmpDataHex = MakeBMPData(objImage)
                        If eJustify = cPrintDocLine.enumJustify.eCentre Then
                            Dim arrYPos As Byte()
                            arrYPos = New Byte(2) {}
                            arrYPos(0) = 27
                            ' ESC "a" (97) with 1 centres the image, and the same command with 0
                            ' after the data undoes it.
                            arrYPos(1) = 97
                            arrYPos(2) = 1
                            AddToArray(arrYPos, objImagedata.m_arrBytes, objImagedata.m_szData)
                        End If

                        ' Set Line Feed
                        Dim arrFeed As Byte()
                        arrFeed = New Byte(2) {}
                        arrFeed(0) = 27
                        ' ESC "3" (51) with 24 sets the line spacing to 24, matching the 24-row
                        ' bands so they print without gaps.
                        arrFeed(1) = 51
                        arrFeed(2) = 24
                        AddToArray(arrFeed, objImagedata.m_arrBytes, objImagedata.m_szData)

                        ' The bit-image bytes are re-read from their hex form one byte at a time
                        ' rather than copied from m_arrBytes.
                        Dim szBytes As String() = objBmpDataHex.m_szHexStringData.Split(CChar("-"))
                        Dim bActualData As Byte() = New Byte(0) {}
                        For Each szByte As String In szBytes
                            bActualData(0) = CByte("&H" & szByte)
                            AddToArray(bActualData, objImagedata.m_arrBytes, objImagedata.m_szData)
                        Next
                        ' Restore Normal Line Feed
                        Dim arrFeedEnd As Byte() = {27, 51, CByte(0)}
                        ' After the image, 30 is written back as the normal line spacing.
                        arrFeedEnd(2) = CByte(30)
                        AddToArray(arrFeedEnd, objImagedata.m_arrBytes, objImagedata.m_szData)

                        If eJustify = cPrintDocLine.enumJustify.eCentre Then
                            Dim arrYPos As Byte()
                            arrYPos = New Byte(2) {}
                            arrYPos(0) = 27
                            arrYPos(1) = 97
                            arrYPos(2) = 0
                            AddToArray(arrYPos, objImagedata.m_arrBytes, objImagedata.m_szData)
                        End If
                        ' Only this branch fills m_szHexStringData, and the ZPL branch leaves it
                        ' empty.
                        objImagedata.m_szHexStringData = BitConverter.ToString(objImagedata.m_arrBytes)
                End Select
                ' Disposed here because DecodeFileHexString returns a new Bitmap that this method
                ' owns.
                objImage.Dispose()
                objImage = Nothing
            End If

        End If
        Return objImagedata
    End Function
#End Region


End Class
