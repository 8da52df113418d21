' Launches an external program and can optionally bring an already running copy to the front
' instead, embed the new program's main window inside a Windows Forms control, and kill processes
' by file or process name. RunProgram is the central path. It discards the previous Process,
' starts a new one, waits for its main window, reparents that window into the host control and can
' then kill older instances. The class keeps three pieces of shared state: the watched Process,
' the list of window handles found for it, and the exited flag. The Exited handler sets that flag
' and WaitForClose reads it, while CloseWindow and Close act on whatever the last RunProgram call
' left behind.
Imports EposDatabase

Public Class cRunProgram
    Private Const WM_SYSCOMMAND As Int32 = &H112
    Private Const SC_MAXIMIZE As Int32 = &HF030 ' Maximize

#Region "Events"
    ''' <summary>
    ''' Event data for ApplicationExited, carrying the StartInfo file name of the process that
    ''' ended.
    ''' </summary>
    Public Class RunProgramEventArgs
        Inherits EventArgs

        Private m_szFileName As String = String.Empty
        Public ReadOnly Property FileName() As String
            Get
                ' A Nothing passed to the constructor is reported as an empty string, so handlers
                ' never see Nothing.
                If m_szFileName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szFileName
                End If
            End Get
        End Property

        Public Sub New(ByVal szFileName As String)
            m_szFileName = szFileName
        End Sub

    End Class

    Public Delegate Sub ApplicationExitedEventHandler(ByVal sender As Object, ByVal e As RunProgramEventArgs)
#End Region

#Region "Enums"
    ''' <summary>
    ''' Mapped one to one onto ProcessWindowStyle in RunProgram. Any value outside the four listed
    ''' is treated as Normal.
    ''' </summary>
    Public Enum eWindowStyle
        Hidden = 0
        Maximized = 1
        Minimized = 2
        Normal = 3
    End Enum
#End Region

#Region "Classes"
    ''' <summary>
    ''' Outcome of RunProgram. m_bOK is True when a new process started, or when an existing copy
    ''' was activated in find-existing mode. The handle and ID fields are filled only for a freshly
    ''' started process that had not exited, or by the later window search.
    ''' </summary>
    Public Class cRunProgramResult
        Public m_bOK As Boolean
        Public m_szError As String

        ''' <summary>
        ''' Zero when no main window was found in time, which also prevents any reparenting.
        ''' </summary>
        Public m_iMainWindowHandle As IntPtr
        Public m_iAppHandle As Int64
        Public m_iProcessID As Integer

    End Class
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Declared WithEvents, so assigning a new Process attaches the Exited and OutputDataReceived
    ''' handlers, and setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents myProcess As Process = Nothing

    ''' <summary>
    ''' Reset just before each start and set by the Exited handler. WaitForClose polls it.
    ''' </summary>
    Private m_bProgramExited As Boolean = False
    ''' <summary>
    ''' Main window handles collected by the latest RunProgram call. It is cleared at the start of
    ''' each call, reparented into the host there, and later sent WM_CLOSE by CloseWindow.
    ''' </summary>
    Private m_arrFound As New ArrayList
#End Region

#Region "Events"
    Public Event ApplicationExited As ApplicationExitedEventHandler
#End Region

    ''' <summary>
    ''' Window message that CloseWindow sends to every collected handle.
    ''' </summary>
    Private WM_CLOSE As Int32 = &H10

#Region "** Close Window **"

    ''' <summary>
    ''' Asks each window found by the last RunProgram call to close, through NativeMethods.SendMsg,
    ''' rather than killing its process. The list is empty until RunProgram has found a window.
    ''' </summary>
    Public Sub CloseWindow()
        Dim iMainWindowHandle As IntPtr

        For Each Handle As IntPtr In m_arrFound
            iMainWindowHandle = Handle

            Dim objSendMsg As New NativeMethods.SendMsg(iMainWindowHandle, WM_CLOSE, IntPtr.Zero, IntPtr.Zero)

            objSendMsg.Start(10)
        Next
    End Sub

#End Region

#Region "Kill Process Methods"
    ''' <summary>
    ''' Tries two strategies. The first kills every process whose name matches the file name without
    ''' its extension. Only if none of those kills succeeded does it scan all responding processes
    ''' and kill those whose main module file name matches, ignoring case.
    ''' </summary>
    Public Sub KillProcess(ByVal filename As String)
        Dim bFound As Boolean = False
        Dim ModuleName As String
        Dim szFile As String

        szFile = cUtilities.GetFileName(filename)

        ' An empty file name part means nothing to match, so the method does nothing.
        If szFile.Length > 0 Then
            Dim procA() As Process = Nothing
            Dim proc As Process
            Dim szFileName As String = cUtilities.GetFileNameWithoutExt(filename)

            Try
                procA = Process.GetProcessesByName(szFileName.ToUpper)
            Catch ex As Exception
                procA = Nothing
            End Try

            Dim bKilled As Boolean = False

            If Not (procA Is Nothing) Then
                For Each proc In procA
                    ' Kill failures, such as access denied or a process that already ended, are
                    ' ignored. bKilled records whether at least one kill succeeded.
                    Try
                        proc.Kill()
                        bKilled = True
                    Catch ex As Exception
                    End Try
                    proc.Dispose()
                Next
            End If

            ' The fallback compares the module file name with its extension, e.g. "app.exe", so it
            ' can catch processes that the name-based lookup missed.
            If bKilled = False Then
                procA = Process.GetProcesses()
                For Each proc In procA
                    If proc.Responding = True Then

                        ' Reading MainModule throws for processes this one cannot inspect. Those
                        ' get an empty name and are skipped.
                        Try
                            'Match it with the running processes
                            ModuleName = proc.MainModule.ModuleName
                        Catch ex As Exception
                            ModuleName = String.Empty
                        End Try

                        If ModuleName.Length > 0 AndAlso ModuleName.ToLower = szFile.ToLower Then
                            Try
                                proc.Kill()
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    proc.Dispose()

                    If bFound = True Then Exit For
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Kills every process whose name equals the given name ignoring case, or whose name appears
    ''' inside the given string. It also kills the process currently held in myProcess. For example,
    ''' "myapp.exe" matches a process named "myapp" through the containment test.
    ''' </summary>
    Public Sub KillRunningProcess(ByVal szThisProcessName As String)
        Dim proc As Process
        Dim procs() As Process

        'Get all processes running on the local computer.
        procs = Process.GetProcesses()
        For Each proc In procs
            Dim szProcName As String = String.Empty
            Dim bKill As Boolean = False

            ' ProcessName can throw if the process exits while the list is being walked, so such
            ' entries are skipped.
            Try
                szProcName = proc.ProcessName
            Catch ex As Exception
                szProcName = String.Empty
            End Try

            If szProcName.Length > 0 Then
                If szProcName.ToLower = szThisProcessName.ToLower Then bKill = True

                If szThisProcessName.IndexOf(szProcName.ToLower) > -1 Then bKill = True

                If Not myProcess Is Nothing Then
                    Try
                        ' Id throws when myProcess was never started, and the catch then leaves
                        ' bKill unchanged.
                        If proc.Id = myProcess.Id Then bKill = True
                    Catch ex As Exception
                    End Try
                End If

                If bKill = True Then
                    Try
                        proc.Kill()
                    Catch ex As Exception
                    End Try
                End If
            End If

            proc.Dispose()
        Next
    End Sub
#End Region

#Region "** Run ProgramInHostControl **"
    ''' <summary>
    ''' Used in RunProgram as the complete new window style, which replaces the embedded window's
    ''' own style bits.
    ''' </summary>
    Private Const WS_VISIBLE As Int32 = &H10000000

    ''' <summary>
    ''' A host control, when given, makes the new program's main window a child of that control,
    ''' sized to fill it. bFindExisting activates and maximizes a running copy instead of starting a
    ''' new one. bKillOtherRunningProcesses kills processes named like the previously launched
    ''' program, but only when bFindExisting is False.
    ''' </summary>
    Public Function RunProgram(ByVal szAppPath As String, ByVal fileName As String, ByVal szArgs As String, ByVal objHostControl As Control, ByVal oStyle As eWindowStyle, ByVal szFolder As String, ByVal bKillOtherRunningProcesses As Boolean, ByVal bFindExisting As Boolean) As cRunProgramResult
        Dim objResult As New cRunProgramResult
        objResult.m_szError = String.Empty

        Dim iHostHandle As IntPtr = IntPtr.Zero

        m_arrFound.Clear()

        cLog.Log(szAppPath, cLog.eLogType.NWML, "** IN RunProgram: " & fileName & " **")

        Dim iWidth, iHeight, iTop, iLeft As Integer

        ' Captures the host's size and position. When the host has a parent, the parent's offset
        ' is added, e.g. a control at Top 10 inside a parent at Top 100 gives iTop = 110. These
        ' coordinates are used only if SetParent fails.
        If Not (objHostControl Is Nothing) Then
            iHostHandle = objHostControl.Handle
            iWidth = objHostControl.Width
            iHeight = objHostControl.Height

            iTop = objHostControl.Top
            iLeft = objHostControl.Left

            If Not (objHostControl.Parent Is Nothing) Then
                iTop += objHostControl.Parent.Top
                iLeft += objHostControl.Parent.Left
            End If
        End If

        ' The previous program's name must be read now, because CloseProcess discards that Process
        ' object just below. It is used at the end to kill the older instances.
        Dim szOtherProcessesToKill As String = String.Empty
        If Not myProcess Is Nothing Then
            Try
                szOtherProcessesToKill = myProcess.ProcessName
            Catch ex2 As Exception
                szOtherProcessesToKill = String.Empty
            End Try
        End If

        'Close & Dispose any current Process Watcher
        CloseProcess()

        Dim szThisProcessName As String

        ' CloseProcess has just set myProcess to Nothing, so a fresh Process is created on every
        ' call. EnableRaisingEvents is required for Exited to fire.
        If myProcess Is Nothing Then
            myProcess = New Process
            myProcess.EnableRaisingEvents = True
        End If

        m_bProgramExited = False
        '//Set the Filename of the Process to run...
        myProcess.StartInfo.FileName = fileName

        'Set WorkingDirectory if supplied
        If szFolder.Length > 0 Then
            myProcess.StartInfo.WorkingDirectory = szFolder
        End If

        If szArgs.Length > 0 Then
            myProcess.StartInfo.Arguments = szArgs
        End If

        Dim szThisModuleName As String = String.Empty
        Dim bFoundRunningVersion As Boolean = False

        Dim szAppFileNameWithExtension As String = String.Empty
        Dim szAppFileName As String = String.Empty

        ' Path methods can throw on malformed paths. In that case the name stays empty and no
        ' running process can match it.
        Try
            szAppFileNameWithExtension = IO.Path.GetFileName(fileName)
        Catch ex3 As Exception
            szAppFileNameWithExtension = String.Empty
        End Try

        Try
            szAppFileName = IO.Path.GetFileNameWithoutExtension(szAppFileNameWithExtension)
        Catch ex3 As Exception
            szAppFileName = String.Empty
        End Try

        ' Stops at the first responding process whose main module file name matches. If
        ' AppActivate throws for that process, the search moves on to the next match.
        If bFindExisting = True Then
            For Each proc In Process.GetProcesses()
                If proc.Responding = True Then

                    Try
                        'Match it with the running processes
                        szThisModuleName = proc.MainModule.ModuleName
                    Catch ex As Exception
                        szThisModuleName = String.Empty
                    End Try

                    Dim bMatchFound As Boolean = False
                    If szThisModuleName.Length > 0 AndAlso szThisModuleName.ToLower = szAppFileNameWithExtension.ToLower Then
                        bMatchFound = True
                    End If

                    If bMatchFound = True Then
                        Try
                            AppActivate(proc.Id)
                            bFoundRunningVersion = True

                            objResult.m_bOK = True
                        Catch ex As Exception
                        End Try

                        If bFoundRunningVersion = True Then
                            Try
                                NativeMethods.ShowWindow(proc.MainWindowHandle, NativeMethods.SHOW_WINDOW.SW_SHOWMAXIMIZED)
                            Catch ex1 As Exception
                            End Try
                        End If
                    End If
                End If

                proc.Dispose()

                If bFoundRunningVersion = True Then Exit For
            Next
        End If

        ' The style is set even when an existing copy was found, but Start is then skipped, so it
        ' has no effect in that case.
        Select Case oStyle
            Case eWindowStyle.Hidden
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            Case eWindowStyle.Maximized
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            Case eWindowStyle.Minimized
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            Case Else
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        End Select

        If bFoundRunningVersion = False Then
            Try
                ' Start returns False when no new process was started, and an exception leaves
                ' m_bOK False with the message in m_szError.
                objResult.m_bOK = myProcess.Start
            Catch ex As Exception
                objResult.m_szError = ex.Message
                cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess.Start EX: " & ex.Message, cLog.SeverityLevel.exclamation)
            End Try

            If objResult.m_bOK = True Then

                Try
                    ' WaitForInputIdle throws for a program without a message loop. That is logged
                    ' and the method carries on.
                    myProcess.WaitForInputIdle()
                Catch ex As Exception
                    cLog.Log(szAppPath, cLog.eLogType.NWML, "WaitForInputIdle EX: " & ex.Message, cLog.SeverityLevel.exclamation)
                End Try

                ' With a host control, MainWindowHandle is polled every 50 ms after a Refresh. The
                ' loop gives up once the counter passes 20, i.e. after about 21 attempts, roughly
                ' one second.
                Dim iFailCount As Integer = 0
                If objHostControl Is Nothing = False Then
                    Try
                        If myProcess.HasExited = False Then
                            While myProcess.MainWindowHandle = IntPtr.Zero
                                Threading.Thread.Sleep(50)
                                myProcess.Refresh()
                                iFailCount += 1

                                If iFailCount > 20 Then
                                    cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess.Refresh2 Wait Fail")
                                    Exit While
                                End If
                            End While
                        End If
                    Catch ex2 As Exception
                        cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess.Refresh2 EX: " & ex2.Message, cLog.SeverityLevel.exclamation)
                    End Try
                    cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess Fail Count: " & iFailCount)
                End If

                Try
                    If myProcess.HasExited = False Then
                        Try
                            myProcess.Refresh()
                        Catch ex2 As Exception
                            cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess.Refresh EX: " & ex2.Message, cLog.SeverityLevel.exclamation)
                        End Try

                        Try
                            objResult.m_iMainWindowHandle = myProcess.MainWindowHandle
                        Catch ex2 As Exception
                        End Try

                        ' These lines sit inside the HasExited check because reading Handle or Id
                        ' from a process that has exited can throw. Any such exception is caught
                        ' and logged below.
                        objResult.m_iAppHandle = myProcess.Handle
                        objResult.m_iProcessID = myProcess.Id

                        If objResult.m_iMainWindowHandle <> IntPtr.Zero Then
                            cLog.Log(szAppPath, cLog.eLogType.NWML, "Got MainWindowHandle " & objResult.m_iMainWindowHandle.ToInt64)
                            m_arrFound.Add(objResult.m_iMainWindowHandle)
                        ElseIf Not objHostControl Is Nothing Then
                            cLog.Log(szAppPath, cLog.eLogType.NWML, "Failed To Get MainWindowHandle")
                        End If
                    Else
                        cLog.Log(szAppPath, cLog.eLogType.NWML, "Proc Has Exited")
                    End If
                Catch ex2 As Exception
                    cLog.Log(szAppPath, cLog.eLogType.NWML, "HasExited EX: " & ex2.Message, cLog.SeverityLevel.exclamation)
                End Try
            Else
                cLog.Log(szAppPath, cLog.eLogType.NWML, "myProcess.Start FALSE")
            End If
        End If

        ' Embedding happens only for a newly started process that succeeded, and only when there
        ' is a host window to receive it.
        If bFoundRunningVersion = False AndAlso objResult.m_bOK = True AndAlso iHostHandle.ToInt32 <> 0 Then
            cLog.Log(szAppPath, cLog.eLogType.NWML, "RunProgram Step 1")

            ' If no window was found yet, the method waits 500 ms more and searches all processes
            ' by module file name. Every match that has a main window is added to m_arrFound, so
            ' several windows can be embedded, and the last match supplies the result fields.
            If objResult.m_iMainWindowHandle = IntPtr.Zero Then
                Threading.Thread.Sleep(500)

                cLog.Log(szAppPath, cLog.eLogType.NWML, "RunProgram Finding MainWindowHandle")

                For Each proc In Process.GetProcesses()
                    Try
                        proc.Refresh()
                    Catch ex1 As Exception
                    End Try

                    Try
                        szThisProcessName = proc.MainModule.ModuleName
                    Catch ex1 As Exception
                        szThisProcessName = String.Empty
                    End Try

                    If szThisProcessName.Length > 0 Then
                        If szThisProcessName.ToLower = szAppFileNameWithExtension.ToLower Then
                            cLog.Log(szAppPath, cLog.eLogType.NWML, "Found App Process: " & szThisProcessName)

                            If proc.MainWindowHandle <> 0 Then
                                objResult.m_iProcessID = proc.Id
                                objResult.m_iMainWindowHandle = proc.MainWindowHandle

                                m_arrFound.Add(objResult.m_iMainWindowHandle)
                            Else
                                cLog.Log(szAppPath, cLog.eLogType.NWML, "No MainWindowHandle For : " & szThisProcessName)
                            End If
                        End If

                    End If
                    proc.Dispose()
                Next
            End If

            If objResult.m_iMainWindowHandle <> IntPtr.Zero Then
                For Each myProcHandle As IntPtr In m_arrFound

                    cLog.Log(szAppPath, cLog.eLogType.NWML, "ProcessID: " & myProcHandle.ToString)
                    Try
                        ' SetParent returns the previous parent, or zero on failure. That result
                        ' decides which coordinate system MoveWindow uses below.
                        Dim iCode As IntPtr = NativeMethods.SetParent(myProcHandle, iHostHandle)

                        cLog.Log(szAppPath, cLog.eLogType.NWML, "SetParent Result: " & iCode.ToString)

                        ' DoEvents lets the host process the messages caused by reparenting before
                        ' the window's style and position are changed.
                        System.Windows.Forms.Application.DoEvents()

                        Dim iSetWindowCode As Int64 = NativeMethods.SetWindowLong(myProcHandle, NativeMethods.WindowLongFlags.GWL_STYLE, WS_VISIBLE)

                        cLog.Log(szAppPath, cLog.eLogType.NWML, "SetWindowLong Result: " & iSetWindowCode.ToString)

                        Dim bMoveCode As Boolean = False
                        ' A successful SetParent makes coordinates relative to the host, so the
                        ' window is placed at 0,0 with the host's size. Otherwise the offsets
                        ' computed earlier from the control and its parent are used.
                        If iCode <> IntPtr.Zero Then
                            bMoveCode = NativeMethods.MoveWindow(myProcHandle, 0, 0, iWidth, iHeight, True)
                        Else
                            bMoveCode = NativeMethods.MoveWindow(myProcHandle, iLeft, iTop, iWidth, iHeight, True)
                        End If

                        cLog.Log(szAppPath, cLog.eLogType.NWML, "MoveWindow Result: " & bMoveCode)

                        System.Windows.Forms.Application.DoEvents()
                    Catch ex2 As Exception
                    End Try
                Next
            End If
        End If

        ' Kills every process with the same name as the previously launched program, except the
        ' one just started. If the new start failed, reading myProcess.Id throws and that process
        ' is left alone.
        If bKillOtherRunningProcesses = True AndAlso bFindExisting = False AndAlso szOtherProcessesToKill.Length > 0 Then
            Dim proc As Process
            For Each proc In Process.GetProcesses()
                Try
                    szThisProcessName = proc.ProcessName
                Catch ex2 As Exception
                    szThisProcessName = String.Empty
                End Try

                If szThisProcessName.Length > 0 Then
                    If szThisProcessName.ToLower = szOtherProcessesToKill.ToLower Then
                        Try
                            If Not proc.Id = myProcess.Id Then proc.Kill()
                        Catch ex2 As Exception
                        End Try
                    End If
                End If
                proc.Dispose()
            Next
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Polls every 500 ms and calls DoEvents so the calling UI thread keeps handling messages. For
    ''' example, 5 gives cWaitTimer(300). Returns True only if the Exited handler ran before the timer
    ''' fell due.
    ''' </summary>
    Public Function WaitForClose(ByVal iTimeOutMins As Integer) As Boolean
        Dim oTimer As New EposComms.cWaitTimer(iTimeOutMins * 60)

        Do Until oTimer.TimerNowDue = True
            If m_bProgramExited = True Then Exit Do

            Threading.Thread.Sleep(500)
            System.Windows.Forms.Application.DoEvents()
        Loop

        WaitForClose = m_bProgramExited
    End Function
#End Region

    ''' <summary>
    ''' Releases the Process object without terminating the program it started. Setting the
    ''' WithEvents field to Nothing also unhooks the Exited handler, so ApplicationExited will not
    ''' be raised for that program afterwards.
    ''' </summary>
    Private Sub CloseProcess()

        Try
            If Not (myProcess Is Nothing) Then
                myProcess.Dispose()
            End If
        Catch ex As Exception
            '//we dont care
        End Try

        myProcess = Nothing
    End Sub

    ''' <summary>
    ''' Process raises Exited on a thread-pool thread unless a SynchronizingObject is set.
    ''' ApplicationExited subscribers must therefore marshal to the UI thread themselves before
    ''' touching controls.
    ''' </summary>
    Private Sub myProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles myProcess.Exited
        m_bProgramExited = True

        Dim szFileName As String = String.Empty
        Try
            szFileName = myProcess.StartInfo.FileName
        Catch ex As Exception
            szFileName = String.Empty
        End Try

        ' The file name comes from StartInfo, so it is the path as passed to RunProgram, or empty
        ' if reading it failed.
        RaiseEvent ApplicationExited(Me, New RunProgramEventArgs(szFileName))
    End Sub

    ''' <summary>
    ''' Stops watching the last launched program but leaves it running. Use KillRunningProcess or
    ''' CloseWindow to end it.
    ''' </summary>
    Public Sub Close()
        CloseProcess()
    End Sub

    Private Sub myProcess_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles myProcess.OutputDataReceived
        Threading.Thread.Sleep(0)
    End Sub

End Class
