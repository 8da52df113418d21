Imports System.IO

''' <summary>
''' The machine the till runs on: processes, threads, the registry, the screen, system details,
''' and drawing, images and compression. Where the machine lacks a feature (no backlight, no
''' Windows tool) the member says so through its result.
''' </summary>
Partial Public Class cUtilities

    ''' <summary>The licence server's host when the app folder holds no LicenceURL.txt naming another.</summary>
    Public Const DEFAULT_LICENCE_HOST As String = "licence.vendor.example"

    ''' <summary>The licence server's host: the first line of LicenceURL.txt in the app folder, else the standard one.</summary>
    Public Shared Function GetLicenceURL(ByVal szAppPath As String) As String
        Dim szHost As String = Trim(ReadFileLine(szAppPath & "LicenceURL.txt"))
        If szHost.Length = 0 Then Return DEFAULT_LICENCE_HOST
        Return szHost
    End Function

    Public Shared Sub AbortThread(ByRef objThread As Threading.Thread)
        If objThread IsNot Nothing Then
            Try
                If objThread.IsAlive Then objThread.Abort()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Shared Sub ThreadAbort(ByRef objThread As Threading.Thread)
        AbortThread(objThread)
    End Sub

    ''' <summary>The running processes whose name (with or without ".exe") is in the list.</summary>
    Public Shared Function GetProcesses(ByVal arrNames() As String) As ArrayList
        Dim arrRet As New ArrayList
        For Each szName As String In arrNames
            Try
                arrRet.AddRange(Process.GetProcessesByName(GetFileNameWithoutExt(szName)))
            Catch ex As Exception
            End Try
        Next
        Return arrRet
    End Function

    ''' <summary>Brings the main windows of the named running processes to the front.</summary>
    Public Shared Sub ActivateProcesses(ByVal arrNames() As String)
        For Each objProcess As Process In GetProcesses(arrNames)
            Try
                If objProcess.MainWindowHandle <> IntPtr.Zero Then NativeMethods.SetForegroundWindow(objProcess.MainWindowHandle)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs the program with the arguments; with bWait it waits and puts each line it wrote into
    ''' arrOutput. False when the program can't be started (arrOutput then holds the reason).
    ''' </summary>
    Public Shared Function RunDOSCommand(ByVal szFile As String, ByVal szArguments As String, ByRef arrOutput As ArrayList, ByVal bWait As Boolean) As Boolean
        If arrOutput Is Nothing Then arrOutput = New ArrayList
        Try
            Dim objInfo As New ProcessStartInfo(szFile, StringtoString(szArguments))
            objInfo.UseShellExecute = False
            objInfo.CreateNoWindow = True
            objInfo.RedirectStandardOutput = bWait
            Using objProcess As Process = Process.Start(objInfo)
                If bWait Then
                    While objProcess.StandardOutput.EndOfStream = False
                        arrOutput.Add(objProcess.StandardOutput.ReadLine())
                    End While
                    objProcess.WaitForExit()
                End If
            End Using
            Return True
        Catch ex As Exception
            arrOutput.Add(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Asks Windows Update to look for updates; szError holds why it could not.</summary>
    Public Shared Sub CheckWindowsUpdateAtEOD(ByRef szError As String)
        Dim arrOutput As New ArrayList
        szError = String.Empty
        If RunDOSCommand("wuauclt.exe", "/detectnow", arrOutput, False) = False Then szError = String.Join(" ", arrOutput.ToArray())
    End Sub

    ''' <summary>
    ''' Runs a read-only disk check of C:. False when it reports errors; where it can't be run,
    ''' szErrorInfos says why and no error is reported.
    ''' </summary>
    Public Shared Function Chkdsk(ByRef szErrorInfos As String) As Boolean
        szErrorInfos = String.Empty
        Try
            Dim objInfo As New ProcessStartInfo("chkdsk.exe", "C:")
            objInfo.UseShellExecute = False
            objInfo.CreateNoWindow = True
            Using objProcess As Process = Process.Start(objInfo)
                objProcess.WaitForExit()
                Return objProcess.ExitCode = 0
            End Using
        Catch ex As Exception
            szErrorInfos = ex.Message
            Return True
        End Try
    End Function

    ''' <summary>Writes a registry value ("HKEY_LOCAL_MACHINE\..." key); True when written.</summary>
    Public Shared Function SetRegValue(ByVal szKey As String, ByVal szName As String, ByVal objValue As Object) As Boolean
        Try
            Microsoft.Win32.Registry.SetValue(szKey.TrimEnd("\"c), szName, objValue)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Const SCREEN_SAVER_KEY As String = "HKEY_CURRENT_USER\Control Panel\Desktop"

    ''' <summary>Whether the operating system's screen saver is on (the user's ScreenSaveActive setting).</summary>
    Public Shared Property ScreenSaverEnabled As Boolean
        Get
            Try
                Return ObjectToString(Microsoft.Win32.Registry.GetValue(SCREEN_SAVER_KEY, "ScreenSaveActive", "0")) = "1"
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            SetRegValue(SCREEN_SAVER_KEY, "ScreenSaveActive", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>
    ''' Has the till's browser control render as the newest Internet Explorer does (the
    ''' FEATURE_BROWSER_EMULATION setting for the program).
    ''' </summary>
    Public Shared Sub FixBrowserVersion(ByVal szAppPath As String, ByVal szAppName As String)
        SetRegValue("HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION", szAppName & ".exe", 11001)
    End Sub

    ''' <summary>The first backlight the system offers (Linux sysfs), or Nothing.</summary>
    Private Shared Function BacklightFolder() As String
        Const SZ_BACKLIGHT As String = "/sys/class/backlight"
        If Directory.Exists(SZ_BACKLIGHT) = False Then Return Nothing
        Dim arrFolders() As String = Directory.GetDirectories(SZ_BACKLIGHT)
        If arrFolders.Length = 0 Then Return Nothing
        Return arrFolders(0)
    End Function

    ''' <summary>The screen's brightness in percent (0 where the screen's brightness can't be read).</summary>
    Public Shared Function MonitorBrightnessLevel() As cMonitorBrightnessLevel
        Dim objRet As New cMonitorBrightnessLevel
        Dim szFolder As String = BacklightFolder()
        If szFolder IsNot Nothing Then
            Dim lMax As Long = StringToLong(ReadFileLine(Path.Combine(szFolder, "max_brightness")))
            If lMax > 0 Then objRet.m_iCurrentBrightNess = CInt(StringToLong(ReadFileLine(Path.Combine(szFolder, "brightness"))) * 100 \ lMax)
        End If
        Return objRet
    End Function

    ''' <summary>Sets the screen's brightness in percent; False where it can't be set.</summary>
    Public Shared Function SetBrightness(ByVal iPercent As Integer) As Boolean
        Dim szFolder As String = BacklightFolder()
        If szFolder Is Nothing Then Return False
        Dim lMax As Long = StringToLong(ReadFileLine(Path.Combine(szFolder, "max_brightness")))
        Return lMax > 0 AndAlso WriteToFile(Path.Combine(szFolder, "brightness"), CStr(lMax * Math.Max(0, Math.Min(100, iPercent)) \ 100), False)
    End Function

    ''' <summary>The board and BIOS makers, versions and serials the firmware reports (empty where it reports none).</summary>
    Public Shared Function GetMotherBoardInfo() As cMotherBoardInfo
        Const SZ_DMI As String = "/sys/class/dmi/id/"
        Dim objRet As New cMotherBoardInfo
        objRet.m_szMotherboardManufacturer = Trim(ReadFileLine(SZ_DMI & "board_vendor"))
        objRet.m_szMotherboardProductID = Trim(ReadFileLine(SZ_DMI & "board_name"))
        objRet.m_szMotherboardSerialNo = Trim(ReadFileLine(SZ_DMI & "board_serial"))
        objRet.m_szBiosManufacturer = Trim(ReadFileLine(SZ_DMI & "bios_vendor"))
        objRet.m_szBiosVersion = Trim(ReadFileLine(SZ_DMI & "bios_version"))
        objRet.m_szBiosSerial = Trim(ReadFileLine(SZ_DMI & "product_serial"))
        Return objRet
    End Function

    ''' <summary>The .NET runtime the till runs on.</summary>
    Public Shared Function LatestFramework() As String
        Return Runtime.InteropServices.RuntimeInformation.FrameworkDescription
    End Function

    Public Shared ReadOnly Property OSName As String
        Get
            Return Environment.OSVersion.VersionString
        End Get
    End Property

    ''' <summary>The operating system's major version number.</summary>
    Public Shared Function OSVersionNo() As Integer
        Return Environment.OSVersion.Version.Major
    End Function

    ''' <summary>True when an error text from opening a port says the port does not exist.</summary>
    Public Shared Function PortDoesNotExists(ByVal szError As String) As Boolean
        szError = StringtoString(szError).ToLower
        Return szError.Contains("does not exist") OrElse szError.Contains("not found") OrElse szError.Contains("no such")
    End Function

    ''' <summary>Logs an exception that a caller caught, with its stack, under the given log type.</summary>
    Public Shared Sub DoAssert(ByVal ex As Exception, ByVal eLogType As cLog.eLogType, ByVal szAppPath As String, ByVal szMessage As String)
        cLog.Log(szAppPath, eLogType, szMessage & " EX: " & If(ex Is Nothing, String.Empty, ex.ToString()), cLog.SeverityLevel.Exception)
    End Sub

    ''' <summary>
    ''' Wi-Fi strength in bars from a signal level in dBm: 0 (no signal) for 0, then 1 below -80,
    ''' 2 to -71, 3 to -61, 4 to -51 and 5 above.
    ''' </summary>
    Public Shared Function StrengthFromDB(ByVal iDB As Integer) As StrengthType
        If iDB >= 0 Then Return CType(0, StrengthType)
        Dim iBars As Integer = 1
        For Each iLevel As Integer In New Integer() {-80, -70, -60, -50}
            If iDB > iLevel Then iBars += 1
        Next
        Return CType(iBars, StrengthType)
    End Function

    ''' <summary>Distance in miles between two points (longitude, latitude), rounded to iDP places.</summary>
    Public Shared Function GetMilesApart(ByVal dLng1 As Double, ByVal dLat1 As Double, ByVal dLng2 As Double, ByVal dLat2 As Double, ByVal iDP As Integer) As Double
        Const EARTH_RADIUS_MILES As Double = 3958.8
        Dim dLat As Double = (dLat2 - dLat1) * Math.PI / 180
        Dim dLng As Double = (dLng2 - dLng1) * Math.PI / 180
        Dim dA As Double = Math.Sin(dLat / 2) ^ 2 + Math.Cos(dLat1 * Math.PI / 180) * Math.Cos(dLat2 * Math.PI / 180) * Math.Sin(dLng / 2) ^ 2
        Return Math.Round(EARTH_RADIUS_MILES * 2 * Math.Atan2(Math.Sqrt(dA), Math.Sqrt(1 - dA)), iDP)
    End Function

    ''' <summary>The size scaled, keeping its shape, to fill the area less iMargin each way.</summary>
    Public Shared Function ScaleDimensions(ByVal objSize As Size, ByVal objArea As Size, ByVal iMargin As Integer) As Size
        If objSize.Width <= 0 OrElse objSize.Height <= 0 Then Return objSize
        Dim dScale As Double = Math.Min((objArea.Width - iMargin) / objSize.Width, (objArea.Height - iMargin) / objSize.Height)
        If dScale <= 0 Then Return objSize
        Return New Size(CInt(objSize.Width * dScale), CInt(objSize.Height * dScale))
    End Function

    ''' <summary>Draws the image into the rectangle, keeping its shape, centred.</summary>
    Public Shared Sub DrawImage(ByVal objGraphics As Graphics, ByVal objImage As Image, ByVal objRect As Rectangle)
        If objImage Is Nothing Then Return
        Dim objSize As Size = ScaleDimensions(objImage.Size, objRect.Size, 0)
        objGraphics.DrawImage(objImage, objRect.X + (objRect.Width - objSize.Width) \ 2, objRect.Y + (objRect.Height - objSize.Height) \ 2, objSize.Width, objSize.Height)
    End Sub

    Private Shared Function AlignedLeft(ByVal eAlign As StringAlignment, ByVal iItemWidth As Integer, ByVal iWidth As Integer, ByVal iLeft As Integer) As Integer
        Select Case eAlign
            Case StringAlignment.Center : Return iLeft + (iWidth - iItemWidth) \ 2
            Case StringAlignment.Far : Return iLeft + iWidth - iItemWidth
        End Select
        Return iLeft
    End Function

    ''' <summary>Draws the image at iTop in the column iLeft..iLeft+iWidth, aligned, and moves iTop below it.</summary>
    Public Shared Sub OutPutImage(ByVal objGraphics As Graphics, ByVal objImage As Image, ByVal eAlign As StringAlignment, ByVal iWidth As Integer, ByVal iLeft As Integer, ByRef iTop As Integer)
        If objImage Is Nothing Then Return
        objGraphics.DrawImage(objImage, AlignedLeft(eAlign, objImage.Width, iWidth, iLeft), iTop, objImage.Width, objImage.Height)
        iTop += objImage.Height
    End Sub

    ''' <summary>Writes the text at iTop in the column, aligned, and moves iTop below it.</summary>
    Public Shared Sub OutPutText(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal objColour As Color, ByVal eAlign As StringAlignment, ByVal iWidth As Integer, ByVal iLeft As Integer, ByRef iTop As Integer)
        Dim objSize As SizeF = objGraphics.MeasureString(StringtoString(szText), objFont, iWidth)
        Using objBrush As New SolidBrush(objColour), objFormat As New StringFormat
            objFormat.Alignment = eAlign
            objGraphics.DrawString(StringtoString(szText), objFont, objBrush, New RectangleF(iLeft, iTop, iWidth, objSize.Height), objFormat)
        End Using
        iTop += CInt(Math.Ceiling(objSize.Height))
    End Sub

    ''' <summary>Draws a rule iLineWidth long and iThickness high, centred in iWidth, and moves iTop below it.</summary>
    Public Shared Sub OutPutLine(ByVal objGraphics As Graphics, ByVal objColour As Color, ByVal iLineWidth As Integer, ByVal iThickness As Integer, ByVal iWidth As Integer, ByRef iTop As Integer)
        Using objBrush As New SolidBrush(objColour)
            objGraphics.FillRectangle(objBrush, (iWidth - iLineWidth) \ 2, iTop, iLineWidth, iThickness)
        End Using
        iTop += iThickness
    End Sub

    ''' <summary>The image held in the bytes, or Nothing when they hold none.</summary>
    Public Shared Function ImageFromBytes(ByVal arrBytes() As Byte) As Image
        If arrBytes Is Nothing OrElse arrBytes.Length = 0 Then Return Nothing
        Try
            Using objStream As New MemoryStream(arrBytes)
                Return New Bitmap(Image.FromStream(objStream))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function ImageFromBase64String(ByVal szBase64 As String) As Image
        Try
            Return ImageFromBytes(Convert.FromBase64String(Trim(StringtoString(szBase64))))
        Catch ex As FormatException
            Return Nothing
        End Try
    End Function

    ''' <summary>The bytes GZip-compressed (compression type 1).</summary>
    Public Shared Function CompressByteArray(ByVal arrBytes() As Byte) As cCompressByteArrayResult
        Dim objRet As New cCompressByteArrayResult
        Using objOut As New MemoryStream
            Using objZip As New Compression.GZipStream(objOut, Compression.CompressionMode.Compress, True)
                If arrBytes IsNot Nothing Then objZip.Write(arrBytes, 0, arrBytes.Length)
            End Using
            objRet.m_arrRet = objOut.ToArray()
        End Using
        objRet.m_iCompressType = 1
        Return objRet
    End Function

    ''' <summary>The bytes CompressByteArray compressed; m_arrRet Nothing when they are not GZip data.</summary>
    Public Shared Function DecompressBytes(ByVal arrBytes() As Byte) As cDecompressBytesResult
        Dim objRet As New cDecompressBytesResult
        If arrBytes Is Nothing Then Return objRet
        Try
            Using objIn As New MemoryStream(arrBytes), objZip As New Compression.GZipStream(objIn, Compression.CompressionMode.Decompress), objOut As New MemoryStream
                objZip.CopyTo(objOut)
                objRet.m_arrRet = objOut.ToArray()
            End Using
        Catch ex As InvalidDataException
            objRet.m_arrRet = Nothing
        End Try
        Return objRet
    End Function

End Class
