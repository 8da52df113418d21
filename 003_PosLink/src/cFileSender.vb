' Watches one folder under an application path for files with the configured extensions, and reads
' each one's text on a background thread. The text goes to the OnProcessFile handler, which
' reports whether to delete the file and whether a connection error occurred. StartThread stores
' the settings, creates the folders and clears out older files, then starts at most one worker.
' StopThread clears the running flag and the thread reference, and the worker checks both through
' IsCurrentWorker to leave its loop. A file the handler neither accepts nor flags as a connection
' error is moved to the failed subfolder, optionally only once it is old enough. LastDate and
' Running feed OutPutReportLine.
Option Strict On
Option Explicit On

Public Class cFileSender

    ''' <summary>
    ''' Set True by StartThread and False by StopThread; the worker reads it between files and
    ''' during every wait.
    ''' </summary>
    Dim m_bRunning As Boolean
    ''' <summary>
    ''' Stays at the Date default (year 1) until a pass finds a file, which OutPutReportLine shows
    ''' as "None Sent".
    ''' </summary>
    Dim m_dtLastRunDate As Date
    Dim m_szAppPath As String
    Dim m_szSubFolder As String
    ''' <summary>
    ''' Extensions are stored without a leading dot because "*." is put in front of each one when
    ''' searching.
    ''' </summary>
    Dim m_arrExt As New ArrayList
    Dim m_eLogID As EposDatabase.cLog.eLogType
    ''' <summary>
    ''' Identity of the one live worker; IsCurrentWorker compares the running thread against this
    ''' reference.
    ''' </summary>
    Dim m_objThread As System.Threading.Thread = Nothing
    Dim m_szFailedPath As String = String.Empty
    ''' <summary>
    ''' Zero or less moves an unaccepted file at once; a positive value first waits until the file
    ''' is that many days old.
    ''' </summary>
    Dim m_iMoveAfterDays As Integer = 0
    ''' <summary>
    ''' Raised on the worker thread. The handler sets bResult True to have the file deleted, or
    ''' bConnectionError True to keep the file and stop the current extension's batch.
    ''' </summary>
    Event OnProcessFile(ByVal sender As Object, ByVal szData As String, ByVal szFileName As String, ByRef bResult As Boolean, ByRef bConnectionError As Boolean, ByVal szAppPath As String)

    Public Sub StartThread(ByVal szAppPath As String, ByVal szSubFolder As String, ByVal szExt As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal objThreadPriority As System.Threading.ThreadPriority, ByVal szFailedPath As String, ByVal iMoveAfterDays As Integer)
        '*** Added parameter szFailedPath As String ***

        m_szAppPath = szAppPath
        m_szSubFolder = szSubFolder
        ' This overload adds to a copy and then swaps it in, so extensions pile up across calls;
        ' calling with "xml" and then "txt" watches both. Swapping instead of adding in place
        ' keeps the worker's For Each from seeing its list change mid-loop.
        Dim arrExt As ArrayList = CType(m_arrExt.Clone, ArrayList)
        arrExt.Add(szExt)
        m_arrExt = arrExt
        m_eLogID = eLogID
        m_bRunning = True
        m_szFailedPath = szFailedPath
        m_iMoveAfterDays = iMoveAfterDays

        Dim szPath As String = m_szAppPath & m_szSubFolder
        EposDatabase.cUtilities.CreateFolder(szPath)

        ' A failed subfolder is only used when a name was given.
        If (m_szFailedPath.Length > 0) Then
            EposDatabase.cUtilities.CreateFolder(szPath & "\" & m_szFailedPath)
        End If

        For Each oExt As String In m_arrExt
            If (m_szFailedPath.Length > 0) Then
                EposDatabase.cUtilities.DeleteFilesFromFolder(szPath & "\" & m_szFailedPath, "*." & oExt, 31) '***relaxing time interval to 31 seconds (Service 10 seconds, Devices 20 Seconds)
            End If
            EposDatabase.cUtilities.DeleteFilesFromFolder(szPath, "*." & oExt, 31) '***relaxing time interval to 31 seconds (Service 10 seconds, Devices 20 Seconds)
        Next


        ' If a worker already exists, only the fields are updated. The running worker keeps the
        ' folder path it built at start, but it rereads the extensions, failed folder and day
        ' limit on every pass.
        If (Not m_objThread Is Nothing = True) Then Exit Sub

        m_objThread = New Threading.Thread(AddressOf SendFilesProc)
        m_objThread.Priority = objThreadPriority
        m_objThread.Name = "FileSender"
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "StartThread Start")
        Try
            m_objThread.Start()
        Catch ex As Exception
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "StartThread Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.Error)
        End Try
    End Sub

    '***Autofinacnce***
    Public Sub OutPutReportLine(ByRef oReportViewer As CustomControl.ReportView, ByVal eventName As String)
        Dim arrLine(1) As String
        ' The "not sending" row is only added while stopped, in red.
        If Not (Me.Running) Then
            arrLine(0) = EposDatabase.cUsrTxt.Txt("Send " & eventName & " Files:") & ":"
            arrLine(1) = "FALSE"
            oReportViewer.AddLine(arrLine, String.Empty, -1, FontStyle.Regular, Color.Red)
        End If
        arrLine(0) = EposDatabase.cUsrTxt.Txt("Last " & eventName & " Send") & ":"
        ' Any year before 2000 is treated as never set, which covers the default year 1.
        If (Me.LastDate.Year < 2000) Then
            arrLine(1) = "None Sent"
        Else
            ' The seconds are padded to two digits, so second 5 shows as "05" after the short
            ' time.
            arrLine(1) = EposDatabase.cUtilities.FormatDateString(Me.LastDate) & " " & Me.LastDate.ToShortTimeString & ":" & Me.LastDate.Second.ToString.PadLeft(2, "0"c)
        End If
        oReportViewer.AddLine(arrLine)
    End Sub
    '***Autofinacnce***
    Public Sub StartThread(ByVal szAppPath As String, ByVal szSubFolder As String, ByVal arrExt As ArrayList, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal objThreadPriority As System.Threading.ThreadPriority, ByVal szFailedPath As String, ByVal iMoveAfterDays As Integer)
        '*** Added parameter szFailedPath As String ***

        m_szAppPath = szAppPath
        m_szSubFolder = szSubFolder
        ' Unlike the single-extension overload, this one replaces the whole extension list with a
        ' copy of the caller's list.
        m_arrExt = CType(arrExt.Clone, ArrayList)
        m_eLogID = eLogID
        m_bRunning = True
        m_szFailedPath = szFailedPath
        m_iMoveAfterDays = iMoveAfterDays

        Dim szPath As String = m_szAppPath & m_szSubFolder
        EposDatabase.cUtilities.CreateFolder(szPath)

        If (m_szFailedPath.Length > 0) Then
            EposDatabase.cUtilities.CreateFolder(szPath & "\" & m_szFailedPath)
        End If

        For Each oExt As String In m_arrExt
            If (m_szFailedPath.Length > 0) Then
                EposDatabase.cUtilities.DeleteFilesFromFolder(szPath & "\" & m_szFailedPath, "*." & oExt, 31) '***relaxing time interval to 31 seconds (Service 10 seconds, Devices 20 Seconds)
            End If
            EposDatabase.cUtilities.DeleteFilesFromFolder(szPath, "*." & oExt, 31) '***relaxing time interval to 31 seconds (Service 10 seconds, Devices 20 Seconds)
        Next


        If (Not m_objThread Is Nothing = True) Then Exit Sub

        m_objThread = New Threading.Thread(AddressOf SendFilesProc)
        m_objThread.Priority = objThreadPriority
        m_objThread.Name = "FileSender"
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "StartThread Start")
        Try
            m_objThread.Start()
        Catch ex As Exception
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "StartThread Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Does not wait for the worker to end; the worker sees the change after its current file or
    ''' within about a second of its wait.
    ''' </summary>
    Public Sub StopThread()
        m_bRunning = False
        ' Clearing the reference lets a later StartThread create a new thread. The old one then
        ' fails IsCurrentWorker and ends, even though m_bRunning may be True again.
        m_objThread = Nothing
    End Sub

    Public ReadOnly Property LastDate() As Date
        Get
            Return m_dtLastRunDate
        End Get
    End Property


    Private Sub SendFilesProc()
        Dim arrFiles As ArrayList
        Dim szFilePath As String
        Dim oSr As System.IO.StreamReader
        Dim szData As String
        Dim szFileName As String
        Dim bDeleteFile As Boolean
        Dim bConnectionError As Boolean
        ' Built once, so the folder is fixed for the lifetime of this thread.
        Dim szPath As String = m_szAppPath & m_szSubFolder
        Do While (IsCurrentWorker())
            Try
                If (EposDatabase.cUtilities.DirectoryExists(szPath)) Then
                    For Each oExt As String In m_arrExt
                        arrFiles = EposDatabase.cUtilities.GetFiles(szPath, "*." & oExt)
                        If Not (arrFiles Is Nothing) Then
                            If (arrFiles.Count > 0) Then
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SendFilesProc = " & arrFiles.Count.ToString)
                                ' Records when a pass found files, not when a file was accepted.
                                m_dtLastRunDate = Date.Now
                                For Each oFile As String In arrFiles
                                    ' Checked for every file, so a stop or a replacement thread
                                    ' skips the rest of the batch.
                                    If (oFile IsNot Nothing) AndAlso (oFile.Length > 0) AndAlso IsCurrentWorker() Then
                                        bDeleteFile = False
                                        bConnectionError = False
                                        szFileName = System.IO.Path.GetFileName(oFile)
                                        oSr = EposDatabase.cUtilities.OpenFileStreamReader(oFile)
                                        If (oSr IsNot Nothing) Then
                                            szData = String.Empty
                                            Dim szline As String = ""
                                            ' ReadLine drops line breaks, so the lines are joined
                                            ' with nothing between them; "A" and "B" on two lines
                                            ' become "AB".
                                            Do While (szline IsNot Nothing)
                                                szline = oSr.ReadLine
                                                If (szline IsNot Nothing) Then
                                                    szData &= szline
                                                End If
                                            Loop
                                            EposDatabase.cUtilities.CloseStreamReader(oSr)
                                            If (szData IsNot Nothing) Then
                                                If (szData.Length > 0) Then
                                                    ' The full path is passed where the event's
                                                    ' parameter is named as a file name.
                                                    RaiseEvent OnProcessFile(Me, szData, oFile, bDeleteFile, bConnectionError, m_szAppPath)
                                                    ' The file is moved only when the handler neither
                                                    ' accepted it nor reported a connection error, and a
                                                    ' failed folder is set.
                                                    If (bConnectionError = False) AndAlso (bDeleteFile = False) AndAlso (m_szFailedPath.Length > 0) Then
                                                        Dim bMoveFile As Boolean = False
                                                        If (m_iMoveAfterDays > 0) Then
                                                            Dim dtFile As DateTime = EposDatabase.cUtilities.FileDate(oFile)
                                                            ' With 3 days and a file dated Monday 09:00, the
                                                            ' move happens on the first pass after Thursday
                                                            ' 09:00. Until then the file stays and is offered
                                                            ' again on every pass.
                                                            If (Date.Now > dtFile.AddDays(m_iMoveAfterDays)) Then
                                                                bMoveFile = True
                                                                'If all are moved nothing ever gets sent.
                                                            End If
                                                        Else
                                                            bMoveFile = True
                                                        End If
                                                        If (bMoveFile) Then
                                                            EposDatabase.cUtilities.MoveFileEx(oFile, szPath & "\" & m_szFailedPath & "\" & szFileName)
                                                        End If
                                                    End If
                                                Else
                                                    ' An empty file is deleted without raising the
                                                    ' event.
                                                    bDeleteFile = True
                                                End If
                                            Else
                                                bDeleteFile = True
                                            End If
                                        Else
                                            ' A file whose reader could not be opened is deleted
                                            ' without raising the event.
                                            bDeleteFile = True
                                        End If
                                        If (bDeleteFile) Then
                                            EposDatabase.cUtilities.DeleteFile(oFile)
                                        Else
                                            ' Waits one second after each file that was kept or
                                            ' moved.
                                            Threading.Thread.Sleep(1000)
                                        End If
                                        ' Only leaves the file loop, so the next extension is
                                        ' still searched in this pass.
                                        If (bConnectionError) OrElse (m_bRunning = False) Then Exit For
                                    End If
                                Next
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Out SendFilesProc")
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                ' An exception ends the current pass only; the loop waits and then tries again.
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "SendFilesPric Exception: " & ex.Message, EposDatabase.cLog.SeverityLevel.Error)
            End Try
            ' 30 seconds between passes, cut short if this thread stops being the current worker.
            Me.WaitSeconds(30)
        Loop
    End Sub

    Public ReadOnly Property Running() As Boolean
        Get
            Return m_bRunning
        End Get

    End Property

    ''' <summary>
    ''' Sleeps in one-second steps so a stop is seen within about a second.
    ''' </summary>
    Private Sub WaitSeconds(ByVal iSeconds As Integer)
        For i As Integer = 1 To iSeconds
            If Not IsCurrentWorker() Then Exit For
            System.Threading.Thread.Sleep(1000)
        Next
    End Sub

    Private Function IsCurrentWorker() As Boolean
        ' Both checks are needed: after StopThread and then StartThread, m_bRunning is True again,
        ' but a thread that is no longer m_objThread must still exit.
        Return m_bRunning AndAlso (System.Threading.Thread.CurrentThread Is m_objThread)
    End Function

End Class
