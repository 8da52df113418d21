Imports System.Runtime.InteropServices

''' <summary>
''' The operating-system and driver calls the till makes. Window calls go to user32 on Windows;
''' elsewhere they act through the till's own forms (a window of another program can't be
''' reached and the call reports failure). Power, disk and bitness come from .NET. The Terminal
''' Services, port I/O, cash drawer and contactless key calls are the Windows drivers' own
''' exports: where a driver is not installed they throw DllNotFoundException, which every caller
''' catches as "no device".
''' </summary>
Partial Public Class NativeMethods

    Public Const WM_QUERYENDSESSION As Integer = &H11
    Public Const WM_COPYDATA As Integer = &H4A
    Public Const WM_POWERBROADCAST As Integer = &H218

    Private Shared ReadOnly Property IsWindows As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Win32NT
        End Get
    End Property

    ''' <summary>The till's own control behind a window handle, or Nothing for another program's window.</summary>
    Private Shared Function OwnControl(ByVal hWnd As IntPtr) As Control
        Return Control.FromHandle(hWnd)
    End Function

#Region "Windows"
    Private Class User32
        <DllImport("user32.dll")> Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function
        <DllImport("user32.dll")> Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
        End Function
        <DllImport("user32.dll")> Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
        End Function
        <DllImport("user32.dll")> Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        End Function
        <DllImport("user32.dll")> Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function
        <DllImport("user32.dll")> Public Shared Function ShowCursor(ByVal bShow As Integer) As Integer
        End Function
        <DllImport("user32.dll")> Public Shared Function SendMessageTimeout(ByVal hWnd As IntPtr, ByVal iMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByVal iFlags As Integer, ByVal iTimeout As Integer, ByRef lpdwResult As IntPtr) As IntPtr
        End Function
        <DllImport("kernel32.dll")> Public Shared Function SetThreadExecutionState(ByVal esFlags As UInteger) As UInteger
        End Function
    End Class

    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        If IsWindows Then Return User32.SetForegroundWindow(hWnd)
        Dim objControl As Control = OwnControl(hWnd)
        If objControl Is Nothing OrElse objControl.FindForm() Is Nothing Then Return False
        objControl.FindForm().Activate()
        Return True
    End Function

    Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
        If IsWindows Then Return User32.MoveWindow(hWnd, x, y, nWidth, nHeight, bRepaint)
        Dim objControl As Control = OwnControl(hWnd)
        If objControl Is Nothing Then Return False
        objControl.Bounds = New Rectangle(x, y, nWidth, nHeight)
        If bRepaint Then objControl.Refresh()
        Return True
    End Function

    ''' <summary>Makes a window the child of another; non-zero on success, IntPtr.Zero when it can't.</summary>
    Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
        If IsWindows Then Return User32.SetParent(hWndChild, hWndNewParent)
        Dim objChild As Control = OwnControl(hWndChild)
        Dim objParent As Control = OwnControl(hWndNewParent)
        If objChild Is Nothing OrElse objParent Is Nothing Then Return IntPtr.Zero
        If TypeOf objChild Is Form Then CType(objChild, Form).TopLevel = False
        objChild.Parent = objParent
        Return hWndNewParent
    End Function

    ''' <summary>Sets a window's style word on Windows; 0 (failure) where windows have no such word.</summary>
    Public Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal eIndex As WindowLongFlags, ByVal iNewLong As Integer) As Integer
        If IsWindows Then Return User32.SetWindowLong(hWnd, eIndex, iNewLong)
        Return 0
    End Function

    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal eShow As SHOW_WINDOW) As Boolean
        If IsWindows Then Return User32.ShowWindow(hWnd, eShow)
        Dim objForm As Form = TryCast(OwnControl(hWnd), Form)
        If objForm Is Nothing Then Return False
        objForm.WindowState = If(eShow = SHOW_WINDOW.SW_MINIMIZE, FormWindowState.Minimized, FormWindowState.Maximized)
        Return True
    End Function

    ''' <summary>Shows (1) or hides (0) the mouse pointer.</summary>
    Public Shared Function ShowCursor(ByVal iShow As Integer) As Integer
        If IsWindows Then Return User32.ShowCursor(iShow)
        If iShow <> 0 Then Cursor.Show() Else Cursor.Hide()
        Return iShow
    End Function

    ''' <summary>Keeps the machine from sleeping while the till runs; False where that can't be asked for.</summary>
    Public Shared Function KeepAppRunningWhenOff(ByVal bKeepRunning As Boolean) As Boolean
        Const ES_CONTINUOUS As UInteger = &H80000000UI
        Const ES_SYSTEM_REQUIRED As UInteger = &H1UI
        If IsWindows = False Then Return False
        Return User32.SetThreadExecutionState(If(bKeepRunning, ES_CONTINUOUS Or ES_SYSTEM_REQUIRED, ES_CONTINUOUS)) <> 0
    End Function

    ''' <summary>Sends a window a message on a worker thread, so a window that hangs can't stop the till.</summary>
    Partial Public Class SendMsg

        Private ReadOnly m_hWnd As IntPtr
        Private ReadOnly m_iMsg As Integer
        Private ReadOnly m_wParam As IntPtr
        Private ReadOnly m_lParam As IntPtr

        Public Sub New(ByVal hWnd As IntPtr, ByVal iMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr)
            m_hWnd = hWnd
            m_iMsg = iMsg
            m_wParam = wParam
            m_lParam = lParam
        End Sub

        ''' <summary>
        ''' Sends the message, waiting at most iTimeoutSeconds for the window to take it. A window
        ''' of the till's own is sent WM_CLOSE as a Close; others are reached on Windows only.
        ''' </summary>
        Public Sub Start(ByVal iTimeoutSeconds As Integer)
            Dim objThread As New Threading.Thread(
                Sub()
                    Try
                        If IsWindows Then
                            Dim iResult As IntPtr
                            User32.SendMessageTimeout(m_hWnd, m_iMsg, m_wParam, m_lParam, 2, iTimeoutSeconds * 1000, iResult)
                        ElseIf m_iMsg = &H10 AndAlso TypeOf OwnControl(m_hWnd) Is Form Then
                            Dim objForm As Form = CType(OwnControl(m_hWnd), Form)
                            objForm.BeginInvoke(New MethodInvoker(AddressOf objForm.Close))
                        End If
                    Catch ex As Exception
                    End Try
                End Sub)
            objThread.IsBackground = True
            objThread.Start()
        End Sub

    End Class
#End Region

#Region "Power, disk and platform"
    ''' <summary>The battery's charge in percent and its state flags (Windows' BatteryFlag bits).</summary>
    Public Shared Function GetBatteryLeftPercentage() As SYSTEM_POWER_STATUS_EX
        Dim objRet As New SYSTEM_POWER_STATUS_EX
        Dim objStatus As PowerStatus = SystemInformation.PowerStatus
        objRet.BatteryFlag = CByte(CInt(objStatus.BatteryChargeStatus) And &HFF)
        objRet.BatteryLifePercent = CByte(Math.Max(0, Math.Min(100, Math.Round(objStatus.BatteryLifePercent * 100))))
        Return objRet
    End Function

    Partial Public Class SYSTEM_POWER_STATUS_EX
        Public BatteryFlag As Byte
        Public BatteryLifePercent As Byte
    End Class

    ''' <summary>The free space, in MB, on the drive that holds the path.</summary>
    Public Shared Function FreeDiskSpaceMB(ByVal szPath As String) As FreeDiskSpaceMBResult
        Dim objRet As New FreeDiskSpaceMBResult
        Try
            Dim objDrive As New IO.DriveInfo(IO.Path.GetPathRoot(IO.Path.GetFullPath(szPath)))
            objRet.m_dFreeMB = objDrive.AvailableFreeSpace / 1048576.0
        Catch ex As Exception
            objRet.m_bError = True
        End Try
        Return objRet
    End Function

    Public Shared Function Is64BitOperatingSystem() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function
#End Region

#Region "Ping"
    Partial Public Class ICMPReplyStructure
        Public Status As ICMPStatusEnum
        ''' <summary>Milliseconds the echo took.</summary>
        Public RoundTripTime As Long
    End Class
#End Region

#Region "Terminal Services"
    <DllImport("wtsapi32.dll", SetLastError:=True)>
    Public Shared Function WTSEnumerateSessions(ByVal hServer As IntPtr, ByVal iReserved As Integer, ByVal iVersion As Integer, ByRef ppSessionInfo As IntPtr, ByRef iCount As Integer) As Integer
    End Function

    <DllImport("wtsapi32.dll")>
    Public Shared Sub WTSFreeMemory(ByVal pMemory As IntPtr)
    End Sub

    <DllImport("wtsapi32.dll", SetLastError:=True)>
    Public Shared Function WTSQuerySessionInformation(ByVal hServer As IntPtr, ByVal iSessionId As Integer, ByVal eInfoClass As WTS_INFO_CLASS, ByRef ppBuffer As IntPtr, ByRef iBytesReturned As Integer) As Boolean
    End Function
#End Region

#Region "Drivers"
    ''' <summary>Reads a byte from an I/O port through the DriverLINX port driver.</summary>
    <DllImport("dlportio.dll")>
    Public Shared Function DlPortReadPortUchar(ByVal iPort As Integer) As Byte
    End Function

    ''' <summary>The clerk key held to the UPX500 terminal's contactless reader (0 when none).</summary>
    <DllImport("UPX500.dll")>
    Public Shared Function GetContactLessClerkKey_UPX500(ByRef iKeyType As Byte, ByRef iClerkKey As Long) As Integer
    End Function

    ''' <summary>The clerk key held to the UPV5500 terminal's contactless reader (0 when none).</summary>
    <DllImport("UPV5500.dll")>
    Public Shared Function GetContactLessClerkKey_UPV5500(ByRef iKeyType As Byte, ByRef iClerkKey As Long) As Integer
    End Function

    ''' <summary>The 32-bit drivers: InpOut port I/O and the terminals' cash drawer ports.</summary>
    Partial Public Class Win32
        <DllImport("inpout32.dll", EntryPoint:="Inp32")> Public Shared Function Inp(ByVal iPort As Short) As Short
        End Function
        <DllImport("C615CD.dll")> Public Shared Function GetC615CD_CashDrawer1(ByRef bClosed As Boolean) As Short
        End Function
        <DllImport("C615CD.dll")> Public Shared Function GetC615CD_CashDrawer2(ByRef bClosed As Boolean) As Short
        End Function
        <DllImport("C615CD.dll")> Public Shared Function SetC615CD_CashDrawer1(ByVal bOpen As Boolean) As Short
        End Function
        <DllImport("C615CD.dll")> Public Shared Function SetC615CD_CashDrawer2(ByVal bOpen As Boolean) As Short
        End Function
        <DllImport("G516.dll")> Public Shared Function InitG516Drawer() As Short
        End Function
        <DllImport("G516.dll")> Public Shared Function ReleaseG516Drawer() As Short
        End Function
        <DllImport("CashDrawer.dll")> Public Shared Function GetCashStatus(ByVal arrPort() As Char) As Integer
        End Function
        <DllImport("CashDrawer.dll")> Public Shared Function claimCashDrawer() As Integer
        End Function
        <DllImport("CashDrawer.dll")> Public Shared Function releaseCashDrawer() As Integer
        End Function
        <DllImport("CashDrawer.dll")> Public Shared Function testCashDrawer(ByRef iError As Integer) As Integer
        End Function
        <DllImport("CashDrawer.dll")> Public Shared Function openCashDrawer(ByVal iDrawer As Integer) As Integer
        End Function
        <DllImport("SharpDrawer.dll")> Public Shared Function OpenSharpXSeriesDrawer(ByVal iSerialPort As Integer) As Integer
        End Function
    End Class

    ''' <summary>The 64-bit drivers: InpOut port I/O, the board's I/O space and the cash drawer ports.</summary>
    Partial Public Class Win64
        <DllImport("inpout32.dll")> Public Shared Function Inp32(ByVal iPort As Short) As Short
        End Function
        <DllImport("inpout32.dll")> Public Shared Function IsInpOutDriverOpen() As UInteger
        End Function
        <DllImport("inpoutx64.dll", EntryPoint:="Inp32")> Public Shared Function Inp32_x64(ByVal iPort As Short) As Short
        End Function
        <DllImport("inpoutx64.dll", EntryPoint:="IsInpOutDriverOpen")> Public Shared Function IsInpOutDriverOpen_x64() As UInteger
        End Function
        <DllImport("IoSpace64.dll")> Public Shared Function GetIoSpaceByte(ByVal iAddress As Integer) As Integer
        End Function
        <DllImport("IoSpace64.dll")> Public Shared Function SetIoSpaceByte(ByVal iAddress As Integer, ByVal iValue As Integer) As Integer
        End Function
        <DllImport("C615CD64.dll")> Public Shared Function GetC615CD_CashDrawer1(ByRef bClosed As Boolean) As Short
        End Function
        <DllImport("C615CD64.dll")> Public Shared Function GetC615CD_CashDrawer2(ByRef bClosed As Boolean) As Short
        End Function
        <DllImport("C615CD64.dll")> Public Shared Function SetC615CD_CashDrawer1(ByVal bOpen As Boolean) As Short
        End Function
        <DllImport("C615CD64.dll")> Public Shared Function SetC615CD_CashDrawer2(ByVal bOpen As Boolean) As Short
        End Function
        <DllImport("G516x64.dll")> Public Shared Function InitG516Drawer() As Short
        End Function
        <DllImport("G516x64.dll")> Public Shared Function ReleaseG516Drawer() As Short
        End Function
        <DllImport("CashDrawer64.dll")> Public Shared Function GetCashStatus(ByVal arrPort() As Char) As Integer
        End Function
    End Class
#End Region

    Public Class FreeDiskSpaceMBResult

        Public m_bError As Boolean
        Public m_dFreeMB As Double

    End Class

    Public Enum ICMPStatusEnum
        Success = 0
        BadRoute = 11012
    End Enum

    Public Enum SHOW_WINDOW
        SW_SHOWMAXIMIZED = 3
        SW_MINIMIZE = 6
    End Enum

    <Flags> Public Enum WindowLongFlags
        GWL_STYLE = -16
    End Enum

    Public Enum WTS_CONNECTSTATE_CLASS
        WTSActive
    End Enum

    Public Enum WTS_INFO_CLASS
        WTSUserName = 5
        WTSDomainName = 7
        WTSClientDirectory = 11
        WTSClientAddress = 14
        WTSClientDisplay = 15
    End Enum

End Class
