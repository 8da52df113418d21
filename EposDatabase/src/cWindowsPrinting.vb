Imports System.Runtime.InteropServices

''' <summary>
''' Raw printing to a printer the operating system knows by name: the bytes written are collected
''' and sent as one raw job when the port is closed, through the Windows spooler (winspool) or,
''' elsewhere, through the CUPS "lp" command.
''' </summary>
Public Class cWindowsPrinting

    Public Enum ePaperStatus
        eUnknown
        eOK
        eNoPrinter
    End Enum

    Public Class cWindowsPortResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_ePaperStatus As ePaperStatus

    End Class

    Private m_szPrinter As String = String.Empty
    Private m_objJob As IO.MemoryStream

    Public ReadOnly Property ISOpen As Boolean
        Get
            Return m_objJob IsNot Nothing
        End Get
    End Property

    ''' <summary>The bytes written and not yet sent.</summary>
    Public ReadOnly Property BytesToWrite As Integer
        Get
            If m_objJob Is Nothing Then Return 0
            Return CInt(m_objJob.Length)
        End Get
    End Property

    ''' <summary>Lists the printers the operating system knows (ItemData: the name).</summary>
    Public Shared Sub FillCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        objCombo.Items.Clear()
        For Each szPrinter As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(szPrinter, szPrinter))
        Next
    End Sub

    ''' <summary>Starts a job for the named printer; the printer must be one the system knows.</summary>
    Public Function OpenPort(ByVal szPrinter As String) As cWindowsPortResult
        Dim objRet As New cWindowsPortResult
        Dim bKnown As Boolean = False
        For Each szName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            If String.Compare(szName, szPrinter, True) = 0 Then bKnown = True
        Next
        If bKnown Then
            m_szPrinter = szPrinter
            m_objJob = New IO.MemoryStream
            objRet.m_ePaperStatus = ePaperStatus.eOK
        Else
            objRet.m_bError = True
            objRet.m_szError = "Printer Not Found: " & szPrinter
            objRet.m_ePaperStatus = ePaperStatus.eNoPrinter
        End If
        Return objRet
    End Function

    Public Function Write(ByVal arrData() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Boolean
        If m_objJob Is Nothing Then Return False
        m_objJob.Write(arrData, iOffset, iCount)
        Return True
    End Function

    ''' <summary>Adds the image file, as an ESC/POS raster image, to the job; False when it can't be read.</summary>
    Public Function SendLogo(ByVal szFile As String) As Boolean
        Dim arrLogo() As Byte = EscPosRaster(szFile)
        Return arrLogo IsNot Nothing AndAlso Write(arrLogo, 0, arrLogo.Length)
    End Function

    ''' <summary>
    ''' The image as an ESC/POS "GS v 0" raster command: one bit a pixel, a row padded to whole
    ''' bytes, dark pixels printed. Nothing when the file is not an image.
    ''' </summary>
    Friend Shared Function EscPosRaster(ByVal szFile As String) As Byte()
        Dim objImage As Bitmap
        Try
            objImage = New Bitmap(szFile)
        Catch ex As Exception
            Return Nothing
        End Try
        Using objImage
            Dim iRowBytes As Integer = (objImage.Width + 7) \ 8
            Dim arrRet((8 + iRowBytes * objImage.Height) - 1) As Byte
            arrRet(0) = &H1D : arrRet(1) = &H76 : arrRet(2) = &H30 : arrRet(3) = 0
            arrRet(4) = CByte(iRowBytes And &HFF) : arrRet(5) = CByte(iRowBytes >> 8)
            arrRet(6) = CByte(objImage.Height And &HFF) : arrRet(7) = CByte(objImage.Height >> 8)
            For y As Integer = 0 To objImage.Height - 1
                For x As Integer = 0 To objImage.Width - 1
                    If objImage.GetPixel(x, y).GetBrightness() < 0.5 Then arrRet(8 + y * iRowBytes + x \ 8) = arrRet(8 + y * iRowBytes + x \ 8) Or CByte(&H80 >> (x Mod 8))
                Next
            Next
            Return arrRet
        End Using
    End Function

    ''' <summary>Sends the job to the printer and ends it.</summary>
    Public Function ClosePort() As Boolean
        If m_objJob Is Nothing Then Return True
        Dim arrJob() As Byte = m_objJob.ToArray()
        m_objJob = Nothing
        If arrJob.Length = 0 Then Return True
        Try
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return Spooler.SendRaw(m_szPrinter, arrJob)
            Dim objInfo As New ProcessStartInfo("lp", "-d """ & m_szPrinter & """ -o raw")
            objInfo.UseShellExecute = False
            objInfo.RedirectStandardInput = True
            Using objProcess As Process = Process.Start(objInfo)
                objProcess.StandardInput.BaseStream.Write(arrJob, 0, arrJob.Length)
                objProcess.StandardInput.Close()
                objProcess.WaitForExit()
                Return objProcess.ExitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The Windows print spooler's raw job calls.</summary>
    Private Class Spooler

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Class DOCINFO
            Public pDocName As String = "Till"
            Public pOutputFile As String = Nothing
            Public pDataType As String = "RAW"
        End Class

        <DllImport("winspool.drv", CharSet:=CharSet.Unicode, SetLastError:=True)> Private Shared Function OpenPrinter(ByVal szPrinter As String, ByRef hPrinter As IntPtr, ByVal pDefault As IntPtr) As Boolean
        End Function
        <DllImport("winspool.drv", SetLastError:=True)> Private Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
        End Function
        <DllImport("winspool.drv", CharSet:=CharSet.Unicode, SetLastError:=True)> Private Shared Function StartDocPrinter(ByVal hPrinter As IntPtr, ByVal iLevel As Integer, <[In]> ByVal objDoc As DOCINFO) As Integer
        End Function
        <DllImport("winspool.drv", SetLastError:=True)> Private Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
        End Function
        <DllImport("winspool.drv", SetLastError:=True)> Private Shared Function WritePrinter(ByVal hPrinter As IntPtr, ByVal arrData() As Byte, ByVal iCount As Integer, ByRef iWritten As Integer) As Boolean
        End Function

        Public Shared Function SendRaw(ByVal szPrinter As String, ByVal arrJob() As Byte) As Boolean
            Dim hPrinter As IntPtr
            If Not OpenPrinter(szPrinter, hPrinter, IntPtr.Zero) Then Return False
            Dim iWritten As Integer
            Dim bOK As Boolean = StartDocPrinter(hPrinter, 1, New DOCINFO) <> 0 AndAlso WritePrinter(hPrinter, arrJob, arrJob.Length, iWritten) AndAlso iWritten = arrJob.Length
            EndDocPrinter(hPrinter)
            ClosePrinter(hPrinter)
            Return bOK
        End Function

    End Class

End Class
