' Watches registered spool folders for receipt and report text files and polls registered TCP
' endpoints, handing each job to subscribers through OnFileCreated. AddMonitorPath and
' AddMonitorSocket put folders and sockets into one table. StartMonitor then clears leftover files
' and starts a background thread running DoMonitor. On each pass that loop reads any socket data
' and raises it at once. If a folder holds a matching .txt file, it waits the longest mask delay,
' renames each file to .PRN and raises the event with the new path. StopMonitor clears the shared
' running flag and joins the thread, and Close drops the sockets.
Option Explicit On

Imports System.Threading

Public Class cPrintFileWatcher

    ''' <summary>
    ''' Shared with the watcher thread: DoMonitor keeps looping while this is True, and StopMonitor
    ''' clears it to end the loop.
    ''' </summary>
    Private m_bRunning As Boolean
    Private m_objThread As Thread

    ''' <summary>
    ''' Raised on the watcher thread, not the caller's thread. For files, the next file is not
    ''' handled until every handler returns, because the rename loop waits on the call.
    ''' </summary>
    Public Event OnFileCreated(ByVal sender As Object, ByVal e As PrintFileWatcherEventArgs)
    ''' <summary>
    ''' Holds the cFileMask entries set up by the constructor; each pass of DoMonitor scans every
    ''' folder once per mask.
    ''' </summary>
    Private m_arrFileMasks As New ArrayList
    ''' <summary>
    ''' Folders and sockets share this table, keyed by the lower-cased folder path with a trailing
    ''' backslash or by the lower-cased "ip:port", so a repeated registration is silently ignored.
    ''' </summary>
    Private m_arrMonitorPaths As New Hashtable
    Private m_szAppPath As String = String.Empty

    ''' <summary>
    ''' Registers a TCP endpoint whose received text is passed on as raw data. Nothing connects
    ''' here: DoMonitor connects on its first pass and reconnects whenever the poll shows the link
    ''' down. An empty or Nothing IP, or a port of zero or less, is ignored.
    ''' </summary>
    Public Sub AddMonitorSocket(ByVal szIP As String, ByVal iPortNo As Integer, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szTerminator As String, ByVal iInstanceNo As Integer)
        If szIP IsNot Nothing AndAlso szIP.Length > 0 And iPortNo > 0 Then
            Dim objMonitorInfo As New cMonitorInfo(String.Empty, eLogID, eMonitorType.eSocket, iInstanceNo)
            objMonitorInfo.m_szIP = szIP
            objMonitorInfo.m_iPortNo = iPortNo
            Dim szKey As String = objMonitorInfo.m_szIP & ":" & objMonitorInfo.m_iPortNo
            If Not m_arrMonitorPaths.ContainsKey(szKey.ToLower) Then


                objMonitorInfo.m_objSocket = New cTCP(False, m_szAppPath, eLogID)
                objMonitorInfo.m_objSocket.Port() = objMonitorInfo.m_iPortNo
                ' Events are off because DoMonitor reads the socket itself by checking Available.
                objMonitorInfo.m_objSocket.EnableEvents = False
                objMonitorInfo.m_objSocket.RecieveBufferLength() = 1 ' only recieve when required
                objMonitorInfo.m_objSocket.AddPacketTerminator(szTerminator)
                m_arrMonitorPaths.Add(szKey.ToLower, objMonitorInfo)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Registers a spool folder. "C:\Spool" and "c:\spool\" both become the key and stored path
    ''' "c:\spool\", so the .PRN paths built later use the lower-cased folder.
    ''' </summary>
    Public Sub AddMonitorPath(ByVal szPath As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal iInstanceNo As Integer)
        If szPath IsNot Nothing AndAlso szPath.Length > 0 Then
            If Not szPath.EndsWith("\") Then szPath = szPath & "\"
            Dim objMonitorInfo As New cMonitorInfo(szPath.ToLower, eLogID, eMonitorType.eFile, iInstanceNo)
            If Not m_arrMonitorPaths.ContainsKey(szPath.ToLower) Then
                m_arrMonitorPaths.Add(szPath.ToLower, objMonitorInfo)
            End If
        End If
    End Sub
    Public ReadOnly Property MonitorRunning() As Boolean
        Get
            Return m_bRunning
        End Get
    End Property
    Private Sub SocketPrinter_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs)
        Thread.Sleep(0)
    End Sub
    ''' <summary>
    ''' Body of the watcher thread. Any exception ends only the current pass, after which the loop
    ''' starts over at once, without the two second wait.
    ''' </summary>
    Private Sub DoMonitor()
        Do While m_bRunning
            Try
                Dim szFileName As String
                Dim szNewFileName As String
                Dim bResult As Boolean
                Dim dtLoop As Date
                Dim szFile As String
                Dim bFileFound As Boolean = False
                Dim iLongestDelay As Integer = 0
                ' The first pass reads sockets but only detects files, so the slowest mask's delay
                ' can be applied once before any file is moved. Sockets are read once per mask, so
                ' up to five times a pass.
                For Each objFileMask As cFileMask In m_arrFileMasks
                    For Each ent As DictionaryEntry In m_arrMonitorPaths
                        Dim objMonitorInfo As cMonitorInfo = CType(ent.Value, cMonitorInfo)
                        Select Case objMonitorInfo.m_eType
                            Case eMonitorType.eFile
                                Dim arrFiles() As String = EposDatabase.cUtilities.GetFilesEx(objMonitorInfo.m_szPath, objFileMask.m_szMask & ".txt")
                                If arrFiles IsNot Nothing AndAlso arrFiles.Length > 0 Then
                                    'found new file
                                    If objFileMask.m_iDelaySeconds > iLongestDelay Then
                                        iLongestDelay = objFileMask.m_iDelaySeconds
                                    End If
                                    bFileFound = True
                                End If
                            Case eMonitorType.eSocket
                                Try
                                    If objMonitorInfo.m_objSocket IsNot Nothing Then
                                        ' A failed connect or read is swallowed by the inner
                                        ' Catch, so one bad endpoint does not stop the folders
                                        ' being scanned.
                                        If Not objMonitorInfo.m_objSocket.ConnectedWithPoll Then
                                            objMonitorInfo.m_objSocket.Connect(objMonitorInfo.m_iPortNo, objMonitorInfo.m_szIP, 6)
                                        End If

                                        If objMonitorInfo.m_objSocket.IsConnected Then
                                            If objMonitorInfo.m_objSocket.Available > 0 Then
                                                Thread.Sleep(0)
                                                Dim szData As String = objMonitorInfo.m_objSocket.ReadString(5)
                                                If szData.Length > 0 Then
                                                    ' RawData True tells handlers that FileName holds
                                                    ' the received text, not a path.
                                                    RaiseEvent OnFileCreated(Me, New PrintFileWatcherEventArgs(szData, True, objMonitorInfo.m_iInstanceNo))
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                        End Select
                    Next
                Next
                If bFileFound Then
                    ' With a Receipt file alone the delay is 0. If a CustomerReceipt or
                    ' MerchantReceipt file is also waiting, the thread sleeps 1000 ms before any
                    ' file is touched.
                    Thread.Sleep(iLongestDelay * 1000)
                    For Each objFileMask As cFileMask In m_arrFileMasks
                        For Each ent As DictionaryEntry In m_arrMonitorPaths
                            Dim objMonitorInfo As cMonitorInfo = CType(ent.Value, cMonitorInfo)
                            Select Case objMonitorInfo.m_eType
                                Case eMonitorType.eFile
                                    ' The second pass lists the files again, so files written
                                    ' during the delay are included and only files still present
                                    ' are moved.
                                    Dim arrFiles() As String = EposDatabase.cUtilities.GetFilesEx(objMonitorInfo.m_szPath, objFileMask.m_szMask & ".txt")
                                    If arrFiles IsNot Nothing AndAlso arrFiles.Length > 0 Then
                                        'found new file
                                        For Each szFileName In arrFiles
                                            Try
                                                szFile = IO.Path.GetFileNameWithoutExtension(szFileName)
                                            Catch ex As Exception
                                                szFile = String.Empty
                                            End Try
                                            If szFile.Length > 0 Then
                                                ' Tries up to three target names: Receipt7.txt
                                                ' becomes Receipt7.PRN, or Receipt72.PRN if that
                                                ' move fails, then Receipt73.PRN. If all three fail,
                                                ' the .txt file stays and is found again on the next
                                                ' pass.
                                                For i As Integer = 1 To 3
                                                    If i > 1 Then
                                                        szNewFileName = objMonitorInfo.m_szPath & szFile & CStr(i) & ".PRN"
                                                        bResult = EposDatabase.cUtilities.MoveFileEx(szFileName, szNewFileName)
                                                    Else
                                                        szNewFileName = objMonitorInfo.m_szPath & szFile & ".PRN"
                                                        bResult = EposDatabase.cUtilities.MoveFileEx(szFileName, szNewFileName)
                                                    End If
                                                    If bResult Then
                                                        EposDatabase.cLog.Log(m_szAppPath, objMonitorInfo.m_eLogID, "Start Printing File: " & szNewFileName)
                                                        ' Moving the file to .PRN before raising the event
                                                        ' stops the next pass from matching the same file
                                                        ' again.
                                                        RaiseEvent OnFileCreated(Me, New PrintFileWatcherEventArgs(szNewFileName, False, objMonitorInfo.m_iInstanceNo))
                                                        EposDatabase.cLog.Log(m_szAppPath, objMonitorInfo.m_eLogID, "End Printing File: " & szNewFileName)
                                                        Exit For
                                                    End If
                                                Next i
                                            End If
                                        Next szFileName
                                    End If
                            End Select

                        Next
                    Next
                End If
                ' Waits two seconds between passes in 10 ms steps, so StopMonitor is not held up
                ' for the full wait.
                dtLoop = Date.Now.AddSeconds(2)
                Do While Now < dtLoop
                    Thread.Sleep(10)
                    If Not m_bRunning Then Exit Do
                Loop
                If Not m_bRunning Then Exit Do
            Catch ex As Exception
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' Sets the five file masks. The third argument is the delay in seconds used by DoMonitor, so
    ''' CustomerReceipt and MerchantReceipt files wait one second before being moved.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String)
        m_szAppPath = szAppPath
        m_arrFileMasks.Clear()
        m_arrFileMasks.Add(New cFileMask("Receipt*", False, 0))
        m_arrFileMasks.Add(New cFileMask("Report*", False, 0))
        m_arrFileMasks.Add(New cFileMask("CustomerReceipt*", True, 1))
        m_arrFileMasks.Add(New cFileMask("MainReceipt*", True, 0))
        m_arrFileMasks.Add(New cFileMask("MerchantReceipt*", True, 1))
    End Sub
    ''' <summary>
    ''' Deletes leftover .txt and .PRN files matching each mask from every registered folder. The
    ''' count returned is masks times registered entries, sockets included, so it is zero only when
    ''' nothing has been registered.
    ''' </summary>
    Public Function CleanUpFiles() As Integer
        Dim iCleanUpCount As Integer = 0
        For Each objFileMask As cFileMask In m_arrFileMasks
            For Each ent As DictionaryEntry In m_arrMonitorPaths
                Dim objMonitorInfo As cMonitorInfo = CType(ent.Value, cMonitorInfo)
                Select Case objMonitorInfo.m_eType
                    Case eMonitorType.eFile
                        'remove any txt files & prn files to tidy up
                        EposDatabase.cUtilities.DeleteFilesFromFolder(objMonitorInfo.m_szPath, objFileMask.m_szMask & ".txt", 0)
                        EposDatabase.cUtilities.DeleteFilesFromFolder(objMonitorInfo.m_szPath, objFileMask.m_szMask & ".PRN", 0)
                End Select
                iCleanUpCount = iCleanUpCount + 1
            Next
        Next
        Return iCleanUpCount
    End Function
    Public Sub StartMonitor()
        ' The thread starts only when something was registered; otherwise nothing happens and
        ' MonitorRunning stays False.
        If CleanUpFiles() > 0 Then
            m_bRunning = True
            m_objThread = New Thread(AddressOf DoMonitor)
            m_objThread.Name = "FilePrintWatcher DoMonitor"
            m_objThread.Priority = ThreadPriority.BelowNormal
            m_objThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Disconnects and drops each socket but leaves the thread running; after this DoMonitor skips
    ''' those entries because their socket is Nothing.
    ''' </summary>
    Public Sub Close()
        For Each ent As DictionaryEntry In m_arrMonitorPaths
            Dim objMonitorInfo As cMonitorInfo = CType(ent.Value, cMonitorInfo)
            Select Case objMonitorInfo.m_eType
                Case eMonitorType.eSocket
                    If objMonitorInfo.m_objSocket IsNot Nothing Then
                        objMonitorInfo.m_objSocket.Disconnect()
                        objMonitorInfo.m_objSocket = Nothing
                    End If
            End Select
        Next
    End Sub
    Public Sub StopMonitor(ByVal bAppShutDown As Boolean)
        If m_bRunning Then
            ' Unless shutting down, the loop keeps running for another 1.2 seconds before the flag
            ' is cleared. This method then waits for the thread to end before the sockets are
            ' disconnected.
            If Not bAppShutDown Then Thread.Sleep(1200)
            m_bRunning = False
            ' Join is skipped when this is called from the watcher thread itself, such as from an
            ' OnFileCreated handler, because joining its own thread would never return.
            If m_objThread IsNot Nothing AndAlso m_objThread IsNot Thread.CurrentThread Then m_objThread.Join()
        End If
        ' Sockets are disconnected but kept, so a later StartMonitor can reconnect them through
        ' DoMonitor.
        For Each ent As DictionaryEntry In m_arrMonitorPaths
            Dim objMonitorInfo As cMonitorInfo = CType(ent.Value, cMonitorInfo)
            Select Case objMonitorInfo.m_eType
                Case eMonitorType.eSocket
                    If objMonitorInfo.m_objSocket IsNot Nothing Then
                        objMonitorInfo.m_objSocket.Disconnect()
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' One filename pattern. The mask gets ".txt" appended when scanning and ".PRN" when cleaning
    ''' up.
    ''' </summary>
    Private Class cFileMask
        Public m_szMask As String
        Public m_bDontRename As Boolean
        Public m_iDelaySeconds As Integer
        Public Sub New(ByVal szMask As String, ByVal bDontRename As Boolean, ByVal iDelaySeconds As Integer)
            m_szMask = szMask
            m_bDontRename = bDontRename
            m_iDelaySeconds = iDelaySeconds
        End Sub
    End Class
    ''' <summary>
    ''' Passed with OnFileCreated. It carries either the path of a renamed .PRN file or, when
    ''' RawData is True, text read from a socket, plus the instance number given at registration.
    ''' </summary>
    Public Class PrintFileWatcherEventArgs
        Inherits EventArgs
        Private m_szFileName As String
        Private m_bRawData As Boolean
        Private m_iInstanceNo As Integer
        Public ReadOnly Property InstanceNo() As Integer
            Get
                Return m_iInstanceNo
            End Get
        End Property
        Public ReadOnly Property FileName() As String
            Get
                ' A Nothing name is reported as an empty string, so handlers can test Length
                ' directly.
                If m_szFileName Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szFileName
                End If
            End Get
        End Property
        Public ReadOnly Property RawData() As Boolean
            Get
                Return m_bRawData
            End Get
        End Property
        Public Sub New(ByVal szFileName As String, ByVal bRawData As Boolean, ByVal iInstanceNo As Integer)
            m_szFileName = szFileName
            m_bRawData = bRawData
            m_iInstanceNo = iInstanceNo
        End Sub

    End Class
    Private Enum eMonitorType
        eFile = 0
        eSocket
    End Enum
    ''' <summary>
    ''' One registered source. Only the path fields are used for eFile entries, and only the IP,
    ''' port and socket fields for eSocket entries.
    ''' </summary>
    Private Class cMonitorInfo
        Public m_szPath As String = String.Empty
        Public m_eLogID As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.eDebug
        Public m_eType As eMonitorType
        Public m_szIP As String = String.Empty
        Public m_iPortNo As Integer = 0
        Public m_objSocket As cTCP = Nothing
        Public m_iInstanceNo As Integer
        Public Sub New(ByVal szPath As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal eType As eMonitorType, ByVal iInstanceNo As Integer)
            m_szPath = szPath
            m_eLogID = eLogID
            m_eType = eType
            m_iInstanceNo = iInstanceNo
        End Sub
    End Class
End Class
