' Pulls remote work from a file-import web service and keeps local data in step for the POS
' engine. GetPosCommands reads command files from the PosCommands folder, oldest first. It acts on
' each file's numeric command code, reports a status string for each command back to the service,
' and then deletes the file. GetClerkMessages downloads clerk message files by one of two request
' paths, stores them in the ClerkMessages folder, and pushes them to the other online terminals in
' the terminal cache. CurrencyUpdateThreadProc loops while m_bRunning is set, refreshing exchange
' rates for other-currency medias. Through InitJournalCurrency, which marshals onto the journal's
' thread, it updates the journal's currency display.
Imports SoapApis
Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cProgramItems
Imports EposDatabase.clsMathsFunc
Imports EposDatabase.cClerkMessage
Imports EposComms
Imports System.IO
Imports System.Threading

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Reports whether an hourly timer has come due; dtNextTime is the next due time and is not
    ''' changed here. It is due once the current time reaches dtNextTime. It is also due when
    ''' dtNextTime lies more than iHours ahead, so a due time pushed too far forward counts as
    ''' expired. Example: with iHours = 24, a dtNextTime 30 hours away returns True and one 20 hours
    ''' away returns False.
    ''' </summary>
    Public Shared Function TimerHoursNowDue(ByRef dtNextTime As Date, ByVal iHours As Integer) As Boolean
        Dim bReturn As Boolean
        Dim dtNow As Date

        dtNow = Date.Now
        ' Time left until the due time; it is negative once dtNextTime has passed.
        Dim timespan As TimeSpan = dtNextTime - dtNow

        If dtNow >= dtNextTime Then
            bReturn = True
        ElseIf timespan.TotalSeconds < 0 Then
            bReturn = True
        ElseIf timespan.TotalHours > iHours Then
            bReturn = True
        Else
            bReturn = False
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Carries out the pending remote POS commands found as text files and returns the count of the
    ''' list from GetPOSComands, not the number of files handled. objKeyEventArgs is only passed on
    ''' to BackUpProgram for the e-mail command.
    ''' </summary>
    Private Function GetPosCommands(ByRef objKeyEventArgs As PosLinkKeyEventArgs) As Integer
        Dim objRequest As cEPOSFileImportRequests
        Dim szRequestPath As String
        Dim xMlPosCmds As ArrayList
        Dim szText As String
        Dim objReader As StreamReader
        Dim szTemp As String
        Dim aryFileList As ArrayList
        Dim szPosCmdName As String
        Dim szOut As String
        Dim szFileName As String
        Dim ex As Exception
        Dim aryTemp() As String
        Dim eCmd As EngineEnums.eStockNetPosCommands
        Dim programOptions As EposDatabase.cProgramItems.enumProgramOptions
        Dim aryAllProgs As ArrayList
        Dim aryProg As ArrayList
        Dim iP As Integer
        Dim iP2 As Integer
        Dim frmSend As frmSendToStockNet
        Dim arySales As ArrayList
        Dim [iS] As Integer
        Dim iD As Integer
        Dim iM As Integer
        Dim iY As Integer
        Dim aryItems() As String
        Dim dtTemp As Date
        Dim ex1 As Exception
        Dim ex2 As Exception
        Dim ex3 As Exception
        Dim ex4 As Exception
        Dim frmSend2 As frmSelectSalesHistory
        Dim aryJournal As ArrayList
        Dim iJ As Integer
        Dim iD2 As Integer
        Dim iM2 As Integer
        Dim iY2 As Integer
        Dim aryItems2() As String
        Dim dtTemp2 As Date
        Dim ex1a As Exception
        Dim ex2a As Exception
        Dim ex3a As Exception
        Dim ex4a As Exception
        Dim frmSend3 As frmSelectSalesHistory
        Dim arySql As ArrayList
        Dim szSql As String
        Dim sent As cRecordset = Nothing
        Dim lErrors As Long

        ' Without an application path neither the request object nor the command folder can be
        ' built, so nothing is processed and zero is returned.
        If gblOptions.szAppPath Is Nothing Then Return 0

        objRequest = New cEPOSFileImportRequests(GetOption.CompanyCode, GetOption.LocationCode, GetOption.WebServiceUserName, GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)

        szRequestPath = gblOptions.szAppPath & "PosCommands\"
        ' The returned list is used only for the function's result; the commands actually carried
        ' out are the .txt files found in the folder next.
        xMlPosCmds = objRequest.GetPOSComands(szRequestPath)

        ' Sorting by date ascending makes older command files run before newer ones.
        aryFileList = cUtilities.GetFiles(szRequestPath, "*.txt", clsCompareFileInfo.eSortOrder.DateAsc)

        szPosCmdName = String.Empty
        If aryFileList IsNot Nothing Then
            'OK, there are some messages....
            For Each szFileName In aryFileList
                ' The file name without its extension identifies the command when its status is
                ' reported through UpdatePosCmdStatus.
                szPosCmdName = Path.GetFileNameWithoutExtension(szFileName)
                szOut = String.Empty
                objReader = cUtilities.OpenFileStreamReader(szFileName)
                If objReader IsNot Nothing Then
                    Try
                        szText = objReader.ReadToEnd
                    Catch ex
                        szText = String.Empty
                    End Try

                    If szText IsNot Nothing Then
                        If szText.Length > 0 Then
                            ' Fields are separated by character 31. Field 0 is the command code,
                            ' and the remaining fields are that command's arguments.
                            aryTemp = szText.Split(Chr(31))
                            eCmd = EngineEnums.eStockNetPosCommands.eNone
                            Try
                                ' A code that cannot be converted leaves eNone, which falls to
                                ' Case Else and reports that the operation is not supported.
                                eCmd = CType(aryTemp(0), EngineEnums.eStockNetPosCommands)
                            Catch ex
                                eCmd = EngineEnums.eStockNetPosCommands.eNone
                            End Try

                            Select Case eCmd
                                ' Each argument is a numeric program option. Options that fail to
                                ' convert become zero (Nothing for an enum) and are skipped, and
                                ' the info rows for all remaining options are gathered into one
                                ' list and sent in a single pass.
                                Case EngineEnums.eStockNetPosCommands.eSendBackProg
                                    aryAllProgs = New ArrayList
                                    'get the available programs...
                                    For iP = 1 To aryTemp.Length - 1
                                        Try
                                            programOptions = CInt(aryTemp(iP))
                                        Catch ex
                                            programOptions = Nothing
                                        End Try
                                        If programOptions <> Nothing Then
                                            aryProg = GetProgramInfo(programOptions)
                                            For iP2 = 0 To aryProg.Count - 1
                                                aryAllProgs.Add(aryProg(iP2))
                                            Next
                                        End If
                                    Next

                                    If aryAllProgs.Count > 0 Then
                                        'now send those that we have back to stocknet
                                        frmSend = New frmSendToStockNet(-1, False, aryAllProgs, frmSendToStockNet.eNumMode.eSend)
                                        Call frmSend.Start(False)
                                        ' The status text carries the form's error count, for
                                        ' example "Programs Sent 0 Error(s)".
                                        szOut = "Programs Sent " & frmSend.ErrorCount & " Error(s)"
                                        frmSend.Dispose()
                                        frmSend = Nothing
                                    Else
                                        szOut = "No Programs To Send"
                                    End If
                                ' Each argument is a "day,month,year" date such as "5,6,2023".
                                ' Parts that fail to convert become zero, and a date is dropped
                                ' before MakeDate is tried unless its year is above 2000 and its
                                ' day and month are positive.
                                Case EngineEnums.eStockNetPosCommands.eResendJournalData
                                    'get the dates we have to send...
                                    arySales = New ArrayList
                                    For [iS] = 1 To aryTemp.Length - 1
                                        aryItems = aryTemp([iS]).Split(",")
                                        Try
                                            iD = CInt(aryItems(0))
                                        Catch ex1
                                            iD = 0
                                        End Try
                                        Try
                                            iM = CInt(aryItems(1))
                                        Catch ex2
                                            iM = 0
                                        End Try
                                        Try
                                            iY = CInt(aryItems(2))
                                        Catch ex3
                                            iY = 0
                                        End Try
                                        If iY > 2000 AndAlso iM > 0 AndAlso iD > 0 Then
                                            Try
                                                dtTemp = cUtilities.MakeDate(iD, iM, iY)
                                                ' A date already in the list is not added again. Any
                                                ' exception thrown while building the date just
                                                ' skips that entry.
                                                If dtTemp.Year > 1900 AndAlso Not arySales.Contains(dtTemp) Then arySales.Add(dtTemp)
                                            Catch ex4
                                                'bad date!
                                            End Try
                                        End If
                                    Next

                                    If arySales.Count > 0 Then
                                        ' The dates collected in this case are sent with the
                                        ' eJournal sales type; the eResendSalesData case below
                                        ' uses eSales.
                                        frmSend2 = New frmSelectSalesHistory(False, CompressionEnabled, frmSelectSalesHistory.eNumSalesType.eJournal, True)
                                        frmSend2.Start(arySales)
                                        szOut = "Sales Data Sent " & frmSend2.ErrorCount & " Error(s)"
                                        frmSend2.Dispose()
                                        frmSend2 = Nothing
                                    Else
                                        szOut = "No Dates To Send"
                                    End If
                                ' Parses and filters dates exactly as the case above, with its own
                                ' variables, but the dates are sent with the eSales type.
                                Case EngineEnums.eStockNetPosCommands.eResendSalesData
                                    'get the dates we have to send...
                                    aryJournal = New ArrayList
                                    For iJ = 1 To aryTemp.Length - 1
                                        aryItems2 = aryTemp(iJ).Split(",")
                                        Try
                                            iD2 = CInt(aryItems2(0))
                                        Catch ex1a
                                            iD2 = 0
                                        End Try
                                        Try
                                            iM2 = CInt(aryItems2(1))
                                        Catch ex2a
                                            iM2 = 0
                                        End Try
                                        Try
                                            iY2 = CInt(aryItems2(2))
                                        Catch ex3a
                                            iY2 = 0
                                        End Try
                                        If iY2 > 2000 AndAlso iM2 > 0 AndAlso iD2 > 0 Then
                                            Try
                                                dtTemp2 = cUtilities.MakeDate(iD2, iM2, iY2)
                                                If dtTemp2.Year > 1900 AndAlso Not aryJournal.Contains(dtTemp2) Then aryJournal.Add(dtTemp2)
                                            Catch ex4a
                                                'bad date!
                                            End Try
                                        End If
                                    Next

                                    If aryJournal.Count > 0 Then
                                        frmSend3 = New frmSelectSalesHistory(False, CompressionEnabled, frmSelectSalesHistory.eNumSalesType.eSales, True)
                                        frmSend3.Start(aryJournal)
                                        szOut = "Sales Data Sent " & frmSend3.ErrorCount & " Error(s)"
                                        frmSend3.Dispose()
                                        frmSend3 = Nothing
                                    Else
                                        szOut = "No Dates To Send"
                                    End If
                                ' Field 1 is passed to BackUpProgram as its third argument with CR
                                ' and LF removed, so a line break in the file does not become part
                                ' of the value; a missing field gives an empty string. The status
                                ' text is the szText that BackUpProgram returns.
                                Case EngineEnums.eStockNetPosCommands.eSendProgramViaEmail
                                    szTemp = String.Empty
                                    Try
                                        szTemp = aryTemp(1)
                                    Catch ex
                                        szTemp = String.Empty
                                    End Try
                                    If szTemp Is Nothing Then szTemp = String.Empty
                                    szTemp = szTemp.Replace(Chr(10), String.Empty)
                                    szTemp = szTemp.Replace(Chr(13), String.Empty)
                                    szOut = Me.BackUpProgram(True, String.Empty, szTemp, objKeyEventArgs).szText
                                ' Each non-empty field after the code is one SQL statement, run in
                                ' file order through one cRecordset. A failing statement is
                                ' counted and the rest still run, so three statements with one
                                ' failure report "SQL Executed 1 Error(s)".
                                Case EngineEnums.eStockNetPosCommands.eExecSql
                                    'execute the SQL...
                                    arySql = New ArrayList
                                    For iM = 1 To aryTemp.Length - 1
                                        szSql = aryTemp(iM)
                                        If szSql IsNot Nothing AndAlso szSql.Length > 0 Then arySql.Add(szSql)
                                    Next

                                    sent = New cRecordset
                                    lErrors = 0
                                    If arySql.Count > 0 Then
                                        For Each szSql In arySql
                                            If Not sent.Execute(szSql, True) Then
                                                lErrors += 1
                                            End If
                                        Next
                                        szOut = "SQL Executed " & lErrors & " Error(s)"
                                    Else
                                        szOut = "No SQL To Execute"
                                    End If
                                Case Else
                                    szOut = "Pos Does Not Support This Operation"
                            End Select

                            ' An empty status, which only the e-mail case can produce, is not
                            ' reported.
                            If szOut.Length > 0 Then
                                If objRequest IsNot Nothing Then objRequest.UpdatePosCmdStatus(szPosCmdName, szOut)
                            End If
                        End If
                    End If
                End If
                ' The reader is closed and the command file deleted whatever happened above,
                ' including for unreadable, empty or unsupported files, so each file is acted on
                ' at most once.
                cUtilities.CloseStreamReader(objReader)
                cUtilities.DeleteFile(szFileName)
            Next
        End If

        If objRequest IsNot Nothing Then
            objRequest.Dispose()
            objRequest = Nothing
        End If

        If xMlPosCmds IsNot Nothing Then
            Return xMlPosCmds.Count
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Downloads new clerk messages, hands each to cClerkMessage.AddClerkMsg for its clerk, and
    ''' forwards them to other terminals. It returns the number of messages accepted. Nothing is
    ''' fetched unless the ClerkMessages folder already exists.
    ''' </summary>
    Private Function GetClerkMessages() As Integer
        Dim request As cEPOSFileImportRequests
        Dim files As cEPOSFileImportRequests.FilesResult = Nothing
        Dim szFolder As String
        Dim szFileName As String
        Dim msg As cClerkMsgRec
        Dim aryReturn As ArrayList
        Dim lClerkID As Long
        Dim aryDetails() As String
        Dim szClerkMsgFile As String
        Dim clerkFile As cEPOSFileImportRequests.ClerkMsgFileRec
        Dim szTempFileName As String
        Dim bSkip As Boolean
        Dim fsWrite As FileStream = Nothing
        Dim ex As Exception
        Dim ecr As cECRRec
        Dim iRec As cIRCFile
        Dim tcpClient As cTCPClient2
        Dim htReturn As Hashtable
        Dim htCache As Hashtable
        Dim de As DictionaryEntry
        Dim newMsg As cClerkMsgRec
        Dim res2 As cEPOSFileImportRequests.GetFileResult
        Dim fsWrite2 As FileStream = Nothing
        Dim ex2 As Exception
        Dim eCM As cClerkMessage

        If gblOptions.szAppPath Is Nothing Then Return 0
        request = New cEPOSFileImportRequests(GetOption.CompanyCode, GetOption.LocationCode, GetOption.WebServiceUserName, GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)

        szFolder = gblOptions.szAppPath & "ClerkMessages"
        aryReturn = New ArrayList

        msg = Nothing

        If Directory.Exists(szFolder) Then
            'already have any??
            htReturn = New Hashtable
            ' The newer API lists the files and then fetches each by name, confirming every
            ' handled file with GetClerkMessageFileComplete. Otherwise a logon session lists and
            ' fetches the files.
            If gblOptions.bUseNetCoreApi Then
                'Get a list of files, then ask for each file
                Dim result = request.GetClerkMessages()
                If Not result.IsError AndAlso result.Files IsNot Nothing AndAlso result.Files.Count > 0 Then
                    For Each clerkFile In result.Files
                        bSkip = False
                        msg = Nothing
                        ' A name that would resolve outside the ClerkMessages folder, such as
                        ' "..\x.txt", is skipped before anything is written.
                        If Not IsFileInFolder(szFolder, clerkFile.FileName) Then
                            bSkip = True
                        ElseIf Not htReturn.ContainsKey(clerkFile.FileName) Then
                            Dim fileResult = request.GetClerkMessageFile(clerkFile.FileName)
                            If fileResult IsNot Nothing AndAlso Not fileResult.IsError Then
                                If fileResult.Data.Length > 0 Then
                                    fsWrite = Nothing
                                    ' Data goes to a ".{d}" temporary file and is then moved to
                                    ' the real name, so the final name appears only after a
                                    ' complete write. A failed write or move sets bSkip and the
                                    ' file is not confirmed.
                                    szTempFileName = szFolder & "\" & Path.GetFileNameWithoutExtension(clerkFile.FileName) & ".{d}"

                                    fsWrite = cUtilities.CreateFileStream(szTempFileName)
                                    If fsWrite IsNot Nothing Then
                                        Try
                                            fsWrite.Write(fileResult.Data, 0, fileResult.Data.Length)
                                        Catch ex
                                            bSkip = True
                                        End Try

                                        cUtilities.CloseFileStream(fsWrite)

                                        If Not bSkip Then
                                            If cUtilities.MoveFileEx(szTempFileName, szFolder & "\" & clerkFile.FileName) = False Then bSkip = True

                                            If Not bSkip Then
                                                msg = New cClerkMsgRec
                                                msg.LoadFile(szFolder & "\" & clerkFile.FileName)
                                                msg.m_lClerkNo = clerkFile.ClerkID
                                                ' Completion is confirmed only once the file is on
                                                ' disk and loaded, and the record is then cached for
                                                ' repeated entries.
                                                request.GetClerkMessageFileComplete(clerkFile.FileName)
                                                htReturn.Add(clerkFile.FileName, msg)
                                            End If
                                        End If
                                    End If
                                Else
                                    'nothing in it!! - so confirm so it is deleted
                                    request.GetClerkMessageFileComplete(clerkFile.FileName)
                                End If
                            End If
                        Else
                            'we have already got this one
                            msg = DirectCast(htReturn(clerkFile.FileName), cClerkMsgRec)
                            bSkip = False
                        End If

                        ' The cached record is shared between clerks, and its m_lClerkNo is
                        ' overwritten for each entry. A copy is therefore stored in aryReturn, so
                        ' earlier entries keep their own clerk number.
                        If Not bSkip Then
                            If msg IsNot Nothing Then
                                msg.m_lClerkNo = clerkFile.ClerkID
                                eCM = New cClerkMessage
                                eCM.AddClerkMsg(msg.m_lClerkNo, msg, True)
                                newMsg = New cClerkMsgRec
                                newMsg.CopyFromRec(msg)
                                aryReturn.Add(newMsg)
                            End If
                        End If
                    Next
                End If
            Else
                ' The legacy session is opened with the licence number only when licence info
                ' exists; otherwise files stays Nothing and nothing is fetched.
                If gblOptions.objLicenceInfo IsNot Nothing Then
                    files = request.LogonSession(CInt(gblOptions.objLicenceInfo.m_lLicenceNo), SoapApis.FileImport.eLoginJobCodes.ClerkMessages, "ClerkMessages")
                End If
                If files IsNot Nothing Then
                    If Not files.IsError AndAlso files.Files IsNot Nothing Then
                        For Each fileRec As cEPOSFileImportRequests.FileRec In files.Files
                            szClerkMsgFile = fileRec.FileName

                            ' Listed names have the form "clerkID~name", and only names that split
                            ' into exactly two parts are handled. For example, "12~Welcome" gives
                            ' clerk 12 and the local file Welcome.Txt.
                            aryDetails = fileRec.FileName.Split("~")
                            If aryDetails.Length = 2 Then
                                lClerkID = CLng(aryDetails(0))
                                szFileName = aryDetails(1)

                                bSkip = False
                                msg = Nothing
                                If Not IsFileInFolder(szFolder, szFileName & ".Txt") Then
                                    bSkip = True
                                ElseIf Not htReturn.ContainsKey(szFileName) Then
                                    'get the file and write it to disk..
                                    res2 = request.GetFile(szFileName, "ClerkMessages")
                                    If res2 IsNot Nothing AndAlso Not res2.IsError AndAlso res2.Data IsNot Nothing Then
                                        If res2.Data.Length > 0 Then
                                            fsWrite2 = Nothing
                                            szTempFileName = szFolder & "\" & Path.GetFileNameWithoutExtension(szFileName) & ".{d}"

                                            fsWrite2 = cUtilities.CreateFileStream(szTempFileName)
                                            If fsWrite2 IsNot Nothing Then
                                                Try
                                                    fsWrite2.Write(res2.Data, 0, res2.Data.Length)
                                                Catch ex2
                                                    bSkip = True
                                                End Try

                                                cUtilities.CloseFileStream(fsWrite2)

                                                If Not bSkip Then If cUtilities.MoveFileEx(szTempFileName, szFolder & "\" & szFileName & ".Txt") = False Then bSkip = True

                                                If Not bSkip Then
                                                    msg = New cClerkMsgRec
                                                    msg.LoadFile(szFolder & "\" & szFileName & ".Txt")
                                                    ' The server copy is deleted only after the local
                                                    ' file has been written, moved and loaded.
                                                    request.DeleteFile(szFileName, "ClerkMessages")
                                                    htReturn.Add(szFileName, msg)
                                                End If
                                            End If
                                        Else
                                            'nothing in it!! - so confirm so it is deleted
                                            request.DeleteFile(szClerkMsgFile, "ClerkMessages")
                                        End If
                                    End If
                                Else
                                    msg = DirectCast(htReturn(szFileName), cClerkMsgRec)
                                    bSkip = False
                                End If

                                If Not bSkip Then
                                    If msg IsNot Nothing Then
                                        msg.m_lClerkNo = lClerkID
                                        eCM = New cClerkMessage
                                        eCM.AddClerkMsg(lClerkID, msg, True)
                                        newMsg = New cClerkMsgRec
                                        newMsg.CopyFromRec(msg)
                                        aryReturn.Add(newMsg)
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' The session is closed once every listed file has been handled.
                    request.LogoffSession()
                End If
            End If

        End If

        request.Dispose()
        request = Nothing

        ' Forwarding runs only when at least one message was accepted. Each online terminal in the
        ' cache, other than this one by ECR number or IP, gets one connection that carries all
        ' accepted messages before disconnecting. A terminal that fails to connect is passed over.
        If aryReturn.Count > 0 Then
            'now need to send those msgs to any pos terminals that we know about...
            tcpClient = New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
            iRec = New cIRCFile
            htCache = iRec.GetCache(True)
            If htCache IsNot Nothing Then
                For Each de In htCache
                    ecr = CType(de.Value, cECRRec)
                    If ecr IsNot Nothing Then
                        If ecr.OnLine AndAlso Not ecr.EcrNoOrIPSame(gblOptions.cThisECR) Then
                            'so there is an online pos terminals..
                            'lets see if we can send it to it....
                            If tcpClient.Connect(ecr, 16000) Then
                                For Each msg In aryReturn
                                    ' The path is built from each record's m_szFileName plus
                                    ' ".txt". The clerk number, read flag and from-StockNet flag
                                    ' are sent along with the file.
                                    tcpClient.SendClerkMessageFile(szFolder & "\" & msg.m_szFileName & ".txt", Nothing, "ClerkMessages", False, msg.m_lClerkNo, msg.m_bHasRead, msg.m_bFromStockNet)
                                Next
                                tcpClient.Disconnect()
                            End If
                        End If
                    End If
                Next
            End If
            iRec.Close()
            iRec = Nothing
        End If

        ' The count includes one entry for each clerk a file was listed for, so a single file sent
        ' to three clerks counts as three.
        Return aryReturn.Count
    End Function


    ''' <summary>
    ''' Returns True only when szName, combined with szFolder, resolves to a path inside that
    ''' folder. Example: folder "C:\App\ClerkMessages" with name "..\x.txt" resolves to
    ''' "C:\App\x.txt", which lacks the base prefix, so the result is False.
    ''' </summary>
    Private Shared Function IsFileInFolder(ByVal szFolder As String, ByVal szName As String) As Boolean
        Dim szBase As String
        Dim szFull As String

        If String.IsNullOrEmpty(szName) Then Return False
        Try
            ' The base gets exactly one trailing separator, so a sibling such as
            ' "C:\App\ClerkMessages2\a.txt" does not match the prefix. A name that resolves to the
            ' folder itself, such as ".", is also rejected.
            szBase = Path.GetFullPath(szFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            ' When szName is rooted, Path.Combine returns it unchanged, so an absolute name
            ' elsewhere also fails the prefix test.
            szFull = Path.GetFullPath(Path.Combine(szFolder, szName))
        Catch
            ' Names with invalid path characters make GetFullPath throw, and such names are
            ' treated as outside the folder.
            Return False
        End Try

        ' The comparison ignores case, matching how Windows treats file paths.
        Return szFull.StartsWith(szBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Both description properties return an empty string instead of Nothing when the backing field
    ''' is unset.
    ''' </summary>
    Private ReadOnly Property CompanyDescription() As String
        Get
            If m_szCompanyDescription Is Nothing Then
                Return String.Empty
            Else
                Return m_szCompanyDescription
            End If
        End Get
    End Property

    Private ReadOnly Property LocationDescription() As String
        Get
            If m_szLocationDescription Is Nothing Then
                Return String.Empty
            Else
                Return m_szLocationDescription
            End If
        End Get
    End Property

#Region "Currency"

    ''' <summary>
    ''' Runs on its own thread, checking about every two seconds whether a currency update is due.
    ''' It keeps rates current for every other-currency media.
    ''' </summary>
    Private Sub CurrencyUpdateThreadProc()
        Dim iInterval As Integer
        Dim iCounter As Integer

        ' The first check comes 10 seconds after start, and later checks come 30 minutes apart.
        m_dtNextCurrencyUpdateDue = Date.Now.AddSeconds(10)
        iInterval = 30

        Do While m_bRunning
            If gblOptions.cThisECR IsNot Nothing Then
                If TimerMinutesNowDue(m_dtNextCurrencyUpdateDue, iInterval) Then
                    Dim bCouldntGetNewRate As Boolean = False

                    'is currency in use??
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseCurrencyFeed) Then
                        ' In program mode no rates are fetched, and because bCouldntGetNewRate
                        ' stays False the next check is still scheduled 30 minutes on.
                        If Me.CurrentMode <> EngineEnums.eMode.eProgramMode Then
                            Dim media As cMedia = New cMedia
                            ' Only medias flagged as other currency are read, in MediaNo order.
                            If media.Open("Select * From Medias Where OtherCurrency = 1 Order By MediaNo", False) Then
                                While Not media.EOF
                                    'we will update this one.....
                                    If m_bRunning Then
                                        Dim medRec As New cMediaRec
                                        medRec.InitFromDatabase(media)
                                        ' A media without a currency type is skipped without
                                        ' counting as a failed fetch.
                                        If medRec.OtherCurrencyType.Length > 0 Then
                                            Dim dOldExchRate As Double
                                            dOldExchRate = medRec.m_dExchRate

                                            Dim currency As New cCurrencyConverter
                                            ' Requests the rate from BaseCurrency to this media's
                                            ' currency.
                                            Dim currencyData = currency.GetCurrencyData(gblOptions.szAppPath, BaseCurrency, medRec.OtherCurrencyType, GetOption.CompanyCode, False)
                                            If currencyData.GotData Then
                                                ' Data with a zero or negative rate is ignored and
                                                ' does not trigger the 5-minute retry.
                                                If currencyData.Rate > 0.0 Then
                                                    ' The journal is refreshed only when the database
                                                    ' update succeeds, and InitJournalCurrency acts only
                                                    ' if this media is the first other-currency media.
                                                    If media.UpdateCurrencyData(currencyData.Rate, currencyData.TradeDate) Then
                                                        'we must init all the journal details for this currency only
                                                        Me.InitJournalCurrency(medRec.m_lMediaNo)
                                                    End If

                                                    ' Re-reads the updated row so medRec holds the
                                                    ' stored values. Other terminals are told only when
                                                    ' the rate changed, for example from 1.15 to 1.17.
                                                    medRec.InitFromDatabase(media)
                                                    If dOldExchRate <> currencyData.Rate Then
                                                        Me.SendExchRateToOtherTerminals(medRec, gblOptions.cThisECR)
                                                    End If
                                                End If
                                            Else
                                                ' One failed fetch marks the whole pass for a
                                                ' 5-minute retry, even when other medias were
                                                ' updated.
                                                bCouldntGetNewRate = True
                                            End If
                                        End If
                                    End If
                                    media.MoveNext()
                                End While
                            End If
                            ' Close is called even when Open failed.
                            media.Close()
                            media = Nothing
                        End If

                        If Not bCouldntGetNewRate Then
                            'reset the next time
                            m_dtNextCurrencyUpdateDue = Now.AddMinutes(iInterval)
                        Else
                            'retry in 5 minutes time
                            m_dtNextCurrencyUpdateDue = Now.AddMinutes(5)
                        End If
                    Else
                        'currency not in use....check again in 1 minute
                        m_dtNextCurrencyUpdateDue = Now.AddMinutes(1)
                    End If
                End If
            End If

            ' Sleeping in one-second steps and checking m_bRunning between them lets the thread
            ' stop within about a second.
            For iCounter = 1 To 2
                If Not m_bRunning Then Exit For
                Thread.Sleep(1000)
            Next
        Loop
    End Sub

#End Region

#Region "LastActive"

    ''' <summary>
    ''' Creates the cLastActive object on first use and records the current time through it.
    ''' </summary>
    Public Sub SetLastActiveDateTime()
        If m_objLastActive Is Nothing Then
            m_objLastActive = New cLastActive(gblOptions.szAppPath)
        End If

        m_objLastActive.SetLastActive(Date.Now)
    End Sub
    ''' <summary>
    ''' Reading the property also creates the cLastActive object when it does not exist yet.
    ''' </summary>
    Public ReadOnly Property LastActiveDateTime() As Date
        Get
            If m_objLastActive Is Nothing Then
                m_objLastActive = New cLastActive(gblOptions.szAppPath)
            End If

            If m_objLastActive IsNot Nothing Then
                Return m_objLastActive.LastActive
            Else
                Return Date.Now
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Sets the journal's currency: the base currency symbol for the subtotal, and the first
    ''' other-currency media, when it has a rate, as the alternative subtotal. With lMediaNo above
    ''' zero only a change to that media's rate is shown.
    ''' </summary>
    Private Sub InitJournalCurrency(ByVal lMediaNo As Long)
        If m_ObjJournal Is Nothing Then Exit Sub

        ' Calls from another thread, such as the currency thread, are marshalled onto the journal
        ' control's thread with Invoke, which waits for completion. An exception there goes to
        ' DoAssert, and the journal is left unchanged.
        If m_ObjJournal.InvokeRequired Then
            Try
                m_ObjJournal.Invoke(New Action(Of Long)(AddressOf InitJournalCurrency), lMediaNo)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If

        Dim objAltMedia As cMediaRec = Nothing
        Dim objMedia As New cMedia
        ' Only the first other-currency media, the one with the lowest MediaNo, is ever used for
        ' the alternative subtotal.
        If objMedia.Open("Select * From Medias Where OtherCurrency = 1 Order By MediaNo", False) Then
            If Not objMedia.EOF Then
                objAltMedia = New cMediaRec
                objAltMedia.InitFromDatabase(objMedia)
            End If
        End If
        objMedia.Close()

        ' Example: lMediaNo 3 while the first other-currency media is 2 leaves the journal
        ' unchanged, and lMediaNo 0 always refreshes it.
        If lMediaNo > 0 AndAlso (objAltMedia Is Nothing OrElse objAltMedia.m_lMediaNo <> lMediaNo) Then Exit Sub

        m_ObjJournal.SubTotalCurrencyString = CurrencySymbolFormatted
        ' A media with a zero rate, or none at all, hides the alternative subtotal.
        If objAltMedia IsNot Nothing AndAlso objAltMedia.m_dExchRate > 0 Then
            m_ObjJournal.AltSubTotalCurrencyString = objAltMedia.OtherCurrencyType
            m_ObjJournal.AltSubTotalExchRate = objAltMedia.m_dExchRate
            m_ObjJournal.ShowAltSubTotal = True
        Else
            m_ObjJournal.ShowAltSubTotal = False
        End If
    End Sub
End Class
