''' <summary>
''' Detects a disk model and applies a patch that an update server describes for it. GetHDDModel
''' runs "wmic diskdrive get model" and reports whether any output line contains the detect string,
''' ignoring case. DoWork does not call it, so the caller decides whether to patch. DoWork downloads
''' a manifest named from the detect string into the app folder and reads FILE and RUN lines from
''' it. It downloads the listed files, checks that every one exists, then runs each RUN command in
''' order and logs its output. RunPatch runs DoWork either inline or on a lowest-priority background
''' thread.
''' </summary>
Public Class cInstallHDDPatch
    ''' <summary>
    ''' Holds one manifest entry: FILE lines fill m_szFile and m_bDownLoad, and RUN lines fill
    ''' m_szFile with the program and m_szParam with its arguments.
    ''' </summary>
    Private Class cGotFile
        Public m_szFile As String = String.Empty
        Public m_bDownLoad As Boolean
        Public m_szParam As String = String.Empty

        Public Sub New()

        End Sub

    End Class
    Private m_szAppPath As String = String.Empty
    ''' <summary>
    ''' Used both as the case-insensitive substring sought in the disk model output and as part of
    ''' the manifest file name.
    ''' </summary>
    Private m_szDetect As String = String.Empty

    ''' <summary>
    ''' An empty or Nothing detect string returns False without running wmic. For example, detect
    ''' "abc" matches the output line "ABC123 SSD".
    ''' </summary>
    Public Function GetHDDModel() As Boolean
        Dim bDetectHDD As Boolean = False
        If m_szDetect IsNot Nothing AndAlso m_szDetect.Length > 0 Then
            Dim szCommandParameters As String = "diskdrive get model"
            Dim LogItems As New ArrayList
            If EposDatabase.cUtilities.RunDOSCommand("wmic.exe", szCommandParameters, LogItems, True) Then
                If LogItems.Count > 0 Then
                    For Each K As Object In LogItems
                        Dim Line As String = CStr(K)
                        ' The loop does not exit on the first match, so every matching line is
                        ' logged.
                        If Line IsNot Nothing AndAlso Line.ToUpper.IndexOf(m_szDetect.ToUpper) > -1 Then
                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "HDD Model Match: " & Line)
                            bDetectHDD = True
                        End If
                    Next
                End If
            End If
        End If
        Return bDetectHDD
    End Function

    Private Sub DoWork()
        Dim WebRequest As New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
        Dim Result As EposWebComms.cWebRequest.cWebRequestResult
        ' For example, a detect string of "X1" requests "HDD_X1.txt", which is saved into
        ' m_szAppPath.
        Dim szFile As String = "HDD_" & m_szDetect & ".txt"
        Dim ListFiles As New ArrayList
        Dim ListBatch As New ArrayList
        WebRequest.TimeOutSeconds = 20
        Result = WebRequest.GetFile("https://updates.example/poslink/Win32/", szFile, m_szAppPath, Nothing, String.Empty)
        If Result.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Got File: " & szFile)
            If EposDatabase.cUtilities.FileExists(m_szAppPath & szFile) Then
                Dim ResultSR As IO.StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(m_szAppPath & szFile)
                If ResultSR IsNot Nothing Then
                    Dim sLine As String = String.Empty
                    While sLine IsNot Nothing
                        sLine = ResultSR.ReadLine
                        If sLine IsNot Nothing AndAlso sLine.Length > 0 Then
                            ' A line such as "FILE,patch.exe,1" splits into three fields. Lines
                            ' with fewer than three fields, or with any command other than FILE or
                            ' RUN, are skipped, and fields after the third are ignored.
                            Dim Params As String() = sLine.Split(","c)
                            Dim szCMD As String = Params(0)
                            If szCMD IsNot Nothing AndAlso szCMD.Length > 0 Then
                                Select Case szCMD.ToUpper
                                    Case "FILE"
                                        If Params.Length >= 3 Then
                                            Dim GotFile As New cGotFile
                                            GotFile.m_szFile = EposDatabase.cUtilities.StringtoString(Params(1))
                                            GotFile.m_bDownLoad = EposDatabase.cUtilities.StringToBool(Params(2))
                                            ListFiles.Add(GotFile)
                                        End If
                                    Case "RUN"
                                        If Params.Length >= 3 Then
                                            Dim GotFile As New cGotFile
                                            GotFile.m_szFile = EposDatabase.cUtilities.StringtoString(Params(1))
                                            GotFile.m_szParam = EposDatabase.cUtilities.StringtoString(Params(2))
                                            ListBatch.Add(GotFile)
                                        End If
                                    Case Else
                                End Select
                            End If
                        End If
                    End While
                End If
                ' Called whether or not the reader opened. If it did not open, both lists are
                ' empty, so the checks below pass and no commands run.
                EposDatabase.cUtilities.CloseStreamReader(ResultSR)
                For Each GotFile As cGotFile In ListFiles
                    Dim szFullFileName As String = m_szAppPath & GotFile.m_szFile
                    Dim bStart As Boolean = False
                    ' A true flag forces a fresh download that overwrites the local copy. A false
                    ' flag downloads only when the file is not already in the app folder.
                    If GotFile.m_bDownLoad Then
                        bStart = True
                    Else
                        If Not EposDatabase.cUtilities.FileExists(szFullFileName) Then
                            bStart = True
                        End If
                    End If
                    If bStart Then
                        WebRequest.TimeOutSeconds = 20
                        Result = WebRequest.GetFile("https://updates.example/poslink/Win32/", GotFile.m_szFile, m_szAppPath, Nothing, String.Empty)
                        If Result.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Got File: " & szFullFileName)
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Failed To Get File: " & szFullFileName & " " & Result.m_szError)
                            ' The first failed download stops the remaining downloads. The
                            ' existence check below then reports every file that is still missing.
                            Exit For
                        End If
                    End If
                Next

                ' Each FILE entry is checked, including entries skipped above because the file
                ' already existed, so an older local copy counts as present.
                Dim bOK As Boolean = True
                For Each GotFile As cGotFile In ListFiles
                    Dim szFullFileName As String = m_szAppPath & GotFile.m_szFile
                    If Not EposDatabase.cUtilities.FileExists(szFullFileName) Then
                        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "File Does Not Exist: " & szFullFileName)
                        bOK = False
                    End If
                Next
                ' RUN commands execute only when all FILE entries exist. They run in manifest
                ' order, and a failing command is logged without stopping the later ones.
                If bOk Then
                    For Each GotFile As cGotFile In ListBatch
                        Dim ListPatchReply As New ArrayList()
                        ' The program name is passed as written in the manifest and is not joined
                        ' to m_szAppPath. The output lines are collected into ListPatchReply for
                        ' logging.
                        If EposDatabase.cUtilities.RunDOSCommand(GotFile.m_szFile, GotFile.m_szParam, ListPatchReply, True) Then
                            If ListPatchReply IsNot Nothing Then
                                If ListPatchReply.Count > 0 Then
                                    For Each K As Object In ListPatchReply
                                        Dim Line As String = CStr(K)
                                        If Line IsNot Nothing Then
                                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Reply From Batch: " & Line)
                                        End If
                                    Next
                                Else
                                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "No Reply From Command")
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "No Reply From Command")
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "The Command Failed To Run: " & GotFile.m_szFile & " Param: " & GotFile.m_szParam)
                        End If
                    Next
                Else
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "The Files Dont Exist In " & m_szAppPath)
                    Return
                End If
            Else
                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Cant Find File: " & szFile)
                Return
            End If
        Else
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.DebugLog, "Failed To Get File: " & szFile & " " & Result.m_szError)
        End If
    End Sub

    ''' <summary>
    ''' With bOnThread set, the call returns at once. Nothing here signals when the patch finishes
    ''' or whether it succeeded, and the outcome appears only in the debug log.
    ''' </summary>
    Public Sub RunPatch(bOnThread As Boolean)
        If bOnThread Then
            Dim UpgradeSthread As New System.Threading.Thread(AddressOf DoWork)
            UpgradeSthread.Priority = Threading.ThreadPriority.Lowest
            UpgradeSthread.Start()
        Else
            DoWork()
        End If
    End Sub

    Public Sub New(szAppPath As String, szDetect As String)
        m_szAppPath = szAppPath
        m_szDetect = szDetect
        ' DoWork builds paths by plain concatenation, so "C:\App" becomes "C:\App\" and joins to
        ' file names as "C:\App\patch.exe".
        If Not m_szAppPath.EndsWith("\") Then
            m_szAppPath += "\"
        End If
    End Sub
End Class
