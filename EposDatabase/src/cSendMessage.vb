Imports System.Runtime.InteropServices

''' <summary>
''' Other programs on this machine, found by process name or main window title: whether they run,
''' their window, stopping them, and text commands sent to their main window as WM_COPYDATA (the
''' comma-separated ASCII commands the till's own window takes: QUIT_APP, REFRESHCONFIG ...).
''' Window messages reach other programs on Windows only; elsewhere a send reports failure.
''' </summary>
Public Class cSendMessage

    Public Enum eApplication
        KVConnect
        ServerAPP
    End Enum

    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Int32
        Public lpData As IntPtr
    End Structure

    Private Class Native
        <DllImport("user32.dll")> Public Shared Function SendMessageTimeout(ByVal hWnd As IntPtr, ByVal iMsg As Integer, ByVal wParam As IntPtr, ByRef lParam As COPYDATASTRUCT, ByVal iFlags As Integer, ByVal iTimeout As Integer, ByRef lpdwResult As IntPtr) As IntPtr
        End Function
        <DllImport("gdi32.dll", CharSet:=CharSet.Unicode)> Public Shared Function AddFontResource(ByVal lpFileName As String) As Integer
        End Function
        <DllImport("user32.dll")> Public Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal iMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        End Function
    End Class

    Private Const SEND_TIMEOUT_MS As Integer = 5000

    ''' <summary>The process name each application runs under.</summary>
    Private Shared Function ProcessName(ByVal eApp As eApplication) As String
        Select Case eApp
            Case eApplication.ServerAPP : Return "PosLinkServer"
            Case Else : Return eApp.ToString
        End Select
    End Function

    ''' <summary>The running processes of that name, this process left out.</summary>
    Private Shared Function Processes(ByVal szName As String) As Process()
        Try
            Dim iMe As Integer = Process.GetCurrentProcess.Id
            Return Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(szName)).Where(Function(p) p.Id <> iMe).ToArray
        Catch ex As Exception
            Return New Process() {}
        End Try
    End Function

    Private Shared Function ProcessByTitle(ByVal szTitle As String) As Process
        Try
            Return Process.GetProcesses.FirstOrDefault(Function(p) String.Equals(p.MainWindowTitle, szTitle, StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>True when a program of that process name runs.</summary>
    Public Shared Function WindowOpen(ByVal szProcessName As String) As Boolean
        Return Processes(szProcessName).Length > 0
    End Function

    ''' <summary>True when the application still runs once it has had up to iWaitSeconds to end.</summary>
    Public Shared Function WindowOpen(ByVal eApp As eApplication, ByVal iWaitSeconds As Integer) As Boolean
        For Each objProcess As Process In Processes(ProcessName(eApp))
            Try
                If Not objProcess.WaitForExit(iWaitSeconds * 1000) Then Return True
            Catch ex As Exception
            End Try
        Next
        Return False
    End Function

    ''' <summary>How many copies of this program run, this one included.</summary>
    Public Shared Function WindowOpenCount() As Integer
        Return Processes(Process.GetCurrentProcess.ProcessName).Length + 1
    End Function

    Public Shared Function WindowTitleOpen(ByVal szTitle As String) As Boolean
        Return ProcessByTitle(szTitle) IsNot Nothing
    End Function

    ''' <summary>The main window of the program showing that title, or IntPtr.Zero.</summary>
    Public Shared Function WindowHandle(ByVal szTitle As String) As IntPtr
        Dim objProcess As Process = ProcessByTitle(szTitle)
        If objProcess Is Nothing Then Return IntPtr.Zero
        Return objProcess.MainWindowHandle
    End Function

    ''' <summary>Stops every program of that process name; True when one was stopped.</summary>
    Public Shared Function KillApp(ByVal szProcessName As String) As Boolean
        Dim bKilled As Boolean = False
        For Each objProcess As Process In Processes(szProcessName)
            Try
                objProcess.Kill()
                objProcess.WaitForExit(5000)
                bKilled = True
            Catch ex As Exception
            End Try
        Next
        Return bKilled
    End Function

    Public Shared Function KILLApplication(ByVal eApp As eApplication) As Boolean
        Return KillApp(ProcessName(eApp))
    End Function

    ''' <summary>
    ''' Sends szCommand to the application's main window and returns True when it took it (a window
    ''' answers 1 to a command it read).
    ''' </summary>
    Public Shared Function SendMessage(ByVal eApp As eApplication, ByVal szCommand As String) As Boolean
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return False
        Dim bSent As Boolean = False
        For Each objProcess As Process In Processes(ProcessName(eApp))
            If objProcess.MainWindowHandle = IntPtr.Zero Then Continue For
            Dim arrBytes() As Byte = Text.Encoding.ASCII.GetBytes(szCommand)
            Dim objData As New COPYDATASTRUCT With {.cbData = arrBytes.Length, .lpData = Marshal.AllocHGlobal(arrBytes.Length)}
            Try
                Marshal.Copy(arrBytes, 0, objData.lpData, arrBytes.Length)
                Dim iResult As IntPtr
                Native.SendMessageTimeout(objProcess.MainWindowHandle, NativeMethods.WM_COPYDATA, IntPtr.Zero, objData, 2, SEND_TIMEOUT_MS, iResult)
                If iResult.ToInt32 = 1 Then bSent = True
            Catch ex As Exception
            Finally
                Marshal.FreeHGlobal(objData.lpData)
            End Try
        Next
        Return bSent
    End Function

    ''' <summary>Tells the application to read the terminal's configuration again.</summary>
    Public Shared Function RefreshConfig(ByVal eApp As eApplication) As Boolean
        Return SendMessage(eApp, "REFRESHCONFIG")
    End Function

    ''' <summary>
    ''' Installs a font file for the user: copied into the fonts folder (the system's on Windows,
    ''' ~/.fonts elsewhere) and, on Windows, loaded and announced to running programs.
    ''' </summary>
    Public Shared Function AddFont(ByVal szFontFile As String) As Boolean
        Try
            Dim bWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
            Dim szFolder As String = If(bWindows, Environment.GetFolderPath(Environment.SpecialFolder.Fonts),
                                        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts"))
            IO.Directory.CreateDirectory(szFolder)
            Dim szTarget As String = IO.Path.Combine(szFolder, IO.Path.GetFileName(szFontFile))
            If Not IO.File.Exists(szTarget) Then IO.File.Copy(szFontFile, szTarget)
            If bWindows Then
                If Native.AddFontResource(szTarget) = 0 Then Return False
                Const HWND_BROADCAST As Integer = &HFFFF
                Const WM_FONTCHANGE As Integer = &H1D
                Native.PostMessage(New IntPtr(HWND_BROADCAST), WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
