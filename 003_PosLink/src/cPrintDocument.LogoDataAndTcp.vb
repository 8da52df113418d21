' Turns a logo bitmap into the packed one-bit-per-pixel bytes that receipt and label printers
' take, and sends print jobs to network printers over a TCP socket. GetLogoData tries three
' sources in order: the converted logo held in m_objLastLogoData, then a converted file beside the
' bitmap, and last a fresh conversion of the bitmap that also writes that file, so later calls
' skip the slow per-pixel work. PrintTCP opens a socket, sends the logo once per printer number,
' then sends each copy through SendTCPData, which WriteTCPData2 splits into paced chunks. The
' close helpers release sockets and ports and clear the caller's variable, and Serialize and
' DeSerialize store a whole document in a file.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports EposDatabase.cUsb
Imports EposDatabase.cTrainingMode
Imports EposComms
Imports EposDatabase
Imports EposDatabase.cUtilities


Partial Public Class cPrintDocument

  ''' <summary>
  ''' Returns the logo bytes with the logo's size in byte columns and rows. Failures are put in
  ''' m_szError instead of being thrown, and m_arrBytes can come back Nothing with no error when no
  ''' logo bitmap can be loaded. The HP_JETLABEL_430 and PITMAN_4610 models take the small logo,
  ''' which is made from LOGO.BMP when SmallLOGO.BMP is missing.
  ''' </summary>
  Private Function GetLogoData(ByVal szAppPath As String, ByVal lblStatus As Label, ByVal objPrinterRec As EposDatabase.cPrintersRec) As cGetLogoDataResult

    Dim iStep As Integer
    Dim iColumn As Integer
    Dim iRow As Integer

    GetLogoData = New cGetLogoDataResult
    GetLogoData.m_szError = String.Empty

    Try

      Dim iColBit As Integer
      Dim bSmallLogo As Boolean
      Dim szLogoFileName As String

      iColBit = 0
      bSmallLogo = False
      szLogoFileName = String.Empty

      If objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.HP_JETLABEL_430 Then
        bSmallLogo = True
      End If

      If objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.PITMAN_4610 Then
        bSmallLogo = True
      End If

      ' A cached converted logo of the other size or packing is dropped here, so the conversion
      ' runs again for the logo this printer needs.
      If m_objLastLogoData.m_bSmallLogo <> bSmallLogo OrElse m_objLastLogoData.m_bRowPacked <> (objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.STAR_RECEIPT_TSP847) Then
        m_objLastLogoData.m_LogoPackets = Nothing
      End If
      ' Only the STAR_RECEIPT_TSP847 reads its logo row by row, and this flag is stored so the
      ' next call can tell whether the cached bytes match that packing.
      m_objLastLogoData.m_bRowPacked = (objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.STAR_RECEIPT_TSP847)

      With objPrinterRec

        ' IMAGEFORMS_TP200 takes the raw BMP file bytes, which are kept in m_BMPLogoPackets apart
        ' from the packed bytes, so each kind has its own cache hit.
        If .m_eModelNo = cPrinters.eNumPrinterModels.IMAGEFORMS_TP200 Then

          If m_objLastLogoData.m_BMPLogoPackets IsNot Nothing Then
            GetLogoData.m_iCols = m_objLastLogoData.m_LogoCols
            GetLogoData.m_iRows = m_objLastLogoData.m_LogoRows
            GetLogoData.m_arrBytes = m_objLastLogoData.m_BMPLogoPackets
            Exit Function
          End If

        Else

          ' A cached logo is returned as it is, with its columns and rows also taken from the
          ' cache.
          If m_objLastLogoData.m_LogoPackets IsNot Nothing Then
            GetLogoData.m_iCols = m_objLastLogoData.m_LogoCols
            GetLogoData.m_iRows = m_objLastLogoData.m_LogoRows
            GetLogoData.m_arrBytes = m_objLastLogoData.m_LogoPackets
            Exit Function
          End If

        End If

      End With

      Dim objMyLogo As Bitmap
      objMyLogo = Nothing

      ' The small logo is built once: a resized copy is saved as SmallLOGO.BMP, and later calls
      ' find that file and skip this block.
      If bSmallLogo = True Then

        szLogoFileName = "SmallLOGO"

        If File.Exists(szAppPath & "Images\PrinterLogo\SmallLOGO.BMP") = False Then
          If File.Exists(szAppPath & "Images\PrinterLogo\LOGO.BMP") = True Then
            Try
              objMyLogo = New Bitmap(szAppPath & "Images\PrinterLogo\LOGO.BMP")
            Catch Ex As Exception
              objMyLogo = Nothing
            End Try
            If objMyLogo IsNot Nothing Then
              Dim iWidth As Integer
              Dim iHeight As Integer
              Dim iCheckArea As Integer
              iWidth = objMyLogo.Width
              iHeight = objMyLogo.Height
              iCheckArea = iWidth * iHeight
              Dim sLogoFactor As Short
              sLogoFactor = 100
              Dim dRowColumns As Double
              Dim dColumnColumns As Double
              Dim dTotalBytes As Double
              ' At one bit per pixel, the logo needs width times height over 8 bytes; for example,
              ' 400 by 200 pixels needs 10000 bytes.
              dRowColumns = objMyLogo.Height / 8
              dColumnColumns = objMyLogo.Width / 8
              dTotalBytes = dRowColumns * dColumnColumns * 8

              ' Shrinks both sides by one percent per pass until the logo fits in 5000 bytes. The
              ' 400 by 200 logo stops at 70 percent, 280 by 140, which is 4900 bytes, because 71
              ' percent gives 284 by 142, which is 5041 bytes.
              While dTotalBytes > 5000.0
                sLogoFactor = sLogoFactor - 1
                If sLogoFactor > 0 Then
                  ' The / operator divides as Double here, and the product is rounded when it is
                  ' stored in the Integer.
                  iWidth = objMyLogo.Width / 100 * sLogoFactor
                  iHeight = objMyLogo.Height / 100 * sLogoFactor
                  iCheckArea = iWidth * iHeight
                  dRowColumns = iHeight / 8
                  dColumnColumns = iWidth / 8
                  dTotalBytes = dRowColumns * dColumnColumns * 8
                Else
                  ' If the factor reaches zero, no size fits, so both sizes go to zero and no
                  ' small logo is saved.
                  iWidth = 0
                  iHeight = 0
                  Exit While
                End If
              End While

              If iWidth > 0 And iHeight > 0 Then

                Dim objMyNewLogo As Bitmap
                Dim objMyGraphics As Graphics
                objMyNewLogo = New Bitmap(iWidth, iHeight)
                objMyGraphics = Nothing
                Try
                  Try
                    objMyGraphics = Graphics.FromImage(objMyNewLogo)
                  Catch Ex As Exception
                    objMyGraphics = Nothing
                  End Try
                  If objMyGraphics IsNot Nothing Then
                    ' Scales the whole source bitmap into the smaller one in a single draw.
                    objMyGraphics.DrawImage(objMyLogo, New Rectangle(0, 0, objMyNewLogo.Width, objMyNewLogo.Height), New Rectangle(0, 0, objMyLogo.Width, objMyLogo.Height), GraphicsUnit.Pixel)
                  End If
                  objMyNewLogo.Save(szAppPath & "Images\PrinterLogo\SmallLOGO.BMP", System.Drawing.Imaging.ImageFormat.Bmp)
                Catch
                  ' The source bitmap is released before the exception goes on to the outer
                  ' handler, which puts its message in m_szError.
                  objMyLogo.Dispose()
                  Throw
                Finally
                  If objMyGraphics IsNot Nothing Then
                    objMyGraphics.Dispose()
                    objMyGraphics = Nothing
                  End If
                  objMyNewLogo.Dispose()
                  objMyNewLogo = Nothing
                End Try

              End If

              objMyLogo.Dispose()
              objMyLogo = Nothing

            End If

          End If

        End If

      Else

        szLogoFileName = "LOGO"

      End If

      Dim szFileName As String
      ' Converted logos use a .CNV file. The TP200, ZD420 and K80 read the bitmap itself, and the
      ' TSP847 keeps its row-packed bytes in a separate _ROW.CNV file so the two packings never
      ' share a file.
      szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".CNV"
      With objPrinterRec
        Select Case .m_eModelNo
          Case cPrinters.eNumPrinterModels.IMAGEFORMS_TP200
            szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".BMP"
          Case cPrinters.eNumPrinterModels.ZEBRA_ZD420
            szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".BMP"
          Case cPrinters.eNumPrinterModels.ANKER_K80
            szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".BMP"
          Case cPrinters.eNumPrinterModels.STAR_RECEIPT_TSP847
            szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & "_ROW.CNV"
          Case Else
            szFileName = szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".CNV"
        End Select
      End With
      ' When this file exists, the function ends after this block, so the conversion below runs
      ' only when no converted file has been found.
      If File.Exists(szFileName) = True Then
        Dim objFile As FileStream
        Dim bDeleAfterClosing As Boolean
        objFile = Nothing
        bDeleAfterClosing = False
        With objPrinterRec
          Select Case .m_eModelNo
            Case cPrinters.eNumPrinterModels.IMAGEFORMS_TP200

              objFile = OpenFileStream(szFileName)
              If objFile IsNot Nothing Then

                ' The whole file, header included, is read into the cache unchanged.
                ReDim m_objLastLogoData.m_BMPLogoPackets(objFile.Length - 1)
                objFile.Read(m_objLastLogoData.m_BMPLogoPackets, 0, m_objLastLogoData.m_BMPLogoPackets.Length)

                Try

                  Dim szTypeCode As String
                  Dim sBitmapFileSizeLWord As Short
                  Dim sBitmapFileSizeHWord As Short
                  Dim sReservedLWord As Short
                  Dim sReservedHWord As Short
                  Dim sBitmapDataOffsetLWord As Short
                  Dim sBitmapDataOffsetHWord As Short
                  Dim sBitmapHeaderSize As Short
                  Dim sBitmapWidthLWord As Short
                  Dim sBitmapWidthHWord As Short
                  Dim sBitmapHeightLWord As Short

                  szTypeCode = Chr(m_objLastLogoData.m_BMPLogoPackets(0)) & Chr(m_objLastLogoData.m_BMPLogoPackets(1))

                  sBitmapFileSizeLWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 2)
                  sBitmapFileSizeHWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 6)
                  sReservedLWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 10)
                  sReservedHWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 14)
                  sBitmapDataOffsetLWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 18)
                  sBitmapDataOffsetHWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 22)
                  sBitmapHeaderSize = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 26)
                  sBitmapWidthLWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 28)
                  sBitmapWidthHWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 30)
                  sBitmapHeightLWord = BitConverter.ToInt16(m_objLastLogoData.m_BMPLogoPackets, 34)

                  If szTypeCode = "BM" Then
                  End If

                Catch Ex As Exception

                End Try

                Thread.Sleep(0)

                ' Columns and rows are copied from the cache fields, which this branch leaves as
                ' they were.
                GetLogoData.m_iCols = m_objLastLogoData.m_LogoCols
                GetLogoData.m_iRows = m_objLastLogoData.m_LogoRows
                m_objLastLogoData.m_bSmallLogo = bSmallLogo
                GetLogoData.m_arrBytes = m_objLastLogoData.m_BMPLogoPackets

              Else

                GetLogoData.m_szError = "Failed To Open File: " & szFileName
                Exit Function

              End If

            Case cPrinters.eNumPrinterModels.ZEBRA_ZD420

              Try
                objMyLogo = New Bitmap(szFileName)
              Catch Ex As Exception
                objMyLogo = Nothing
              End Try

              If objMyLogo IsNot Nothing Then
                ' The bitmap and the result go to GetZebraImageData, and no bytes are stored in
                ' the m_objLastLogoData packets for this model.
                GetZebraImageData(objMyLogo, GetLogoData)

                m_objLastLogoData.m_bSmallLogo = bSmallLogo

                objMyLogo.Dispose()
                objMyLogo = Nothing

              End If

            Case cPrinters.eNumPrinterModels.ANKER_K80

              Try
                objMyLogo = New Bitmap(szFileName)
              Catch Ex As Exception
                objMyLogo = Nothing
              End Try

              If objMyLogo IsNot Nothing Then

                ' The K80 packing runs row by row, with eight pixels per byte and the leftmost
                ' pixel in the high bit. The width is padded up to a multiple of 8 so every row
                ' starts on a new byte; for example, a 100 pixel wide logo becomes 104, which
                ' gives 13 bytes per row.
                Dim arrLogoBytes As ArrayList = New ArrayList()
                Dim iRemainder As Integer = 0
                DivRem(objMyLogo.Width, 8, iRemainder)
                Dim iWidth As Integer = objMyLogo.Width
                If iRemainder > 0 Then
                  iWidth = 0
                  While iWidth < objMyLogo.Width
                    iWidth += 8
                  End While
                End If

                Dim iBitValue As Integer = &H80
                Dim iCurrentByte As Integer = 0

                Dim iMaxWidth As Integer = iWidth
                Dim iMaxHeight As Integer = objMyLogo.Height

                Try
                  GetLogoData.m_iCols = iMaxWidth / 8
                  GetLogoData.m_iRows = iMaxHeight
                Catch Ex As Exception
                End Try

                m_objLastLogoData.m_bSmallLogo = bSmallLogo
                GetLogoData.m_arrBytes = Nothing

                ' The loops run over the padded size, and the bounds check skips GetPixel for
                ' padding pixels, which stay as clear bits.
                For iRow = 0 To iMaxHeight - 1
                  For iColumn = 0 To iMaxWidth - 1
                    If iRow >= objMyLogo.Height Or iColumn >= objMyLogo.Width Then
                      Thread.Sleep(0)
                    Else
                      Dim objCol As Color
                      objCol = objMyLogo.GetPixel(iColumn, iRow)
                      ' A pixel counts as white only when all three channels are above 230; any
                      ' darker pixel sets its bit.
                      If objCol.R > 230 And objCol.G > 230 And objCol.B > 230 Then

                      Else
                        ' Pixel is black
                        iCurrentByte = iCurrentByte + iBitValue
                      End If
                    End If

                    ' After the eighth bit the byte is complete, so it is stored and the mask
                    ' restarts at &H80.
                    If iColBit = 7 Then

                      arrLogoBytes.Add(iCurrentByte)

                      Dim lArrLen As Integer = 0
                      If GetLogoData.m_arrBytes Is Nothing Then
                      Else
                        lArrLen = GetLogoData.m_arrBytes.Length
                      End If
                      ' The result array grows by one element for each finished byte, so it ends
                      ' up holding columns times rows bytes.
                      ReDim Preserve GetLogoData.m_arrBytes(lArrLen)
                      GetLogoData.m_arrBytes(lArrLen) = iCurrentByte

                      iColBit = 0
                      iBitValue = &H80
                      iCurrentByte = 0
                    Else
                      iColBit = iColBit + 1
                      iBitValue = iBitValue / 2
                    End If
                  Next
                Next

                objMyLogo.Dispose()
                objMyLogo = Nothing

              End If

            Case Else

              ' Other models read a .CNV file, which holds one byte for the column count, one byte
              ' for the row count, and then the packed bytes.
              objFile = OpenFileStream(szFileName)
              If objFile IsNot Nothing Then

                Try

                  If objFile.Length > 3 Then

                    ' ReDim takes the upper bound, so Length - 3 gives Length - 2 elements, which
                    ' is exactly the bytes after the two header bytes.
                    ReDim m_objLastLogoData.m_LogoPackets(objFile.Length - 3)

                    Dim bytRead As Byte
                    bytRead = objFile.ReadByte()
                    m_objLastLogoData.m_LogoCols = bytRead
                    bytRead = objFile.ReadByte()
                    m_objLastLogoData.m_LogoRows = bytRead

                    objFile.Read(m_objLastLogoData.m_LogoPackets, 0, m_objLastLogoData.m_LogoPackets.Length)
                    GetLogoData.m_iCols = m_objLastLogoData.m_LogoCols
                    GetLogoData.m_iRows = m_objLastLogoData.m_LogoRows
                    m_objLastLogoData.m_bSmallLogo = bSmallLogo
                    GetLogoData.m_arrBytes = m_objLastLogoData.m_LogoPackets

                  Else

                    ' A file of three bytes or fewer cannot hold a header and data, so it is
                    ' deleted after closing, and a later call rebuilds it from the bitmap when one
                    ' exists.
                    GetLogoData.m_szError = "Invalid File: " & szFileName
                    bDeleAfterClosing = True

                  End If

                Catch Ex As Exception

                  GetLogoData.m_szError = "Invalid File: " & szFileName
                  bDeleAfterClosing = True

                End Try

              Else

                GetLogoData.m_szError = "Failed To Open File: " & szFileName

              End If

          End Select
        End With

        CloseFileStream(objFile)

        ' The delete follows the close so the file is not removed while this stream still holds
        ' it.
        If bDeleAfterClosing = True Then
          DeleteFile(szFileName)
        End If

        Exit Function

      End If

      ' This point is reached only when no converted file exists, and the bitmap is read from the
      ' .BMP file of the chosen logo name.
      If File.Exists(szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".BMP") Then
        Try
          objMyLogo = New Bitmap(szAppPath & "Images\PrinterLogo\" & szLogoFileName & ".BMP")
        Catch Ex As Exception
          objMyLogo = Nothing
        End Try
      End If

      If objMyLogo IsNot Nothing Then

        Dim iWidth As Integer
        Dim iHeight As Integer
        Dim iCheckArea As Integer

        iWidth = objMyLogo.Width
        iHeight = objMyLogo.Height

        iRow = iHeight / 8
        iColumn = iWidth / 8
        iCheckArea = iWidth * iHeight

        Dim arrLogoBytes As ArrayList = New ArrayList()

        Dim iRemainder As Integer = 0
        ' Width and height are each rounded up to the next multiple of 8; for example, 203 by 50
        ' pixels becomes 208 by 56. The added pixels are treated as white.
        DivRem(iWidth, 8, iRemainder)

        iWidth = objMyLogo.Width
        If iRemainder > 0 Then
          iWidth = 0
          While iWidth < objMyLogo.Width
            iWidth += 8
          End While
        End If

        iRemainder = 0
        DivRem(iHeight, 8, iRemainder)

        iHeight = objMyLogo.Height
        If iRemainder > 0 Then
          iHeight = 0
          While iHeight < objMyLogo.Height
            iHeight += 8
          End While
        End If

        Dim iPixels As Integer
        Dim iBitValue As Integer
        Dim iCurrentByte As Integer

        iPixels = iWidth * iHeight
        iBitValue = &H80
        iCurrentByte = 0

        SetLabelText(lblStatus, "Creating Logo File Please Wait")

        ' The TSP847 gets row-major bytes, each holding eight horizontal pixels with the leftmost
        ' one in the high bit. Because the width is a multiple of 8, every byte stays within one
        ' row.
        If objPrinterRec.m_eModelNo = cPrinters.eNumPrinterModels.STAR_RECEIPT_TSP847 Then
          For iRow = 0 To iHeight - 1
            For iColumn = 0 To iWidth - 1
              If iRow >= objMyLogo.Height Or iColumn >= objMyLogo.Width Then
                Thread.Sleep(0)
              Else
                Dim objCol As Color
                objCol = objMyLogo.GetPixel(iColumn, iRow)
                If objCol.R > 230 And objCol.G > 230 And objCol.B > 230 Then

                Else
                  ' Pixel is black
                  iCurrentByte = iCurrentByte + iBitValue
                End If
              End If

              If iColBit = 7 Then

                arrLogoBytes.Add(iCurrentByte)
                iColBit = 0
                iBitValue = &H80
                iCurrentByte = 0
              Else
                iColBit = iColBit + 1
                iBitValue = iBitValue / 2
              End If

            Next iColumn
          Next iRow
        Else
          ' Other models get column-major bytes, each holding eight vertically stacked pixels with
          ' the top one in the high bit. Because the height is a multiple of 8, each column yields
          ' height over 8 bytes before the next column starts.
          For iColumn = 0 To iWidth - 1
            For iRow = 0 To iHeight - 1
              If iRow >= objMyLogo.Height Or iColumn >= objMyLogo.Width Then
                Thread.Sleep(0)
              Else
                Dim objCol As Color
                objCol = objMyLogo.GetPixel(iColumn, iRow)
                If objCol.R > 230 And objCol.G > 230 And objCol.B > 230 Then

                Else
                  ' Pixel is black
                  iCurrentByte = iCurrentByte + iBitValue
                End If
              End If

              ' iStep starts at zero from its declaration, since no earlier code in this function
              ' changes it.
              If iStep = 7 Then

                arrLogoBytes.Add(iCurrentByte)
                iStep = 0
                iBitValue = &H80
                iCurrentByte = 0

              Else
                iStep = iStep + 1
                iBitValue = iBitValue / 2
              End If
            Next iRow
          Next iColumn
        End If

        objMyLogo.Dispose()
        objMyLogo = Nothing

        ' Both sizes become counts of 8-pixel units, so the 208 by 56 logo is 26 columns by 7
        ' rows. The byte count is columns times rows times 8, which here is 1456.
        iHeight = iHeight / 8
        iWidth = iWidth / 8

        GetLogoData.m_iCols = iWidth
        GetLogoData.m_iRows = iHeight

        m_objLastLogoData.m_LogoCols = GetLogoData.m_iCols
        m_objLastLogoData.m_LogoRows = GetLogoData.m_iRows

        SetLabelText(lblStatus, "Logo File Created")

        ' The ArrayList of Integers is copied into a Byte array for the file write and the cache.
        Dim aPackets() As Byte
        ReDim aPackets(arrLogoBytes.Count - 1)
        For iStep = 0 To arrLogoBytes.Count - 1
          aPackets(iStep) = arrLogoBytes.Item(iStep)
        Next

        Dim objFile As FileStream
        Dim bytWrite As Byte

        objFile = Nothing
        objFile = CreateFileStream(szFileName)
        If objFile Is Nothing Then
          GetLogoData.m_szError = "Failed To Open File: " & szFileName
          Exit Function
        End If

        ' The file header stores the column and row counts as single bytes, the same layout the
        ' reading branch above expects, so each count must fit in 0 to 255.
        bytWrite = m_objLastLogoData.m_LogoCols
        objFile.WriteByte(bytWrite)
        bytWrite = m_objLastLogoData.m_LogoRows
        objFile.WriteByte(bytWrite)

        objFile.Write(aPackets, 0, aPackets.Length)

        CloseFileStream(objFile)

        m_objLastLogoData.m_bSmallLogo = bSmallLogo
        m_objLastLogoData.m_LogoPackets = aPackets

      End If

      ' A small logo of more than 16000 bytes is dropped from the cache and returned as Nothing,
      ' so no oversized small logo is sent.
      If m_objLastLogoData.m_LogoPackets IsNot Nothing AndAlso m_objLastLogoData.m_bSmallLogo = True AndAlso m_objLastLogoData.m_LogoPackets.Length > 16000 Then
        m_objLastLogoData.m_LogoPackets = Nothing
      End If
      ' The result bytes come from the cache, which holds the newly converted bytes, or Nothing
      ' when no bitmap could be loaded.
      GetLogoData.m_arrBytes = m_objLastLogoData.m_LogoPackets

    Catch Ex As Exception
      GetLogoData.m_szError = Ex.Message
    End Try

  End Function

  ''' <summary>
  ''' Prints each selected copy to a network printer and returns True when every send succeeds. The
  ''' reason for a failure goes to LastError and the paper state goes to PrinterPaperStatus. If no
  ''' copy is selected to print, the result stays True.
  ''' </summary>
  Private Function PrintTCP(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objPrinterRec As EposDatabase.cPrintersRec) As Boolean

    If objPrinterRec Is Nothing Then
      Return False
    End If

    Dim objSocket As Socket
    Dim szError As String

    objSocket = Nothing
    szError = String.Empty

    With objPrinterRec

      Dim ePrinter As EposDatabase.cPrinters.eNumPrinterModels
      ePrinter = .m_eModelNo

      Dim bSend As Boolean
      bSend = True

      Dim objTCP As EposComms.cTCPClient2.cOpenPortResult
      Dim objPrintConfig As cPrinterConfig

      objPrintConfig = FindConfig(ePrinter, objPrinterRec)

      TimeOutSeconds = objPrinterRec.TimeOutSeconds

      ' The port is opened with the configuration found for this model and with its send buffer
      ' size, and the socket comes back through the ByRef argument.
      objTCP = OpenTCPPort(Nothing, objPrintConfig, objSocket, objPrinterRec, objPrintConfig.SendBufferSize, 3, objPrinterRec.GetPrinterStatus)

      LastError = objTCP.m_szError
      PrinterPaperStatus = objTCP.m_ePaperStatus

      If objTCP.m_eResult = cTCPClient2.eComPortStatus.Ok Then

        ' The logo goes out at most once per printer number, and only when the document asks for
        ' it and the printer record allows graphics.
        If (SendLogo = True AndAlso objPrinterRec.m_bDontSendGraphicLogo = False) AndAlso objSocket IsNot Nothing AndAlso LogoSentToPrinter(objPrinterRec.m_lPrinterNo) = False Then
          ' The printer is marked as having the logo before the send starts.
          SetLogoSentToPrinter(objPrinterRec.m_lPrinterNo, True)
          If objThisEcr.Platform = cECRRec.eNumPlatform.WINDOWS Then
            SendLogoToPrinter(szAppPath, objThisEcr, objPrinterRec, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, objSocket, False)
          End If
        End If

        LastError = String.Empty

        For iStep As Integer = 1 To NoOfCopies

          Dim bPrint As Boolean
          ' A positive OnlyPrintCopyNo picks that one copy out of NoOfCopies, while zero or less
          ' prints them all. For example, NoOfCopies 3 with OnlyPrintCopyNo 2 sends only the
          ' second copy.
          If OnlyPrintCopyNo > 0 Then
            If iStep = OnlyPrintCopyNo Then
              bPrint = True
            Else
              bPrint = False
            End If
          Else
            bPrint = True
          End If

          If bPrint = True Then

            Dim arrPrint() As Byte
            ' The print bytes are built for each copy, since the copy number is passed in.
            arrPrint = PrintArray(objPrinterRec, objPrintConfig, SendLogo, iStep, True)

            If arrPrint IsNot Nothing Then
              ' The lock keeps sends that share m_objPrintLock from overlapping, and the pauses
              ' around the send give the printer time before the next step.
              SyncLock m_objPrintLock
                Thread.Sleep(100)

                bSend = SendTCPData(arrPrint, objSocket, Nothing, Nothing)
                If bSend = False Then
                  LastError = "Failed To Send Data"
                  Exit For
                Else
                  Thread.Sleep(500)

                  If objPrinterRec.GetPrinterStatus = True Then
                    ' Paper status is read after each copy only when the printer record asks for
                    ' status.
                    PrinterPaperStatus = GetPaperStatusComms(objPrinterRec, objPrintConfig, objSocket)
                  End If

                End If
              End SyncLock
            Else
              ' A copy with no bytes stops the loop and counts as a failed print.
              bSend = False
              LastError = "No Bytes To Send To Printer"
              Exit For
            End If

          End If

        Next

      Else

        bSend = False
        LastError = "Failed To Connect To: " & objPrinterRec.IPAddress

      End If

      ' CloseSocket runs at the end of both the success branch and the failure branch.
      CloseSocket(objSocket)

      Return bSend

    End With

  End Function

  ''' <summary>
  ''' Reads Connected inside a handler, so a socket in a bad state is reported as not connected
  ''' instead of throwing. A Nothing socket is logged and gives False.
  ''' </summary>
  Private Function SocketConnected(ByRef objSocket As Socket) As Boolean

    SocketConnected = False

    If objSocket IsNot Nothing Then
      Try
        SocketConnected = objSocket.Connected
      Catch Ex As Exception
        cLog.Log(m_szAppPath, cLog.eLogType.PRINTING, "In cPrintDoc.SocketConnected EX: " & Ex.Message, cLog.SeverityLevel.WARN)
        Return False
      End Try
    Else
      cLog.Log(m_szAppPath, cLog.eLogType.PRINTING, "In cPrintDoc.SocketConnected No Socket")
    End If

  End Function

  ''' <summary>
  ''' Shutdown runs only on a connected socket, because Shutdown on an unconnected socket raises an
  ''' error. Close is then tried in any case, and all errors are ignored.
  ''' </summary>
  Private Sub CloseSocket(ByRef objSocket As Socket)
    If objSocket IsNot Nothing Then
      If SocketConnected(objSocket) Then
        Try
          objSocket.Shutdown(SocketShutdown.Both)
        Catch Ex As Exception

        End Try
      End If
      Try
        objSocket.Close()
      Catch Ex As Exception

      End Try
      ' Clearing the ByRef parameter sets the caller's variable to Nothing, so a second call does
      ' nothing.
      objSocket = Nothing
    End If
  End Sub


  ''' <summary>
  ''' Like the other ClosePort overloads, this closes the port while ignoring errors, then clears
  ''' the caller's reference through ByRef.
  ''' </summary>
  Private Sub ClosePort(ByRef objPort As cLPT)
    If objPort IsNot Nothing Then
      Try
        objPort.ClosePort()
      Catch Ex As Exception

      End Try
      objPort = Nothing
    End If
  End Sub

  Private Sub ClosePort(ByRef objPort As cUSB)
    If objPort IsNot Nothing Then
      Try
        objPort.ClosePort()
      Catch Ex As Exception

      End Try
      objPort = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Waits 100 ms, closes the port only if it is open, then disposes it. Close and dispose errors
  ''' are logged as warnings, and a failure in one step does not stop the other.
  ''' </summary>
  Private Sub CloseSerialPort(ByRef objSerialPort As System.IO.Ports.SerialPort)
    If objSerialPort IsNot Nothing Then

      cLog.Log(m_szAppPath, cLog.eLogType.USB, "In ClosePort")
      Thread.Sleep(100)

      Try
        If objSerialPort.IsOpen = True Then
          objSerialPort.Close()
        End If
      Catch Ex As Exception
        cLog.Log(m_szAppPath, cLog.eLogType.USB, "In ClosePort - Close Ex: " & Ex.Message, cLog.SeverityLevel.WARN)
      End Try

      Try
        objSerialPort.Dispose()
      Catch Ex As Exception
        cLog.Log(m_szAppPath, cLog.eLogType.USB, "In ClosePort - Dispose Ex: " & Ex.Message, cLog.SeverityLevel.WARN)
      End Try

      objSerialPort = Nothing

    End If
  End Sub

  ''' <summary>
  ''' Closes the port only when it reports that it is open, and ignores any errors.
  ''' </summary>
  Private Sub ClosePort(ByRef objPort As cOpos)
    If objPort IsNot Nothing Then
      Try
        If objPort.ISOpen = True Then
          objPort.ClosePort()
        End If
      Catch Ex As Exception

      End Try
      objPort = Nothing
    End If
  End Sub

  Private Sub ClosePort(ByRef objPort As cWindowsPrinting)
    If objPort IsNot Nothing Then
      Try
        If objPort.ISOpen = True Then
          objPort.ClosePort()
        End If
      Catch Ex As Exception

      End Try
      objPort = Nothing
    End If
  End Sub

  ''' <summary>
  ''' A Nothing buffer counts as success here because there is nothing to send, unlike
  ''' WriteTCPData2, which returns False for it.
  ''' </summary>
  Private Function SendTCPData(ByVal arrSendBuff As System.Array, ByVal objClient As System.Net.Sockets.Socket, ByVal lblStatus As Label, ByRef ProgressBar1 As System.Windows.Forms.ProgressBar) As Boolean
    Dim bResult As Boolean
    bResult = False
    If arrSendBuff IsNot Nothing Then
      bResult = WriteTCPData2(arrSendBuff, objClient, lblStatus, ProgressBar1)
    Else
      Return True
    End If
    Return bResult
  End Function

  ''' <summary>
  ''' Sends the buffer in chunks of at most 1023 bytes, pausing 200 ms between chunks and updating
  ''' the label and progress bar after each one. A chunk that is sent short or that raises an error
  ''' ends the send with False.
  ''' </summary>
  Private Function WriteTCPData2(ByVal arrSendBuff As System.Array, ByVal objClient As System.Net.Sockets.Socket, ByVal lblStatus As Label, ByRef ProgressBar1 As System.Windows.Forms.ProgressBar) As Boolean

    If arrSendBuff Is Nothing Then Return False
    If objClient Is Nothing Then Return False

    Dim bResult As Boolean
    bResult = False

    Dim iTotal As Integer
    Dim iPacketSize As Integer
    Dim iFromByte As Integer
    Dim iToByte As Integer

    iTotal = 0
    iPacketSize = 1023
    iFromByte = 0
    iToByte = 0

    SetProgressBarValue(ProgressBar1, 0)

    Do
      iToByte = iFromByte + iPacketSize
      ' The last chunk is cut at the end of the buffer; for example, 2500 bytes go out as chunks
      ' of 1023, 1023 and 454.
      If iToByte > arrSendBuff.Length Then
        iToByte = arrSendBuff.Length - iFromByte
        iToByte = iToByte + iFromByte
      End If

      Dim iSend As Integer
      Dim arrMyPacket() As Byte
      Dim iCurrentPacketSize As Integer

      iCurrentPacketSize = iToByte - iFromByte
      ReDim arrMyPacket(iCurrentPacketSize - 1)
      Array.Copy(arrSendBuff, iFromByte, arrMyPacket, 0, iCurrentPacketSize)

      Try
        iSend = objClient.Send(arrMyPacket, 0, arrMyPacket.Length, System.Net.Sockets.SocketFlags.None)
      Catch Ex As Exception
        iSend = 0
      End Try

      ' A partial send is not retried, and the remaining bytes are not sent.
      If iSend <> arrMyPacket.Length Then
        bResult = False
        Exit Do
      Else
        bResult = True
        iTotal = iTotal + iSend

        SetLabelText(lblStatus, "Sent Bytes " & iTotal & " Of " & arrSendBuff.Length)
        ' Progress is the percentage of the buffer sent so far.
        SetProgressBarValue(ProgressBar1, iTotal / arrSendBuff.Length * 100)

        If iToByte >= arrSendBuff.Length Then
          Exit Do
        End If

        iFromByte = iToByte

        Thread.Sleep(200)

      End If

    Loop

    Return bResult

  End Function

  ''' <summary>
  ''' Sends one byte, so only values 0 to 255 fit. It goes through the same chunked writer with no
  ''' label or progress bar.
  ''' </summary>
  Private Function SendTCPData(ByVal iData As Integer, ByVal objClient As System.Net.Sockets.Socket) As Boolean

    If objClient Is Nothing Then Return False

    Dim arrBytes(0) As Byte

    arrBytes(0) = iData

    SendTCPData = WriteTCPData2(arrBytes, objClient, Nothing, Nothing)

  End Function

  ''' <summary>
  ''' Writes the document to szFile and returns True on success; on failure, szError holds the
  ''' reason.
  ''' </summary>
  Public Shared Function Serialize(szFile As String, objDoc As cPrintDocument, ByRef szError As String) As Boolean

    szError = String.Empty

    Dim objFile As FileStream
    Dim bError As Boolean
    Dim objResult As cUtilities.SerializeResult

    bError = False
    objFile = CreateFileStream(szFile)

    If objFile IsNot Nothing Then
      objResult = cUtilities.Serialize(Of cPrintDocument)(objDoc, objFile)
      bError = objResult.m_bError
      szError = objResult.m_szError
      CloseFileStream(objFile)
    Else
      bError = True
      szError = "Failed To Create File: " & szFile
    End If

    Return (bError = False)

  End Function

  ''' <summary>
  ''' Returns the document read from szFile, or Nothing when the file cannot be opened or read. A
  ''' file that fails to read and yields no document is deleted.
  ''' </summary>
  Public Shared Function DeSerialize(szFile As String) As cPrintDocument

    Dim bError As Boolean
    Dim objFile As FileStream
    Dim objRec As cPrintDocument

    objRec = Nothing
    bError = False

    objFile = OpenFileStream(szFile)

    If objFile IsNot Nothing Then
      If cUtilities.Deserialize(Of cPrintDocument)(objRec, objFile).m_bError = True Then
        bError = True
      End If
      CloseFileStream(objFile)
    End If

    If bError = True AndAlso objRec Is Nothing Then
      EposDatabase.cUtilities.DeleteFile(szFile)
    End If
    ' A document read back runs no constructor, so the shared printer layouts it prints with are
    ' set up here as New sets them up.
    If objRec IsNot Nothing Then objRec.InitPrinterConfigs()

    Return objRec

  End Function


End Class
