' Builds Bitmap images of QR codes and linear barcodes with ZXing, and hands them back inside a
' cGenResult. Each method works in three stages. It encodes the text into a ZXing BitMatrix,
' allocates a Bitmap of the requested size, then copies the matrix into it cell by cell as black
' or white pixels. An exception at any stage is caught and recorded in the result rather than
' thrown, and a stage whose input is Nothing is skipped. GenBarCode also chooses the barcode
' format from a printer barcode type and fills in a default width.
Imports System.Drawing.Imaging
Imports ZXing 'ExternProject
Imports System.Drawing 'ExternProject

Public Class cQRCodeUtility

    ''' <summary>
    ''' Result of one generation call. m_bOK starts True and turns False on any caught exception or
    ''' on empty text. m_szError keeps only the latest message, so a later failure overwrites an
    ''' earlier one. m_objImage can still be set when m_bOK is False, because a failing pixel does
    ''' not discard the bitmap.
    ''' </summary>
    Public Class cGenResult
        Public m_bOK As Boolean
        Public m_szError As String
        Public m_objImage As Bitmap
    End Class

    ''' <summary>
    ''' The text is not checked for empty here; whatever the encoder throws for it is recorded in
    ''' the result. Width and height go to the encoder unchanged.
    ''' </summary>
    Public Function GenQRCode(ByVal szText As String, _
                         ByVal iWidth As Integer, _
                         ByVal iHeight As Integer) As cGenResult

        Dim objR As cGenResult = New cGenResult

        objR.m_szError = String.Empty
        objR.m_bOK = True

        Dim objWriter As ZXing.QrCode.QRCodeWriter = Nothing
        Dim objSize As ZXing.Dimension = New ZXing.Dimension(iWidth, iHeight)
        Dim objBitMat As ZXing.Common.BitMatrix = Nothing

        Try
            objWriter = New ZXing.QrCode.QRCodeWriter()
        Catch ex As Exception
            objR.m_bOK = False
            objR.m_szError = ex.Message
            objWriter = Nothing
        End Try

        If Not objWriter Is Nothing Then

            Try
                ' The QR writer returns a BitMatrix whose Height and Width bound the copy loop
                ' below.
                objBitMat = objWriter.encode(szText, ZXing.BarcodeFormat.QR_CODE, objSize.Width, objSize.Height)
            Catch ex As Exception
                objR.m_bOK = False
                objR.m_szError = ex.Message
                objBitMat = Nothing
            End Try

            If Not objBitMat Is Nothing Then

                Try
                    ' The bitmap takes the requested size, while the loop takes the matrix size.
                    ' Any matrix cell outside the bitmap makes SetPixel throw; that pixel's error
                    ' is recorded and the loop carries on.
                    objR.m_objImage = New Bitmap(objSize.Width, objSize.Height)
                Catch ex As Exception
                    objR.m_objImage = Nothing
                    objR.m_bOK = False
                    objR.m_szError = ex.Message
                End Try

                If objR.m_objImage IsNot Nothing Then

                    Dim iy As Integer
                    Dim ix As Integer


                    For iy = 0 To objBitMat.Height - 1
                        For ix = 0 To objBitMat.Width - 1
                            Try

                                ' A set cell becomes a black pixel and a clear cell a white one,
                                ' so the whole image is painted, background included.
                                If objBitMat.Item(ix, iy) = True Then
                                    objR.m_objImage.SetPixel(ix, iy, Color.Black)
                                Else
                                    objR.m_objImage.SetPixel(ix, iy, Color.White)
                                End If
                            Catch ex As Exception
                                objR.m_bOK = False
                                objR.m_szError = ex.Message
                            End Try

                        Next
                    Next

                    Return objR

                End If
            End If
        End If

        Return objR
    End Function


    ''' <summary>
    ''' Same stages as GenQRCode, but through BarcodeWriter with a format picked from
    ''' eBarCodeCodeType. Nothing or empty text is rejected with "No Barcode" before any encoding.
    ''' </summary>
    Public Function GenBarCode(ByVal szText As String, _
                               ByVal iWidth As Integer, _
                               ByVal iHeight As Integer, _
                               ByVal eBarCodeCodeType As cPrintDocument.eBarcodePrintType2) As cGenResult

        Dim objR As cGenResult = New cGenResult

        objR.m_szError = String.Empty
        objR.m_bOK = True

        Dim eFormat As ZXing.BarcodeFormat
        ' Default format used until the Select below picks one.
        eFormat = BarcodeFormat.ITF

        'This might seem a little odd, but its because of the way the printer distinguishes barcode formats and passes on to a standard
        'UPC/EAN conversion mechanism for prep data for different data sizes.
        Select Case eBarCodeCodeType
            Case cPrintDocument.eBarcodePrintType2.ITF
                eFormat = BarcodeFormat.ITF
            Case cPrintDocument.eBarcodePrintType2.EAN13
                eFormat = BarcodeFormat.EAN_13
            Case cPrintDocument.eBarcodePrintType2.EAN8
                eFormat = BarcodeFormat.EAN_8
            ' Any other printer type falls back on the content. If
            ' EposDatabase.cUtilities.AllNumbers returns True, ITF is used, otherwise CODE_39. For
            ' example, "12345678" gives ITF and "AB12" gives CODE_39.
            Case Else
                'If the barcode is all numbers, then assume any barcode.
                If EposDatabase.cUtilities.AllNumbers(szText) = True Then
                    eFormat = BarcodeFormat.ITF
                Else
                    eFormat = BarcodeFormat.CODE_39
                End If
        End Select

        ' The format is chosen before this check, but no writer is created for Nothing or empty
        ' text; both cases return m_bOK False with "No Barcode".
        If Not szText Is Nothing Then
            If szText.Length > 0 Then
                'Generate the Image

                'Decide on the max Width of bar Code, depending on the bar code type
                If iWidth < 1 Then

                    'Changed to 280 from 200
                    Select Case eFormat
                        Case BarcodeFormat.CODE_39
                            iWidth = 280
                        Case BarcodeFormat.ITF
                            iWidth = 200
                        Case Else
                            iWidth = 280
                    End Select
                End If


                Dim objSize As ZXing.Dimension = New ZXing.Dimension(iWidth, iHeight)
                Dim objBitMat As ZXing.Common.BitMatrix

                Dim objWriter As BarcodeWriter 'ExternProject
                Try
                    objWriter = New BarcodeWriter
                    objWriter.Format = eFormat

                    ' The size travels through the writer's Options instead of Encode arguments.
                    objWriter.Options.Width = objSize.Width
                    objWriter.Options.Height = objSize.Height

                Catch ex As Exception
                    objR.m_bOK = False
                    objR.m_szError = ex.Message
                    objWriter = Nothing
                End Try


                If Not objWriter Is Nothing Then


                    Try
                        ' Encode returns the BitMatrix that the pixel loop below reads.
                        objBitMat = objWriter.Encode(szText)
                    Catch ex As Exception
                        objR.m_bOK = False
                        objR.m_szError = ex.Message
                        objBitMat = Nothing
                    End Try

                    If Not objBitMat Is Nothing Then

                        Try
                            objR.m_objImage = New Bitmap(objSize.Width, objSize.Height)
                        Catch ex As Exception
                            objR.m_objImage = Nothing
                            objR.m_bOK = False
                            objR.m_szError = ex.Message
                        End Try

                        If objR.m_objImage IsNot Nothing Then

                            Dim iy As Integer
                            Dim ix As Integer


                            ' The loop bounds come from the matrix, not the bitmap. A pixel that
                            ' does not fit is recorded as an error per pixel, and the copy does
                            ' not stop.
                            For iy = 0 To objBitMat.Height - 1
                                For ix = 0 To objBitMat.Width - 1
                                    Try

                                        If objBitMat.Item(ix, iy) = True Then
                                            objR.m_objImage.SetPixel(ix, iy, Color.Black)
                                        Else
                                            objR.m_objImage.SetPixel(ix, iy, Color.White)
                                        End If
                                    Catch ex As Exception
                                        objR.m_bOK = False
                                        objR.m_szError = ex.Message
                                    End Try

                                Next
                            Next


                        End If


                        If Not objR.m_objImage Is Nothing Then

                        End If
                    End If
                End If

            Else
                objR.m_bOK = False
                objR.m_szError = "No Barcode"
            End If

        Else
            objR.m_bOK = False
            objR.m_szError = "No Barcode"
        End If

        Return objR
    End Function

End Class
