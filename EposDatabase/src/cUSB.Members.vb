Imports System.IO

''' <summary>
''' A USB device of the till (receipt printer, cash drawer, card reader, scanner, Dallas key reader)
''' reached through the device file the system gives it: a printer class device as /dev/usb/lpN,
''' a HID device as /dev/hidrawN, a serial adapter as /dev/ttyUSBN or /dev/ttyACMN. A USB port is
''' named as the system names it under /sys/bus/usb/devices ("1-1.2"). Where no such device is
''' attached the device list is empty and Open fails with the reason in LastErrorMessage.
''' </summary>
Partial Public Class cUSB

    Private Const SYS_USB As String = "/sys/bus/usb/devices"

    Public Enum enumError
        NoError
        TimeOut
        ReadError
        NotOpen
    End Enum

    Private ReadOnly m_szAppPath As String
    Private m_objStream As FileStream
    Private m_objDevice As cDeviceInfo
    Private ReadOnly m_objReports As New Queue(Of Byte())
    Private m_objReader As Threading.Thread

    ''' <summary>Milliseconds a read waits for data (0 or less: until data comes).</summary>
    Public Property ReadTimeout As Integer = 1000
    Public Property LastErrorMessage As String = String.Empty
    ''' <summary>True when the last Open failed because another program holds the device.</summary>
    Public Property PortAlreadyOpen As Boolean
    ''' <summary>The bytes a printer's packets start with, where the printer needs a header (else Nothing).</summary>
    Public Property InitBytes As Byte()

    Public Sub New(ByVal szAppPath As String)
        m_szAppPath = szAppPath
    End Sub

    Partial Public Class cDeviceInfo
        Public m_szPort As String = String.Empty
        Public m_szDevicePath As String = String.Empty
        Public m_szDescription As String = String.Empty
        Public m_iVendorID As Integer
        Public m_iProductID As Integer
        Public Property DeviceType As eNumDeviceType
    End Class

    ''' <summary>A HID report read from the device; StringData is its bytes as text, zero bytes left out.</summary>
    Partial Public Class InputReport
        Public m_arrData() As Byte
        Public ReadOnly Property StringData As String
            Get
                If m_arrData Is Nothing Then Return String.Empty
                Return System.Text.Encoding.ASCII.GetString(m_arrData).Replace(ChrW(0), String.Empty).Trim()
            End Get
        End Property
    End Class

    ''' <summary>A card swipe from a HID reader: the three tracks (as the reader's report carries them, separated by CR or "?").</summary>
    Partial Public Class cMSRData
        Public m_eError As enumError
        Public m_szTk1MDataStr As String = String.Empty
        Public m_szTk2MDataStr As String = String.Empty
        Public m_szTk3MDataStr As String = String.Empty
        Public ReadOnly Property TotalBytes As Integer
            Get
                Return m_szTk1MDataStr.Length + m_szTk2MDataStr.Length + m_szTk3MDataStr.Length
            End Get
        End Property
    End Class

    Private Shared Function ReadSys(ByVal szFile As String) As String
        Return Trim(cUtilities.ReadFileLine(szFile))
    End Function

    ''' <summary>The devices attached at the port (every port when it is empty) of the type asked for (All or Unknown: any).</summary>
    Public Function GetDevicesList(ByVal szPort As String, ByVal iVendorID As Integer, ByVal eType As cDeviceInfo.eNumDeviceType) As Collection
        Dim colRet As New Collection
        If Directory.Exists(SYS_USB) = False Then Return colRet
        For Each szDevice As String In Directory.GetDirectories(SYS_USB)
            Dim szName As String = Path.GetFileName(szDevice)
            If szName.Contains(":") OrElse (String.IsNullOrEmpty(szPort) = False AndAlso szName <> szPort) Then Continue For
            Dim iVendor As Integer = CInt(cUtilities.hextoLong(ReadSys(Path.Combine(szDevice, "idVendor"))))
            If iVendorID > 0 AndAlso iVendor <> iVendorID Then Continue For
            For Each szNode As String In Directory.GetDirectories(szDevice, szName & ":*")
                For Each objKind As KeyValuePair(Of String, cDeviceInfo.eNumDeviceType) In New KeyValuePair(Of String, cDeviceInfo.eNumDeviceType)() {
                        New KeyValuePair(Of String, cDeviceInfo.eNumDeviceType)("usbmisc", cDeviceInfo.eNumDeviceType.Printer),
                        New KeyValuePair(Of String, cDeviceInfo.eNumDeviceType)("tty", cDeviceInfo.eNumDeviceType.CashDrawer),
                        New KeyValuePair(Of String, cDeviceInfo.eNumDeviceType)("hidraw", eType)}
                    Dim szClass As String = Path.Combine(szNode, objKind.Key)
                    Dim arrNodes As New List(Of String)
                    If Directory.Exists(szClass) Then arrNodes.AddRange(Directory.GetDirectories(szClass))
                    If objKind.Key = "tty" Then arrNodes.AddRange(Directory.GetDirectories(szNode, "ttyUSB*"))
                    For Each szDevNode As String In arrNodes
                        Dim eKind As cDeviceInfo.eNumDeviceType = objKind.Value
                        If eKind = cDeviceInfo.eNumDeviceType.All Then eKind = cDeviceInfo.eNumDeviceType.Unknown
                        If eType <> cDeviceInfo.eNumDeviceType.All AndAlso eType <> cDeviceInfo.eNumDeviceType.Unknown AndAlso eType <> cDeviceInfo.eNumDeviceType.eByString AndAlso eKind <> eType Then Continue For
                        Dim szDev As String = Path.GetFileName(szDevNode)
                        colRet.Add(New cDeviceInfo With {.m_szPort = szName, .DeviceType = eKind, .m_iVendorID = iVendor,
                            .m_szDevicePath = If(objKind.Key = "usbmisc", "/dev/usb/", "/dev/") & szDev,
                            .m_iProductID = CInt(cUtilities.hextoLong(ReadSys(Path.Combine(szDevice, "idProduct")))),
                            .m_szDescription = Trim(ReadSys(Path.Combine(szDevice, "manufacturer")) & " " & ReadSys(Path.Combine(szDevice, "product")))})
                    Next
                Next
            Next
        Next
        Return colRet
    End Function

    ''' <summary>Lists the USB ports with a device of the type attached, after an entry for none (ItemData "").</summary>
    Public Sub InitCombo(ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String, ByVal eType As cDeviceInfo.eNumDeviceType, ByVal bShowDescription As Boolean)
        objCombo.Items.Clear()
        objCombo.Items.Add(New CustomControl.ComboBoxExItem(szNoneText, String.Empty))
        Dim colPorts As New List(Of String)
        For Each objDevice As cDeviceInfo In GetDevicesList(String.Empty, 0, eType)
            If colPorts.Contains(objDevice.m_szPort) Then Continue For
            colPorts.Add(objDevice.m_szPort)
            objCombo.Items.Add(New CustomControl.ComboBoxExItem(objDevice.m_szPort & If(bShowDescription, " " & objDevice.m_szDescription, String.Empty), objDevice.m_szPort))
        Next
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_objStream IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DeviceType As cDeviceInfo.eNumDeviceType
        Get
            If m_objDevice Is Nothing Then Return cDeviceInfo.eNumDeviceType.Unknown
            Return m_objDevice.DeviceType
        End Get
    End Property

    ''' <summary>Opens the device's file for reading and writing; False, with the reason, when it can't.</summary>
    Public Function Open(ByVal objDevice As cDeviceInfo) As Boolean
        ClosePort()
        PortAlreadyOpen = False
        LastErrorMessage = String.Empty
        Try
            m_objStream = New FileStream(objDevice.m_szDevicePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            m_objDevice = objDevice
            cLog.Log(m_szAppPath, cLog.eLogType.UsbComms, "USB Open " & objDevice.m_szDevicePath)
            Return True
        Catch ex As IOException
            PortAlreadyOpen = File.Exists(objDevice.m_szDevicePath)
            LastErrorMessage = ex.Message
        Catch ex As Exception
            LastErrorMessage = ex.Message
        End Try
        cLog.Log(m_szAppPath, cLog.eLogType.UsbComms, "USB Open " & objDevice.m_szDevicePath & " Failed: " & LastErrorMessage)
        Return False
    End Function

    ''' <summary>Opens the device last opened again (after it was unplugged or closed).</summary>
    Public Function Reopen() As Boolean
        If m_objDevice Is Nothing Then Return False
        Return Open(m_objDevice)
    End Function

    Public Sub ClosePort()
        Dim objStream As FileStream = m_objStream
        m_objStream = Nothing
        If objStream IsNot Nothing Then
            Try
                objStream.Close()
            Catch ex As IOException
            End Try
        End If
    End Sub

    Public Function Write(ByVal arrData() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Boolean
        If m_objStream Is Nothing Then Return False
        Try
            m_objStream.Write(arrData, iOffset, iCount)
            m_objStream.Flush()
            Return True
        Catch ex As IOException
            LastErrorMessage = ex.Message
            ClosePort()
            Return False
        End Try
    End Function

    ''' <summary>Reads what the device sends within ReadTimeout; the number of bytes read (0 when none came).</summary>
    Public Function Read(ByVal arrData() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Integer
        Dim arrReport() As Byte = NextReport()
        If arrReport Is Nothing Then Return 0
        Dim iLen As Integer = Math.Min(iCount, arrReport.Length)
        Array.Copy(arrReport, 0, arrData, iOffset, iLen)
        Return iLen
    End Function

    ''' <summary>Starts reading the next report in the background, for GetReport to collect.</summary>
    Public Sub BeginAsyncRead()
        If m_objStream Is Nothing OrElse ReadOperationPending Then Return
        Dim objStream As FileStream = m_objStream
        m_objReader = New Threading.Thread(
            Sub()
                Dim arrBuffer(63) As Byte
                Try
                    Dim iRead As Integer = objStream.Read(arrBuffer, 0, arrBuffer.Length)
                    If iRead > 0 Then
                        SyncLock m_objReports
                            m_objReports.Enqueue(arrBuffer.Take(iRead).ToArray())
                        End SyncLock
                    ElseIf iRead = 0 Then
                        ClosePort()
                    End If
                Catch ex As Exception
                    ClosePort()
                End Try
            End Sub)
        m_objReader.IsBackground = True
        m_objReader.Start()
    End Sub

    Public ReadOnly Property ReadOperationPending As Boolean
        Get
            Return m_objReader IsNot Nothing AndAlso m_objReader.IsAlive
        End Get
    End Property

    ''' <summary>A report read in the background, or Nothing when none has come.</summary>
    Public Function GetReport() As InputReport
        SyncLock m_objReports
            If m_objReports.Count = 0 Then Return Nothing
            Return New InputReport With {.m_arrData = m_objReports.Dequeue()}
        End SyncLock
    End Function

    ''' <summary>The next report waited for up to ReadTimeout, or Nothing.</summary>
    Private Function NextReport() As Byte()
        Dim dtUntil As Date = Date.Now.AddMilliseconds(If(ReadTimeout > 0, ReadTimeout, Integer.MaxValue \ 2))
        Do
            If Not ReadOperationPending Then BeginAsyncRead()
            Dim objReport As InputReport = GetReport()
            If objReport IsNot Nothing Then Return objReport.m_arrData
            If m_objStream Is Nothing Then Return Nothing
            Threading.Thread.Sleep(10)
        Loop While Date.Now < dtUntil
        Return Nothing
    End Function

    ''' <summary>The next report's bytes (a Dallas key), or Nothing when none came within ReadTimeout.</summary>
    Public Function GetData() As Byte()
        Return NextReport()
    End Function

    ''' <summary>Drops the reports read and not yet collected.</summary>
    Public Sub Flush()
        SyncLock m_objReports
            m_objReports.Clear()
        End SyncLock
    End Sub

    ''' <summary>The next card swipe: TimeOut when none came within ReadTimeout, NotOpen when the reader is gone.</summary>
    Public Function ReadHIDData() As cMSRData
        Dim objRet As New cMSRData
        If m_objStream Is Nothing Then objRet.m_eError = enumError.NotOpen : Return objRet
        Dim arrReport() As Byte = NextReport()
        If arrReport Is Nothing Then objRet.m_eError = If(m_objStream Is Nothing, enumError.ReadError, enumError.TimeOut) : Return objRet
        Dim arrTracks() As String = System.Text.Encoding.ASCII.GetString(arrReport).Replace(ChrW(0), String.Empty).Split(New Char() {ChrW(13), "?"c}, StringSplitOptions.RemoveEmptyEntries)
        If arrTracks.Length > 0 Then objRet.m_szTk1MDataStr = arrTracks(0)
        If arrTracks.Length > 1 Then objRet.m_szTk2MDataStr = arrTracks(1)
        If arrTracks.Length > 2 Then objRet.m_szTk3MDataStr = arrTracks(2)
        Return objRet
    End Function

    ''' <summary>A USB device file carries no modem lines; a printer on it is ready while it is open.</summary>
    Public ReadOnly Property DsrHolding As Boolean
        Get
            Return IsOpen
        End Get
    End Property

    Public ReadOnly Property CTSHolding As Boolean
        Get
            Return IsOpen
        End Get
    End Property

End Class
