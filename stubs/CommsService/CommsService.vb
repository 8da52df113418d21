' Stand-in for the site's terminal comms service: the program that runs beside each till and listens on
' TCP 16000 for the jobs other terminals (and the till itself) send through EposComms.cTCPClient2. It is
' not that service rebuilt: it answers only the jobs the till's own code sends for end of day, end of
' session, open tracks, time and attendance and programs, from the till's database beside it and from
' what it has been told since it started; any other job gets the format's error answer.

''' <summary>
''' The comms service of one till folder: CommsService.exe TillFolder [Address [Port]] (every address and
''' port 16000 unless given). Each connection is served on its own thread, one job and its answer at a
''' time, in cTCPClient2's frame and job format.
''' </summary>
Public Module CommsService

    Public Const SERVICE_PORT As Integer = 16000

    Private ReadOnly m_objLock As New Object
    ''' <summary>The clockings it was told of, oldest first (a clerk's last one is the clerk's state).</summary>
    Private ReadOnly m_arrClockings As New List(Of cTimeAttendanceRec)
    Private m_szAppPath As String = String.Empty

    Public Sub Main(ByVal arrArgs() As String)
        If arrArgs.Length = 0 Then
            Console.WriteLine("CommsService TillFolder [Address [Port]]")
            Environment.Exit(2)
        End If
        Dim objListener As TcpListener = Start(arrArgs(0), If(arrArgs.Length > 1, arrArgs(1), "0.0.0.0"), If(arrArgs.Length > 2, CInt(arrArgs(2)), SERVICE_PORT))
        Console.WriteLine("Comms service for " & m_szAppPath & " on " & objListener.LocalEndpoint.ToString())
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Opens the till's database in szTillFolder and listens on szAddress:iPort; the listener (Stop ends it).</summary>
    Public Function Start(ByVal szTillFolder As String, ByVal szAddress As String, ByVal iPort As Integer) As TcpListener
        m_szAppPath = Path.GetFullPath(szTillFolder)
        If Not m_szAppPath.EndsWith(Path.DirectorySeparatorChar) Then m_szAppPath &= Path.DirectorySeparatorChar
        cRecordset.SetAppPath(m_szAppPath)
        cRecordset.LoadConfig()
        Dim objListener As New TcpListener(IPAddress.Parse(szAddress), iPort)
        objListener.Start()
        Dim objAccept As New Thread(AddressOf AcceptLoop)
        objAccept.IsBackground = True
        objAccept.Start(objListener)
        Return objListener
    End Function

    Private Sub AcceptLoop(ByVal objState As Object)
        Dim objListener As TcpListener = CType(objState, TcpListener)
        Do
            Dim objClient As TcpClient
            Try
                objClient = objListener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            Dim objSession As New Thread(AddressOf Serve)
            objSession.IsBackground = True
            objSession.Start(objClient)
        Loop
    End Sub

    ''' <summary>Reads each job of the connection and writes its answer, until the other end closes it.</summary>
    Private Sub Serve(ByVal objState As Object)
        Using objClient As TcpClient = CType(objState, TcpClient)
            Dim objStream As NetworkStream = objClient.GetStream()
            Do
                Dim arrJob() As String
                Try
                    arrJob = Text.Encoding.UTF8.GetString(cTCPClient2.ReadFrame(objStream)).Split(cTCPClient2.FIELD_SEPARATOR)
                Catch ex As Exception
                    Exit Do
                End Try
                Console.WriteLine("Job " & arrJob(0))
                Dim arrAnswer() As String
                Try
                    arrAnswer = RunJob(arrJob)
                Catch ex As Exception
                    arrAnswer = Failed(arrJob(0) & ": " & ex.Message)
                End Try
                cTCPClient2.WriteFrame(objStream, Text.Encoding.UTF8.GetBytes(String.Join(cTCPClient2.FIELD_SEPARATOR, arrAnswer)))
            Loop
        End Using
    End Sub

    ''' <summary>The answer to one job: "0" and its values, or "1" and the error (a job it does not run).</summary>
    Private Function RunJob(ByVal arrJob() As String) As String()
        Select Case arrJob(0)
            Case "Ping"
                Return Done()
            Case "InitThisTerminal"
                Return InitThisTerminal(arrJob(1))
            Case "RecordEndOfSession"
                Return RecordEndOfSession(CInt(arrJob(5)), CInt(arrJob(4)), CInt(arrJob(6)))
            Case "GetReportFile"
                Return OpenTracksReport(CInt(arrJob(1)))
            Case "TaStatus"
                SyncLock m_objLock
                    Return Done(cTCPClient2.Encode(ClerkStatus(CLng(arrJob(1)), Val(arrJob(2)))))
                End SyncLock
            Case "TaLogonLogoff"
                Return ClockOnOrOff(CLng(arrJob(1)), CType(CInt(arrJob(2)), cTCPClient2.eTALogonType), Val(arrJob(3)), CLng(arrJob(4)), ReadDate(arrJob(5)))
            Case "TaLogoffByID"
                Return ClockOffByID(CLng(arrJob(1)), cUtilities.MakeDate(CInt(arrJob(2)), CInt(arrJob(3)), CInt(arrJob(4)), CInt(arrJob(5)), CInt(arrJob(6)), 0))
            Case "GetTAList"
                Return ClockedOnList()
            Case "SendProgram"
                Return LoadProgram(arrJob(1), arrJob(2))
            Case "GetProgram"
                Return DumpProgram(CInt(arrJob(2)))
            Case Else
                Return Failed("Job " & arrJob(0) & " Not Supported")
        End Select
    End Function

    Private Function Done(ByVal ParamArray arrValues() As String) As String()
        Dim arrAnswer(arrValues.Length) As String
        arrAnswer(0) = "0"
        Array.Copy(arrValues, 0, arrAnswer, 1, arrValues.Length)
        Return arrAnswer
    End Function

    Private Function Failed(ByVal szError As String) As String()
        Console.WriteLine("Failed: " & szError)
        Return New String() {"1", szError}
    End Function

    Private Function ReadDate(ByVal szText As String) As Date
        Return Date.ParseExact(szText, "yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

#Region "Terminal, session and open tracks"

    ''' <summary>The terminal as it describes itself (master now) goes into the terminal file, on line.</summary>
    Private Function InitThisTerminal(ByVal szTerminal As String) As String()
        Dim objEcr As New cECRRec
        objEcr.DecodePacket(szTerminal.Split(cECRRec.PACKET_SEPARATOR))
        Dim objIRC As New cIRCFile
        Dim bSaved As Boolean = objIRC.SaveEcrRec(objEcr, True)
        objIRC.Close()
        objIRC.RemoveCacheRec(Nothing)
        If Not bSaved Then Return Failed("Cannot Save Terminal " & objEcr.EcrNo)
        Console.WriteLine("Terminal " & objEcr.EcrNo & " " & objEcr.Description & If(objEcr.IsMaster, " (master)", String.Empty) & " on line")
        Return Done()
    End Function

    ''' <summary>A terminal's session iSessionNo ended and iNewSession began: recorded in the service's output.</summary>
    Private Function RecordEndOfSession(ByVal iEcrNo As Integer, ByVal iSessionNo As Integer, ByVal iNewSession As Integer) As String()
        Console.WriteLine("End of session " & iSessionNo & " on terminal " & iEcrNo & ", session " & iNewSession & " begins")
        Return Done()
    End Function

    ''' <summary>
    ''' The till's report of its open tracks (what GetAllOpenTracks asks for): a report summary file whose
    ''' lines each carry one live track of the database that holds a sale (a clerk's empty track is not
    ''' business left open) as its line of text, on terminal iEcrNo.
    ''' </summary>
    Private Function OpenTracksReport(ByVal iEcrNo As Integer) As String()
        Dim objSummary As New cReportSummary
        Dim objReport As New cReportTotals.cReports(cReportTotals.eNumReports.eOpenTracks, "Open Tracks")
        Dim objTracks As New cTrackingMaster
        If objTracks.FindAllTracks(False, False, False) Then
            Do While Not objTracks.EOF
                If objTracks.DoubleValue("SubTotal") = 0 Then
                    objTracks.MoveNext()
                    Continue Do
                End If
                Dim objLine As New cReportTotalsRec
                objLine.ReportType = cReportTotals.eNumReports.eOpenTracks
                objLine.ReportOffset = objTracks.LongValue("Offset")
                objLine.RepValue = objTracks.DoubleValue("SubTotal")
                objLine.JournalText = objTracks.ReplyString(iEcrNo)
                objSummary.AddRec(objReport, objLine, iEcrNo)
                objTracks.MoveNext()
            Loop
        End If
        objTracks.Close()
        Return Done(cTCPClient2.Encode(Text.Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(objSummary))))
    End Function

#End Region

#Region "Time and attendance"

    ''' <summary>The clerk's last clocking, Nothing when it has none.</summary>
    Private Function LastClocking(ByVal lClerkID As Long) As cTimeAttendanceRec
        For i As Integer = m_arrClockings.Count - 1 To 0 Step -1
            If m_arrClockings(i).m_lClerkID = lClerkID Then Return m_arrClockings(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The clerk's state: its open clocking (clocked on), else clocked off with its shifts so far; a clocking
    ''' left open longer than the hours' tolerance counts as not clocked off.
    ''' </summary>
    Private Function ClerkStatus(ByVal lClerkID As Long, ByVal dHoursTolerance As Double) As cTimeAttendanceRec
        Dim objLast As cTimeAttendanceRec = LastClocking(lClerkID)
        If objLast IsNot Nothing AndAlso objLast.m_dtTimeOff = Date.MinValue Then
            If dHoursTolerance <= 0 OrElse Date.Now <= objLast.m_dtTimeOn.AddHours(dHoursTolerance) Then Return objLast
            objLast.m_dtTimeOff = objLast.m_dtTimeOn
            objLast.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOff
            objLast.m_bWasNotClockedOFF = True
        End If
        Dim objStatus As New cTimeAttendanceRec
        objStatus.m_lClerkID = lClerkID
        objStatus.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOff
        If objLast IsNot Nothing Then
            objStatus.m_lSession = objLast.m_lSession
            objStatus.m_bWasNotClockedOFF = objLast.m_bWasNotClockedOFF
        End If
        Return objStatus
    End Function

    ''' <summary>Clocks the clerk on or off (eAuto and the sign-on modes turn the state over) at dtNow; the clocking.</summary>
    Private Function ClockOnOrOff(ByVal lClerkID As Long, ByVal eMode As cTCPClient2.eTALogonType, ByVal dHoursTolerance As Double, ByVal lJobCode As Long, ByVal dtNow As Date) As String()
        SyncLock m_objLock
            Dim objStatus As cTimeAttendanceRec = ClerkStatus(lClerkID, dHoursTolerance)
            Dim bOn As Boolean = objStatus.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOn
            Dim bClockOn As Boolean = eMode = cTCPClient2.eTALogonType.eClockOn OrElse (eMode <> cTCPClient2.eTALogonType.eClockOff AndAlso Not bOn)
            If bClockOn = bOn Then
                objStatus.m_bUpdated = False
                Return Done(cTCPClient2.Encode(objStatus))
            End If
            If bClockOn Then
                Dim objClerk As cClerkRec = New cClerk().FindCache(lClerkID)
                objStatus = New cTimeAttendanceRec
                objStatus.m_lDataBaseID = m_arrClockings.Count + 1
                objStatus.m_lClerkID = lClerkID
                objStatus.m_lJobCode = lJobCode
                objStatus.m_lSession = ClerkStatus(lClerkID, 0).m_lSession + 1
                objStatus.m_dtTimeOn = dtNow
                objStatus.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOn
                objStatus.m_szEmployeeCode = CStr(lClerkID)
                objStatus.m_szEmployeeName = If(objClerk Is Nothing, String.Empty, objClerk.Description)
                m_arrClockings.Add(objStatus)
            Else
                objStatus.m_dtTimeOff = dtNow
                objStatus.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOff
            End If
            objStatus.m_bUpdated = True
            Console.WriteLine("Clerk " & lClerkID & If(bClockOn, " clocked on at ", " clocked off at ") & dtNow.ToString("HH:mm"))
            Return Done(cTCPClient2.Encode(objStatus))
        End SyncLock
    End Function

    ''' <summary>Clocks off the clocking numbered lDataBaseID at dtOff (a manager's clock off of a clerk still on).</summary>
    Private Function ClockOffByID(ByVal lDataBaseID As Long, ByVal dtOff As Date) As String()
        SyncLock m_objLock
            For Each objClocking As cTimeAttendanceRec In m_arrClockings
                If objClocking.m_lDataBaseID = lDataBaseID Then
                    If objClocking.m_dtTimeOff <> Date.MinValue Then Return Failed("Clerk " & objClocking.m_lClerkID & " Already Clocked Off")
                    objClocking.m_dtTimeOff = dtOff
                    objClocking.m_eCurrentType = cTimeAttendanceRec.eLogonLogOffType.eClockedOff
                    objClocking.m_bUpdated = True
                    Return Done(cTCPClient2.Encode(objClocking))
                End If
            Next
        End SyncLock
        Return Failed("No Clocking " & lDataBaseID)
    End Function

    ''' <summary>The clockings still open.</summary>
    Private Function ClockedOnList() As String()
        Dim arrOn As New List(Of cTimeAttendanceRec)
        SyncLock m_objLock
            For Each objClocking As cTimeAttendanceRec In m_arrClockings
                If objClocking.m_dtTimeOff = Date.MinValue Then arrOn.Add(objClocking)
            Next
            Return Done(cTCPClient2.Encode(arrOn))
        End SyncLock
    End Function

#End Region

#Region "Programs"

    ''' <summary>Every table class of the database, as the till lists them.</summary>
    Private Function TableTypes() As ArrayList
        Dim arrTypes As New ArrayList
        For Each objType As Type In GetType(cRecordset).Assembly.GetTypes()
            If objType.IsSubclassOf(GetType(cRecordset)) AndAlso Not objType.IsAbstract AndAlso objType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then arrTypes.Add(objType)
        Next
        Return arrTypes
    End Function

    ''' <summary>A program another till sent (a dump file) is kept in the folder's Programs and read into the database.</summary>
    Private Function LoadProgram(ByVal szFileName As String, ByVal szBase64 As String) As String()
        Dim szFile As String = Path.Combine(m_szAppPath & "Programs", Path.GetFileName(szFileName))
        Directory.CreateDirectory(Path.GetDirectoryName(szFile))
        File.WriteAllBytes(szFile, Convert.FromBase64String(szBase64))
        Dim objResult As cRecordset.cDumpResult = New cRecordset().ReadDump(szFile, Nothing, Nothing, TableTypes(), False, Nothing, True)
        If objResult.arrClasses Is Nothing OrElse objResult.lErrors > 0 Then Return Failed("Program " & szFileName & ": " & objResult.szLastErr)
        Console.WriteLine("Program " & szFileName & " read into " & String.Join(", ", objResult.arrClasses.ToArray()))
        Return Done()
    End Function

    ''' <summary>Program iProgramNo of the database as a dump file, as the till's send writes one.</summary>
    Private Function DumpProgram(ByVal iProgramNo As Integer) As String()
        Dim szFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".SQL")
        Dim bFound As Boolean = False
        Using objStream As FileStream = File.Create(szFile)
            For Each objType As Type In TableTypes()
                Dim objTable As cRecordset = CType(Activator.CreateInstance(objType), cRecordset)
                If objTable.TableName.Length = 0 Then Continue For
                For Each objProgInfo As cRecordset.cProgInfo In objTable.ProgramInfo.Items()
                    If CInt(objProgInfo.ProgramNo) = iProgramNo Then
                        If Not objTable.CreateProgramSQL(objStream, -1, objProgInfo) Then Return Failed("Program " & iProgramNo & ": " & objTable.GetLastError.Description)
                        bFound = True
                        Exit For
                    End If
                Next
            Next
        End Using
        Dim arrBytes() As Byte = File.ReadAllBytes(szFile)
        File.Delete(szFile)
        If Not bFound Then Return Failed("No Program " & iProgramNo)
        Return Done(cTCPClient2.Encode(arrBytes))
    End Function

#End Region

End Module
