' Stand-in for the site's terminal comms service: the program that runs beside each till and listens on
' TCP 16000 for the jobs other terminals (and the till itself) send through EposComms.cTCPClient2. It is
' not that service rebuilt: it answers only the jobs the till's own code sends for end of day, end of
' session, cash declarations, open tracks, a table's open, store, pay off, bill and bill number on the
' master, the table and tab keys' jobs on the master's tracks, receipts, codes, reservations, the waiting list, the
' wastage book, images, time and attendance and programs, from the till's database and folder beside it (its
' TrackingMaster rows and track files) and from what it has been told since it started; any other job gets the
' format's error answer.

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
    ''' <summary>The random codes handed out of each kind since it started (or since the kind's reset).</summary>
    Private ReadOnly m_colRandomCodes As New Dictionary(Of String, List(Of Integer))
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
            Case "CashDecRequired"
                Dim dCashExpected As Double = 0
                Dim dCashDeclared As Double = 0
                Return Done(cTCPClient2.Encode(New cReportTotals().CashDecRequired(dCashExpected, dCashDeclared)))
            Case "OpenTrack"
                Return OpenTrack(arrJob)
            Case "StoreTrack"
                Return StoreTrack(CLng(arrJob(1)), CInt(arrJob(3)), arrJob(6) = "1", SentTrack(arrJob(9)))
            Case "RemoveTrackFromMaster"
                Return RemoveTrackFromMaster(arrJob(1), CType(CInt(arrJob(7)), cTransaction.eTrackType), CLng(arrJob(8)))
            Case "SubTrackFinalized"
                Return SubTrackFinalized(arrJob(1), CInt(arrJob(8)), Val(arrJob(3)))
            Case "GetTrackForBillPrint"
                Return GetTrackForBillPrint(arrJob(1), arrJob(2) = "1", CInt(arrJob(3)))
            Case "NextOrderNo"
                Return NextOrderNo(CType(CInt(arrJob(1)), cControl.ControlTypes), CLng(arrJob(2)))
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
            Case "GetTracksList"
                Return TracksList(CLng(arrJob(1)), CType(CInt(arrJob(2)), cTransaction.eTrackType), CLng(arrJob(6)), arrJob(3) = "1", arrJob(4) = "1", arrJob(5) = "1", False)
            Case "GetTracksListForLocation"
                Return TracksList(CLng(arrJob(1)), CType(CInt(arrJob(2)), cTransaction.eTrackType), CLng(arrJob(3)), False, CLng(arrJob(4)) <> 0, arrJob(5) = "1", True)
            Case "GetTransaction"
                Return TrackFile(arrJob(1))
            Case "MoveTrack"
                Return MoveTrack(arrJob(1), CLng(arrJob(2)), CLng(arrJob(3)))
            Case "SetTrackOwner"
                Return SetTrackOwner(cTCPClient2.DecodeRecord(arrJob(1), New cTrackMasterRec).m_szFileName, CLng(arrJob(2)))
            Case "EditClerkLock"
                Return EditClerkLock(arrJob(1), CLng(arrJob(2)))
            Case "ClearAllTracks"
                Return ClearAllTracks()
            Case "ResetAllTrackLocks"
                Return ResetTrackLocks(String.Empty, arrJob(1) = "1")
            Case "ResetTrackLocksForTrack"
                Return ResetTrackLocks(arrJob(2), arrJob(4) = "1")
            Case "MakeTrackNextTableOrTab"
                Return MakeTrackNextTableOrTab(CLng(arrJob(1)), CInt(arrJob(2)), CType(CInt(arrJob(6)), cTransaction.eTrackType), arrJob(7))
            Case "GetTrackForUpdate"
                Return GetTrackForUpdate(arrJob(1))
            Case "StoreTrackAfterUpdate"
                Return StoreTrackAfterUpdate(CLng(arrJob(2)), SentTrack(arrJob(4)))
            Case "UpdateTrackInfo"
                Return StoreTrack(CLng(arrJob(1)), CInt(arrJob(2)), False, SentTrack(arrJob(7)), If(arrJob(6) = "1", 0, -1))
            Case "GetTrackListFromTrackCard"
                Return TracksFromTrackCard(arrJob(1), arrJob(2) = "1", arrJob(3) = "1")
            Case "AnySuspendedTracks"
                Return AnySuspendedTracks(CLng(arrJob(1)), CLng(arrJob(2)), arrJob(3), arrJob(4) = "1", arrJob(5) = "1")
            Case "EditTrackMasterField"
                Return EditTrackMasterField(arrJob(1), arrJob(2), arrJob(3))
            Case "SaveReceipt"
                Return SaveReceipt(arrJob)
            Case "GetRandomCodes"
                Return RandomCodes(CInt(arrJob(1)), CInt(arrJob(2)), CInt(arrJob(3)), arrJob(4))
            Case "ResetRandomCodes"
                SyncLock m_objLock
                    m_colRandomCodes.Remove(arrJob(1))
                End SyncLock
                Console.WriteLine("Random codes " & arrJob(1) & " reset")
                Return Done()
            Case "GetReservationList"
                Return ReservationList(CLng(arrJob(1)), CType(CInt(arrJob(2)), cReservationRec.eStatus))
            Case "UpdateReservationByID"
                Return UpdateReservation(cTCPClient2.DecodeRecord(arrJob(1), New cReservationRec), arrJob(2) = "1")
            Case "GetWaitingList"
                Return WaitingList(CInt(arrJob(2)))
            Case "UpdateWaitingList"
                Return UpdateWaitingList(cTCPClient2.DecodeRecord(arrJob(1), New cWaitingList.cWaitingListRec))
            Case "RemoveWaitingList"
                Return RemoveWaitingList(arrJob(1))
            Case "GetWastageBook"
                Return WastageBook()
            Case "ResetWastage"
                Return ResetWastage(arrJob(1))
            Case "DeleteALLImages"
                Return DeleteAllImages(CType(CInt(arrJob(1)), cImages.eImageType))
            Case "SendImage"
                Return SaveImage(CType(CInt(arrJob(1)), cImages.eImageType), arrJob(2), arrJob(3))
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

    ''' <summary>
    ''' A terminal (the last value) opens a track on this master, as the till opens one of its own: a live
    ''' row of its kind and number (the bill given, -1 any) that no other terminal has open and that is
    ''' locked to no other clerk is marked open on the terminal and its sale answered; with none, a new
    ''' sale is made when asked. The answer: its code, the result's fields and the sale's track file.
    ''' </summary>
    Private Function OpenTrack(ByVal arrJob() As String) As String()
        Dim iEcrNo As Integer = CInt(arrJob(16))
        Dim iLocation As Integer = CInt(arrJob(1))
        Dim lClerkID As Long = CLng(arrJob(2))
        Dim eType As cTransaction.eTrackType = CType(CInt(arrJob(3)), cTransaction.eTrackType)
        Dim lOffset As Long = CLng(arrJob(4))
        Dim lBillNo As Long = CLng(arrJob(5))
        Dim bTraining As Boolean = arrJob(8) = "1"
        Dim objResult As New cTCPClient2.TrackResult
        objResult.TrackDescription = cTransaction.TrackTypeDescription(eType, lOffset)
        Dim szFile As String = String.Empty
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, iLocation, eType, lOffset, lBillNo, False, arrJob(7) = "1", bTraining, arrJob(9) = "1", False)
            If objFind.m_bError Then
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackLoginNotAllowed
                objResult.szError = objFind.m_szError
            ElseIf objFind.m_bFound Then
                Dim objRec As New cTrackMasterRec
                objRec.InitFromDatabase(objTracks)
                objResult.LockedToClerk = objTracks.TrackLockedToClerk(lClerkID, 0)
                If objTracks.TrackInUse(iEcrNo) > 0 Then objResult.LockedOnEcr = objRec.m_iOnEcr
                If objResult.LockedOnEcr > 0 OrElse objResult.LockedToClerk > 0 Then
                    objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
                ElseIf Not File.Exists(objRec.GetTrackPath(m_szAppPath)) Then
                    objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackLoginNotAllowed
                    objResult.szError = "File: " & objRec.GetTrackPath(m_szAppPath) & " Not Found"
                Else
                    objTracks.Edit()
                    objTracks.SetFields("OnEcr", iEcrNo)
                    If objTracks.Update() Then szFile = objRec.GetTrackPath(m_szAppPath)
                    objResult.szError = objTracks.GetLastError.Description
                    objResult.szFileName = objRec.m_szFileName
                End If
            ElseIf arrJob(10) = "1" Then
                Dim objTrans As New cTransaction(eType, lOffset, lClerkID, iEcrNo, bTraining, iLocation, False, 0)
                objTrans.LockedToClerk = CLng(arrJob(13))
                If lBillNo > 0 Then objTrans.BillNo = lBillNo
                Dim objMaster As cECRRec = New cIRCFile().FindMasterTerminal(iLocation)
                If objMaster IsNot Nothing Then objTrans.CreatedOnMasterTerminal = objMaster.EcrNo
                objTracks.AddNew()
                objTracks.SetFields("TrackFileName", objTrans.TransactionGUID)
                objTracks.SetFields("TrackType", eType)
                objTracks.SetFields("Offset", lOffset)
                objTracks.SetFields("BillNo", Math.Max(lBillNo, 0))
                objTracks.SetFields("OnEcr", iEcrNo)
                objTracks.SetFields("Location", iLocation)
                objTracks.SetFields("TimeCreated", objTrans.TimeCreated)
                objTracks.SetFields("TimeLastStored", Date.Now)
                objTracks.SetFields("ClerkLastUsed", lClerkID)
                objTracks.SetFields("LockedToClerk", objTrans.LockedToClerk)
                objTracks.SetFields("Training", bTraining)
                objTracks.SetFields("TrackDesc", arrJob(12))
                If objTrans.Serialize(objTrans.TrackFileName(m_szAppPath), objResult.szError) > 0 AndAlso objTracks.Update() Then szFile = objTrans.TrackFileName(m_szAppPath)
                If objResult.szError.Length = 0 Then objResult.szError = objTracks.GetLastError.Description
                objResult.szFileName = objTrans.TransactionGUID
                objResult.bNewTransCreated = True
            Else
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackRecordNotFound
                objResult.szError = objResult.TrackDescription & " Does Not Exist"
            End If
            objTracks.Close()
        End SyncLock
        If objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.OK Then
            If szFile.Length = 0 Then
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackLoginNotAllowed
            Else
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.kTrackFound
                Console.WriteLine(objResult.TrackDescription & " open on terminal " & iEcrNo)
                Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult), cTCPClient2.Encode(File.ReadAllBytes(szFile)))
            End If
        End If
        Console.WriteLine(objResult.TrackDescription & ": " & objResult.szError)
        Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult))
    End Function

    ''' <summary>The sale a terminal sent (its track file, szBase64).</summary>
    Private Function SentTrack(ByVal szBase64 As String) As cTransaction
        Dim szTemp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".Bin")
        File.WriteAllBytes(szTemp, Convert.FromBase64String(szBase64))
        Dim szError As String = String.Empty
        Dim objTrans As cTransaction = cTransaction.Deserialize(szTemp, True, szError)
        If objTrans Is Nothing Then Throw New InvalidDataException("Cannot Read Track " & szError)
        Return objTrans
    End Function

    ''' <summary>
    ''' A terminal stores a track (its sale, objTrans) on this master, as the till stores one of its
    ''' own: the file is kept and its row (a new one when it has none) holds the sale's kind and number
    ''' (a released bill's number as a fast track), bill, totals, bill print time and clerks, open on the
    ''' terminal iOnEcr (0 none; -1 leaves it as it is: a track's info updated, its lock kept).
    ''' </summary>
    Private Function StoreTrack(ByVal lClerkID As Long, ByVal iLocation As Integer, ByVal bBillRelease As Boolean, ByVal objTrans As cTransaction,
                                Optional ByVal iOnEcr As Integer = 0) As String()
        Dim szError As String = String.Empty
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, objTrans.TransactionGUID, False, False)
            If objFind.m_bFound Then
                objTracks.Edit()
            Else
                objTracks.AddNew()
                objTracks.SetFields("TrackFileName", objTrans.TransactionGUID)
                objTracks.SetFields("TimeCreated", objTrans.TimeCreated)
            End If
            objTracks.SetFields("TrackType", If(bBillRelease, cTransaction.eTrackType.eFastTrack, objTrans.TrackType))
            objTracks.SetFields("Offset", If(bBillRelease, objTrans.BillNo, objTrans.Offset))
            objTracks.SetFields("BillNo", objTrans.BillNo)
            If iOnEcr > -1 Then objTracks.SetFields("OnEcr", iOnEcr)
            objTracks.SetFields("Location", iLocation)
            objTracks.SetFields("TimeLastStored", Date.Now)
            objTracks.SetFields("ClerkLastUsed", lClerkID)
            objTracks.SetFields("LockedToClerk", objTrans.LockedToClerk)
            objTracks.SetFields("ClerkForNextPickup", objTrans.ClerkForNextPickup)
            objTracks.SetFields("TimeBillPrinted", objTrans.BillPrintTime)
            objTracks.SetFields("Covers", objTrans.Covers(True))
            objTracks.SetFields("SubTotal", objTrans.TotalToPay(True))
            objTracks.SetFields("ItemCount", objTrans.PluCount(True, True))
            objTracks.SetFields("SaleSuspend", objTrans.SuspendedSale)
            objTracks.SetFields("Training", objTrans.TrainingTrack)
            objTracks.SetFields("TrackDesc", objTrans.TrackName)
            Dim bStored As Boolean = Not objFind.m_bError AndAlso objTrans.Serialize(objTrans.TrackFileName(m_szAppPath), szError) > 0 AndAlso objTracks.Update()
            szError &= objFind.m_szError & objTracks.GetLastError.Description
            objTracks.Close()
            If Not bStored Then Return Failed("Cannot Store " & objTrans.TrackDescription & " " & szError)
        End SyncLock
        Console.WriteLine(objTrans.TrackDescription & " stored, " & objTrans.PluCount(True, True) & " items")
        Return Done(CStr(CInt(cTCPClient2.cStoreTrackResult.eNumErrorCodes.eErrorNone)))
    End Function

    ''' <summary>
    ''' A terminal paid off (or dropped) a track this master holds: as the till removes a track it holds
    ''' itself, the track's row and file go (the job names the track by its file, kind and number).
    ''' </summary>
    Private Function RemoveTrackFromMaster(ByVal szTrackGUID As String, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long) As String()
        Dim objTrans As New cTransaction(eType, lOffset, 0, 0, False, 0, False, 0)
        objTrans.SetTransactionGUID(szTrackGUID)
        Dim objResult As cTrackingMaster.cDeleteTrackResult
        SyncLock m_objLock
            objResult = New cTrackingMaster().DeleteTrack(objTrans, m_szAppPath, cTrackingMaster.eNumTrackingType.ePosLinkTrack, "RemoveTrackFromMaster")
        End SyncLock
        If Not objResult.m_bOK Then Return Failed("Cannot Remove " & objTrans.TrackDescription & " " & objResult.m_szError)
        Console.WriteLine(objTrans.TrackDescription & " removed")
        Return Done()
    End Function

    ''' <summary>
    ''' A terminal paid one bill (iTransPos) of a split track that this master holds: the track stays open with its
    ''' other bills, as a till keeps a split track it holds itself, and its row's total to pay loses the bill paid.
    ''' </summary>
    Private Function SubTrackFinalized(ByVal szTrackGUID As String, ByVal iTransPos As Integer, ByVal dSaleTotal As Double) As String()
        Dim dLeft As Double
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szTrackGUID, False, False)
            If Not objFind.m_bFound Then Return Failed(("Track " & szTrackGUID & " Not Found " & objFind.m_szError).Trim())
            dLeft = Math.Round(objTracks.DoubleValue("SubTotal") - dSaleTotal, 2)
            objTracks.Edit()
            objTracks.SetFields("SubTotal", dLeft)
            Dim bOK As Boolean = objTracks.Update()
            objTracks.Close()
            If Not bOK Then Return Failed("Cannot Update Track " & szTrackGUID & " " & objTracks.GetLastError.Description)
        End SyncLock
        Console.WriteLine("Track " & szTrackGUID & " bill " & iTransPos & " paid, " & dSaleTotal.ToString("0.00") & ", " & dLeft.ToString("0.00") & " left")
        Return Done(CStr(CInt(cTCPClient2.cStoreTrackResult.eNumErrorCodes.eErrorNone)))
    End Function

    ''' <summary>
    ''' A terminal (the last value) prints the bill of a track this master holds, as a till does for one
    ''' it holds itself: the bill's print time is kept in the sale's file and in its row, which is marked
    ''' open on the terminal when the track is locked. The answer: the sale's track file.
    ''' </summary>
    Private Function GetTrackForBillPrint(ByVal szTrackGUID As String, ByVal bLock As Boolean, ByVal iEcrNo As Integer) As String()
        Dim szError As String = String.Empty
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szTrackGUID, False, False)
            Dim objRec As New cTrackMasterRec
            Dim objTrans As cTransaction = Nothing
            If objFind.m_bFound Then
                objRec.InitFromDatabase(objTracks)
                objTrans = cTransaction.Deserialize(objRec.GetTrackPath(m_szAppPath), False, szError)
            End If
            If objTrans IsNot Nothing Then
                objTrans.BillPrintTime = Date.Now
                If objTrans.Serialize(objRec.GetTrackPath(m_szAppPath), szError) > 0 Then
                    objTracks.Edit()
                    If bLock Then objTracks.SetFields("OnEcr", iEcrNo)
                    objTracks.SetFields("TimeBillPrinted", Date.Now)
                    If Not objTracks.Update() Then szError = objTracks.GetLastError.Description
                End If
            End If
            objTracks.Close()
            If Not objFind.m_bFound Then Return Failed(("Track " & szTrackGUID & " Not Found " & objFind.m_szError).Trim())
            If objTrans Is Nothing OrElse szError.Length > 0 Then Return Failed("Cannot Read Track " & szTrackGUID & " " & szError)
            Console.WriteLine(objTrans.TrackDescription & " bill printed on terminal " & iEcrNo)
            Return Done(cTCPClient2.Encode(File.ReadAllBytes(objRec.GetTrackPath(m_szAppPath))))
        End SyncLock
    End Function

    ''' <summary>
    ''' A track this master holds, fetched to be changed where it is (a table's name set on the plan), as the till
    ''' fetches one it holds: a track a payment device holds is refused (FAIL), one whose file can't be read answers
    ''' UNKNOWN. The answer: its code, the result's fields and the sale.
    ''' </summary>
    Private Function GetTrackForUpdate(ByVal szTrackGUID As String) As String()
        Dim objResult As New cTCPClient2.TrackResult
        objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.OK
        objResult.szFileName = szTrackGUID
        objResult.szError = String.Empty
        Dim szFile As String = New cTrackMasterRec With {.m_szFileName = szTrackGUID}.GetTrackPath(m_szAppPath)
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(False, szTrackGUID, False, False)
            If objFind.m_bFound Then
                objResult.lItemsOnTrack = objTracks.LongValue("ItemCount")
                objResult.EFTLockedOnECR = objTracks.IntValue("EFTLockedByECR")
            End If
            objTracks.Close()
            If Not objFind.m_bFound Then
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.FAIL
                objResult.szError = ("Track " & szTrackGUID & " Not Found " & objFind.m_szError).Trim()
            ElseIf objResult.EFTLockedOnECR > 0 Then
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.FAIL
                objResult.szError = "Track Is EFT Locked On Terminal " & objResult.EFTLockedOnECR
            ElseIf cTransaction.Deserialize(szFile, False, objResult.szError) Is Nothing Then
                objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.UNKNOWN
            End If
        End SyncLock
        If objResult.eReturn <> cTCPClient2.eNumTrackResultReturnCodes.OK Then
            Console.WriteLine("Track " & szTrackGUID & " for update: " & objResult.szError)
            Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult))
        End If
        Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult), cTCPClient2.Encode(File.ReadAllBytes(szFile)))
    End Function

    ''' <summary>A track fetched for update is stored back where the master holds it, as StoreTrack stores one; one it does not hold is refused.</summary>
    Private Function StoreTrackAfterUpdate(ByVal lClerkID As Long, ByVal objTrans As cTransaction) As String()
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(False, objTrans.TransactionGUID, False, False)
            objTracks.Close()
            If Not objFind.m_bFound Then Return Failed(("Track " & objTrans.TransactionGUID & " Not Found " & objFind.m_szError).Trim())
            Return StoreTrack(lClerkID, objTrans.Location, False, objTrans)
        End SyncLock
    End Function

    ''' <summary>
    ''' The master's live tracks (of training and engineer as asked) whose sale holds an uncorrected line of the track
    ''' card (a generic discount line whose other description is the card number), as the till finds those it holds.
    ''' </summary>
    Private Function TracksFromTrackCard(ByVal szCardNo As String, ByVal bTraining As Boolean, ByVal bEngineer As Boolean) As String()
        Dim arrTracks As New List(Of cTrackMasterRec)
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            If objTracks.FindAllTracks(False, False, False) Then
                Do While Not objTracks.EOF
                    Dim objRec As New cTrackMasterRec
                    objRec.InitFromDatabase(objTracks)
                    Dim objTrans As cTransaction = Nothing
                    If objRec.m_bEngineer = bEngineer AndAlso objRec.m_bTraining = bTraining Then objTrans = cTransaction.Deserialize(objRec.GetTrackPath(m_szAppPath))
                    If objTrans IsNot Nothing Then
                        For Each objLine As cTransItem In objTrans.GetLineItems(cTransItem.eLineTypes.eGenericDiscountValue, 0)
                            If Not objLine.ErrorCorrected AndAlso objLine.AltDescription = szCardNo Then arrTracks.Add(objRec)
                        Next
                    End If
                    objTracks.MoveNext()
                Loop
            End If
            objTracks.Close()
        End SyncLock
        Return Done(cTCPClient2.Encode(arrTracks))
    End Function

    ''' <summary>
    ''' Whether the clerk has a suspended sale on this master other than the one named, as the till looks in the tracks
    ''' it holds (of the location when training tracks are kept apart): "1" when there is one.
    ''' </summary>
    Private Function AnySuspendedTracks(ByVal lLocation As Long, ByVal lClerkID As Long, ByVal szCurrentTrackGUID As String, ByVal bTraining As Boolean, ByVal bKeepSeparateTrainingTracks As Boolean) As String()
        Dim bHaveSales As Boolean = False
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            If objTracks.FindTrack(False, lLocation, cTransaction.eTrackType.eCashSale, lClerkID, -1, False, True, bTraining, bKeepSeparateTrainingTracks, True).m_bFound Then
                bHaveSales = objTracks.StringValue("TrackFileName") <> szCurrentTrackGUID
            End If
            objTracks.Close()
        End SyncLock
        Return Done(If(bHaveSales, "1", "0"))
    End Function

    ''' <summary>
    ''' A field of a track's row set (a payment device's lock, EFTLockedByECR, reset), as the till sets it on a track it
    ''' holds: the lock goes into its sale too.
    ''' </summary>
    Private Function EditTrackMasterField(ByVal szTrackGUID As String, ByVal szField As String, ByVal szValue As String) As String()
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szTrackGUID, False, False)
            If Not objFind.m_bFound Then Return Failed(("Track " & szTrackGUID & " Not Found " & objFind.m_szError).Trim())
            objTracks.Edit()
            objTracks.SetFields(szField, szValue)
            Dim bOK As Boolean = objTracks.Update()
            objTracks.Close()
            If Not bOK Then Return Failed("Cannot Set " & szField & " " & objTracks.GetLastError.Description)
            Dim szFile As String = New cTrackMasterRec With {.m_szFileName = szTrackGUID}.GetTrackPath(m_szAppPath)
            Dim objTrans As cTransaction = cTransaction.Deserialize(szFile)
            If szField = "EFTLockedByECR" AndAlso objTrans IsNot Nothing Then
                objTrans.EFTLockECR = CInt(Val(szValue))
                objTrans.Serialize(szFile)
            End If
        End SyncLock
        Console.WriteLine("Track " & szTrackGUID & " " & szField & " = " & szValue)
        Return Done()
    End Function

    ''' <summary>The master's next number of a counter (a bill's number), as a till with no master numbers its own.</summary>
    Private Function NextOrderNo(ByVal eType As cControl.ControlTypes, ByVal lMaxNo As Long) As String()
        Dim lNo As Long = New cTCPSession(m_szAppPath, Nothing, False, False, Nothing).NextOrderNo(eType, False, lMaxNo)
        Console.WriteLine("Next " & eType.ToString & " " & lNo)
        Return Done(CStr(lNo))
    End Function

#End Region

#Region "Receipts, codes and reservations"

    ''' <summary>
    ''' A receipt a till sent (its print document, the last value but one; the till last): kept in the folder's
    ''' ReceiptHistory under its business date, as GetReceipt fetches one, with its ReceiptHistory row (its sale and
    ''' bill, when, where, by whom, track and media), as a till keeps a row for each bill it is paid.
    ''' </summary>
    Private Function SaveReceipt(ByVal arrJob() As String) As String()
        Dim dtSaleDate As Date = ReadDate(arrJob(2)).Date.Add(Date.Now.TimeOfDay)
        Dim szFileName As String = arrJob(9) & "_" & arrJob(3) & "_" & arrJob(4)
        Dim szFile As String = Path.Combine(m_szAppPath & "ReceiptHistory", cUtilities.MakeDateString(dtSaleDate), szFileName & ".txt")
        Directory.CreateDirectory(Path.GetDirectoryName(szFile))
        File.WriteAllBytes(szFile, Convert.FromBase64String(arrJob(12)))
        Dim objHistory As New cReceiptHistory
        SyncLock m_objLock
            objHistory.AddNew()
            objHistory.SetFields("TransGUID", arrJob(9))
            objHistory.SetFields("TransPos", CLng(arrJob(4)))
            objHistory.SetFields("FileName", szFileName)
            objHistory.SetFields("SaleDate", dtSaleDate)
            objHistory.SetFields("TerminalNo", CInt(arrJob(13)))
            objHistory.SetFields("ClerkNo", CLng(arrJob(1)))
            objHistory.SetFields("TrackType", CInt(arrJob(5)))
            objHistory.SetFields("TrackOffset", CLng(arrJob(6)))
            objHistory.SetFields("MediaNo", CLng(arrJob(10)))
            objHistory.SetFields("Adjusted", Val(arrJob(11)) <> 0)
            objHistory.SetFields("PrintCount", 0)
            Dim bOK As Boolean = objHistory.Update()
            objHistory.Close()
            If Not bOK Then Return Failed("Cannot Save Receipt " & szFileName & " " & objHistory.GetLastError.Description)
        End SyncLock
        Console.WriteLine("Receipt " & szFileName & " from terminal " & arrJob(13) & " kept, " & Val(arrJob(7)).ToString("0.00"))
        Return Done()
    End Function

    ''' <summary>
    ''' iCount codes of a kind from iMin to iMax that the master has not handed out since the kind's reset (each code
    ''' once, so two tills never give the same), in the format's item list.
    ''' </summary>
    Private Function RandomCodes(ByVal iCount As Integer, ByVal iMin As Integer, ByVal iMax As Integer, ByVal szType As String) As String()
        Dim arrCodes As New List(Of String)
        Dim objRandom As New Random
        SyncLock m_objLock
            If Not m_colRandomCodes.ContainsKey(szType) Then m_colRandomCodes.Add(szType, New List(Of Integer))
            Dim arrGiven As List(Of Integer) = m_colRandomCodes(szType)
            Do While arrCodes.Count < iCount
                If arrGiven.Count > iMax - iMin Then Return Failed("No " & szType & " Codes Left")
                Dim iCode As Integer = objRandom.Next(iMin, iMax + 1)
                If Not arrGiven.Contains(iCode) Then
                    arrGiven.Add(iCode)
                    arrCodes.Add(CStr(iCode))
                End If
            Loop
        End SyncLock
        Return Done(String.Join(cTCPClient2.ITEM_SEPARATOR, arrCodes))
    End Function

    ''' <summary>The reservations of a table in a state, as the till reads those it keeps itself.</summary>
    Private Function ReservationList(ByVal lTableNo As Long, ByVal eStatus As cReservationRec.eStatus) As String()
        Dim arrReservations As New List(Of cReservationRec)
        SyncLock m_objLock
            Dim objReservation As New cReservation
            If objReservation.FindReservation(lTableNo, eStatus, True) Then
                Do While Not objReservation.EOF
                    Dim objRec As New cReservationRec
                    objRec.InitFromDatabase(objReservation)
                    arrReservations.Add(objRec)
                    objReservation.MoveNext()
                Loop
            End If
            objReservation.Close()
        End SyncLock
        Return Done(cTCPClient2.Encode(arrReservations))
    End Function

    ''' <summary>A reservation saved (by its number; a new one when none has it) or deleted, as the till saves one it keeps itself.</summary>
    Private Function UpdateReservation(ByVal objRec As cReservationRec, ByVal bDelete As Boolean) As String()
        Dim bOK As Boolean
        SyncLock m_objLock
            Dim objReservation As New cReservation
            If bDelete Then
                bOK = objReservation.Open("DELETE FROM Reservations WHERE ID = @p0", False, objRec.m_lDataBaseID)
            Else
                If objReservation.FindByID(objRec.m_lDataBaseID, False) Then objReservation.Edit() Else objReservation.AddNew()
                objReservation.SetFields("Status", objRec.m_Status)
                objReservation.SetFields("CustomerName", objRec.m_szCustomerName)
                objReservation.SetFields("TableNo", objRec.m_TableNo)
                objReservation.SetFields("Covers", objRec.m_lCovers)
                bOK = objReservation.Update()
            End If
            objReservation.Close()
            If Not bOK Then Return Failed("Cannot Save Reservation " & objReservation.GetLastError.Description)
        End SyncLock
        Console.WriteLine("Table " & objRec.m_TableNo & " reservation " & If(bDelete, "deleted", "saved"))
        Return Done()
    End Function

#End Region

#Region "Waiting list, wastage book and images"

    ''' <summary>The parties of a seating area's waiting list, as the till keeps them in its WaitingList rows.</summary>
    Private Function WaitingList(ByVal iAreaNo As Integer) As String()
        Dim arrParties As New List(Of cWaitingList.cWaitingListRec)
        SyncLock m_objLock
            Dim objList As New cWaitingList
            If Not objList.Open("SELECT * FROM WaitingList WHERE AreaNo = @p0 ORDER BY ID", True, iAreaNo) Then Return Failed("Cannot Read Waiting List " & objList.GetLastError.Description)
            Do While Not objList.EOF
                Dim objRec As New cWaitingList.cWaitingListRec(objList.StringValue("GUID"))
                objRec.m_iAreaNo = objList.IntValue("AreaNo")
                objRec.m_iCovers = objList.IntValue("Covers")
                objRec.m_lPagerID = objList.LongValue("PagerID")
                objRec.m_lTableNo = objList.LongValue("TableNo")
                objRec.m_szBillNo = objList.StringValue("BillNo")
                objRec.m_szCustomerName = objList.StringValue("CustomerName")
                objRec.m_szNotes = objList.StringValue("Notes")
                objRec.m_szPhoneNo = objList.StringValue("PhoneNo")
                objRec.m_dtAdded = objList.DateValue("DateAdded")
                arrParties.Add(objRec)
                objList.MoveNext()
            Loop
            objList.Close()
        End SyncLock
        Return Done(cTCPClient2.Encode(arrParties))
    End Function

    ''' <summary>A party edited on the waiting list: its row is written again when this till holds it.</summary>
    Private Function UpdateWaitingList(ByVal objRec As cWaitingList.cWaitingListRec) As String()
        Dim bHeld As Boolean
        SyncLock m_objLock
            Dim objList As New cWaitingList
            bHeld = objList.Open("SELECT * FROM WaitingList WHERE GUID = @p0", True, objRec.m_szGUID) AndAlso Not objList.EOF
            objList.Close()
            If bHeld AndAlso Not objRec.SaveWithGUID() Then Return Failed("Cannot Save Party " & objRec.m_szGUID)
        End SyncLock
        If bHeld Then Console.WriteLine("Party " & objRec.m_szGUID & " saved on the waiting list")
        Return Done()
    End Function

    ''' <summary>A party taken off the waiting list: its row goes. The answer: "1" when this till held it.</summary>
    Private Function RemoveWaitingList(ByVal szGUID As String) As String()
        Dim bDeleted As Boolean
        SyncLock m_objLock
            Dim objList As New cWaitingList
            bDeleted = objList.Open("SELECT * FROM WaitingList WHERE GUID = @p0", True, szGUID) AndAlso Not objList.EOF
            If bDeleted AndAlso Not objList.Open("DELETE FROM WaitingList WHERE GUID = @p0", False, szGUID) Then Return Failed("Cannot Remove Party " & objList.GetLastError.Description)
            objList.Close()
        End SyncLock
        If bDeleted Then Console.WriteLine("Party " & szGUID & " taken off the waiting list")
        Return Done(If(bDeleted, "1", "0"))
    End Function

    ''' <summary>
    ''' The till's wastage book (its WastageBookHead rows, each with its WastageBookDet lines), as cTCPClient2.ReadWastage
    ''' reads it: each header, then its lines.
    ''' </summary>
    Private Function WastageBook() As String()
        Dim arrAnswer As New List(Of String)
        SyncLock m_objLock
            Dim objHeads As New cWastageBookHead
            If Not objHeads.Open("SELECT * FROM WastageBookHead ORDER BY ID", True) Then Return Failed("Cannot Read Wastage Book " & objHeads.GetLastError.Description)
            Do While Not objHeads.EOF
                Dim objHead As New cWastageBookHead.cWastageBookHeadRec
                objHead.m_dtBusdate = objHeads.DateValue("Busdate")
                objHead.m_lClerkID = objHeads.LongValue("ClerkID")
                objHead.m_lReasonCode = objHeads.LongValue("ReasonCode")
                objHead.m_szComments = objHeads.StringValue("Comments")
                objHead.m_szReasonDesc = objHeads.StringValue("ReasonDesc")
                Dim arrLines As New List(Of cWastageBookDet.cWastageBookDetRec)
                Dim objLines As New cWastageBookDet
                If objLines.Open("SELECT * FROM WastageBookDet WHERE HeaderID = @p0 ORDER BY ID", True, objHeads.GetID()) Then
                    Do While Not objLines.EOF
                        Dim objLine As New cWastageBookDet.cWastageBookDetRec
                        objLine.m_lID = objLines.LongValue("ID")
                        objLine.m_lHeaderID = objLines.LongValue("HeaderID")
                        objLine.m_lPluNo = objLines.LongValue("PluNo")
                        objLine.m_iModifierNo = objLines.IntValue("ModifierNo")
                        objLine.m_iPriceLevel = objLines.IntValue("PriceLevel")
                        objLine.m_szDescription = objLines.StringValue("Description")
                        objLine.m_dModifierFactor = objLines.DoubleValue("ModifierFactor")
                        objLine.m_dRetailPrice = objLines.DoubleValue("RetailPrice")
                        objLine.m_iQuantity = objLines.IntValue("Quantity")
                        objLine.m_dStockQty = objLines.DoubleValue("StockQty")
                        objLine.m_dWeight = objLines.DoubleValue("Weight")
                        objLine.m_dTotalValue = objLines.DoubleValue("TotalValue")
                        arrLines.Add(objLine)
                        objLines.MoveNext()
                    Loop
                End If
                objLines.Close()
                arrAnswer.Add(cTCPClient2.Encode(objHead))
                arrAnswer.Add(cTCPClient2.Encode(arrLines))
                objHeads.MoveNext()
            Loop
            objHeads.Close()
        End SyncLock
        Return Done(arrAnswer.ToArray())
    End Function

    ''' <summary>
    ''' The lines posted from the wastage book ("ID|Quantity", joined by ChrW(31)) taken off it: each line loses that quantity,
    ''' its row going when none is left, and a header whose lines have all gone goes too. The answer: the book left.
    ''' </summary>
    Private Function ResetWastage(ByVal szData As String) As String()
        SyncLock m_objLock
            Dim arrHeaders As New List(Of Long)
            For Each szLine As String In szData.Split(ChrW(31))
                Dim arrValues() As String = szLine.Split("|"c)
                Dim objLine As New cWastageBookDet
                If Not objLine.Open("SELECT * FROM WastageBookDet WHERE ID = @p0", False, CLng(arrValues(0))) OrElse objLine.EOF Then Continue For
                Dim lHeaderID As Long = objLine.LongValue("HeaderID")
                Dim iLeft As Integer = objLine.IntValue("Quantity") - CInt(arrValues(1))
                Dim bOK As Boolean
                If iLeft > 0 Then
                    objLine.Edit()
                    objLine.SetFields("Quantity", iLeft)
                    bOK = objLine.Update()
                Else
                    bOK = objLine.Open("DELETE FROM WastageBookDet WHERE ID = @p0", False, CLng(arrValues(0)))
                End If
                objLine.Close()
                If Not bOK Then Return Failed("Cannot Reset Wastage Line " & arrValues(0) & " " & objLine.GetLastError.Description)
                If Not arrHeaders.Contains(lHeaderID) Then arrHeaders.Add(lHeaderID)
            Next
            For Each lHeaderID As Long In arrHeaders
                Dim objHead As New cWastageBookHead
                If Not objHead.Open("DELETE FROM WastageBookHead WHERE ID = @p0 AND NOT EXISTS (SELECT ID FROM WastageBookDet WHERE HeaderID = @p0)", False, lHeaderID) Then
                    Return Failed("Cannot Reset Wastage Entry " & lHeaderID & " " & objHead.GetLastError.Description)
                End If
                objHead.Close()
            Next
            Console.WriteLine("Wastage book: " & szData.Split(ChrW(31)).Length & " lines posted")
            Return WastageBook()
        End SyncLock
    End Function

    ''' <summary>Every image of a kind goes from the folder the till reads that kind from (before a terminal sends its own).</summary>
    Private Function DeleteAllImages(ByVal eType As cImages.eImageType) As String()
        Dim szFolder As String = cImages.GetImagePath(m_szAppPath, eType)
        Dim iCount As Integer = 0
        If Directory.Exists(szFolder) Then
            For Each szFile As String In Directory.GetFiles(szFolder)
                File.Delete(szFile)
                iCount += 1
            Next
        End If
        Console.WriteLine(iCount & " images deleted from " & szFolder)
        Return Done()
    End Function

    ''' <summary>An image a terminal sent (its name and its bytes, szBase64) kept in the folder the till reads that kind from.</summary>
    Private Function SaveImage(ByVal eType As cImages.eImageType, ByVal szFileName As String, ByVal szBase64 As String) As String()
        Dim szFolder As String = cImages.GetImagePath(m_szAppPath, eType)
        Directory.CreateDirectory(szFolder)
        File.WriteAllBytes(szFolder & Path.GetFileName(szFileName), Convert.FromBase64String(szBase64))
        Console.WriteLine("Image " & Path.GetFileName(szFileName) & " kept in " & szFolder)
        Return Done()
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

#Region "Tracks on the master"

    ''' <summary>
    ''' The master's tracks of a kind (the table plan's and the track lists' open tables and tabs), as the till lists
    ''' its own (GetLocalTracksList): of the location, number (below 1 any) and training, suspended sales only when
    ''' asked, each with its sale's figures and no engineer's track; each marked sent from the master, not local to
    ''' the till that asks. bInfo: training and live mixed, as the till's track info reads them.
    ''' </summary>
    Private Function TracksList(ByVal lLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal bSuspended As Boolean,
                                ByVal bTraining As Boolean, ByVal bInLocationOnly As Boolean, ByVal bInfo As Boolean) As String()
        Dim arrTracks As New List(Of cTrackMasterRec)
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(False, lLocation, eType, If(lOffset < 1, -1, lOffset), -1, False, bSuspended, bTraining, bInLocationOnly, bInfo)
            If objFind.m_bError Then Return Failed(objFind.m_szError)
            Do While Not objTracks.EOF
                Dim objRec As New cTrackMasterRec
                objRec.InitFromDatabase(objTracks)
                Dim objTrans As cTransaction = cTransaction.Deserialize(objRec.GetTrackPath(m_szAppPath))
                If objTrans IsNot Nothing Then objRec.InitFromTrans(objTrans, 0)
                objRec.m_bSentFromMaster = True
                objRec.m_bLocal = False
                If Not objRec.IsEngineerTrack Then arrTracks.Add(objRec)
                objTracks.MoveNext()
            Loop
            objTracks.Close()
        End SyncLock
        Return Done(cTCPClient2.Encode(arrTracks))
    End Function

    ''' <summary>A track's file (its sale as the master holds it).</summary>
    Private Function TrackFile(ByVal szFileName As String) As String()
        Dim szFile As String = New cTrackMasterRec With {.m_szFileName = szFileName}.GetTrackPath(m_szAppPath)
        If Not File.Exists(szFile) Then Return Failed("File: " & szFile & " Not Found")
        Return Done(cTCPClient2.Encode(File.ReadAllBytes(szFile)))
    End Function

    ''' <summary>
    ''' A table moved on the table plan, as the till moves one it holds: a track open on no terminal and locked to no
    ''' other clerk takes the new number, unless a track of its kind, bill and location has that number. The answer:
    ''' its code, the result (what was sent to the kitchen) and the sale.
    ''' </summary>
    Private Function MoveTrack(ByVal szFileName As String, ByVal lNewOffset As Long, ByVal lClerkID As Long) As String()
        Dim objResult As New cTCPClient2.TrackResult
        objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.FAIL
        objResult.szFileName = szFileName
        objResult.szError = String.Empty
        Dim szFile As String = New cTrackMasterRec With {.m_szFileName = szFileName}.GetTrackPath(m_szAppPath)
        Dim objTrans As cTransaction = Nothing
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szFileName, False, False)
            If objFind.m_bError Then
                objResult.szError = objFind.m_szError
            ElseIf Not objFind.m_bFound Then
                objResult.szError = "Track Not Found"
            ElseIf objTracks.TrackInUse(0, lClerkID) > 0 OrElse objTracks.TrackLockedToClerk(lClerkID, 0) > 0 Then
                objResult.szError = "Track Is Locked"
            Else
                objTrans = cTransaction.Deserialize(szFile)
                Dim objDest As New cTrackingMaster
                If objTrans Is Nothing Then
                    objResult.szError = "Cannot De-Serialize Remote Track"
                ElseIf objDest.FindTrack(True, objTracks.LongValue("Location"), objTrans.TrackType, lNewOffset, objTracks.LongValue("BillNo"), False, False, objTrans.TrainingTrack, True, False, -1).m_bFound OrElse objDest.GetLastError.Description.Length > 0 Then
                    objResult.szError = "Destination Table Has Items"
                Else
                    objTrans.Offset = lNewOffset
                    objTracks.Edit()
                    objTracks.SetFields("Offset", lNewOffset)
                    If objTrans.Serialize(szFile, objResult.szError) > 0 AndAlso objTracks.Update() Then
                        objResult.eReturn = cTCPClient2.eNumTrackResultReturnCodes.SUCESS
                        objResult.szSentToKPs = objTrans.SentToKPs
                        objResult.szSentToKVs = objTrans.SentToKVs
                        objResult.TrackDescription = objTrans.TrackDescription
                    ElseIf objResult.szError.Length = 0 Then
                        objResult.szError = "Cannot Update TrackMaster Database " & objTracks.GetLastError.Description
                    End If
                End If
                objDest.Close()
            End If
            objTracks.Close()
        End SyncLock
        If objResult.eReturn <> cTCPClient2.eNumTrackResultReturnCodes.SUCESS Then
            Console.WriteLine("Move " & szFileName & ": " & objResult.szError)
            Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult))
        End If
        Console.WriteLine(objResult.TrackDescription & " moved")
        Return Done(CStr(CInt(objResult.eReturn)), cTCPClient2.Encode(objResult), cTCPClient2.Encode(File.ReadAllBytes(szFile)))
    End Function

    ''' <summary>Change Track Owner on a track the master holds: its sale and its row take the new owner.</summary>
    Private Function SetTrackOwner(ByVal szFileName As String, ByVal lNewOwner As Long) As String()
        SyncLock m_objLock
            Dim szFile As String = New cTrackMasterRec With {.m_szFileName = szFileName}.GetTrackPath(m_szAppPath)
            Dim szError As String = String.Empty
            Dim objTrans As cTransaction = cTransaction.Deserialize(szFile, False, szError)
            If objTrans Is Nothing Then Return Failed("Failed To Find Track File " & szError)
            objTrans.FirstClerkSoldItem = lNewOwner
            If objTrans.Serialize(szFile, szError) = 0 Then Return Failed(szError)
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szFileName, False, False)
            If Not objFind.m_bFound Then Return Failed("Failed To Find Track " & objFind.m_szError)
            objTracks.Edit()
            objTracks.SetFields("FirstClerkSoldItem", lNewOwner)
            Dim bOK As Boolean = objTracks.Update()
            objTracks.Close()
            If Not bOK Then Return Failed("Failed To Update Track " & objTracks.GetLastError.Description)
        End SyncLock
        Console.WriteLine("Track " & szFileName & " owned by clerk " & lNewOwner)
        Return Done()
    End Function

    ''' <summary>A track's clerk lock (0 none), in its row and in its sale, as the till sets one it holds.</summary>
    Private Function EditClerkLock(ByVal szFileName As String, ByVal lClerkToLock As Long) As String()
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szFileName, False, False)
            If Not objFind.m_bFound Then Return Failed("Track " & szFileName & " Not Found " & objFind.m_szError)
            Dim bOK As Boolean = SetClerkLock(objTracks, lClerkToLock)
            objTracks.Close()
            If Not bOK Then Return Failed("Cannot Lock Track " & szFileName & " " & objTracks.GetLastError.Description)
        End SyncLock
        Console.WriteLine("Track " & szFileName & " locked to clerk " & lClerkToLock)
        Return Done()
    End Function

    ''' <summary>The current row's clerk lock, then its sale's (a file that can't be read keeps the row's change).</summary>
    Private Function SetClerkLock(ByVal objTracks As cTrackingMaster, ByVal lClerkToLock As Long) As Boolean
        objTracks.Edit()
        objTracks.SetFields("LockedToClerk", lClerkToLock)
        If Not objTracks.Update() Then Return False
        Dim szFile As String = New cTrackMasterRec With {.m_szFileName = objTracks.StringValue("TrackFileName")}.GetTrackPath(m_szAppPath)
        Dim objTrans As cTransaction = cTransaction.Deserialize(szFile)
        If objTrans Is Nothing Then Return True
        objTrans.LockedToClerk = lClerkToLock
        Return objTrans.Serialize(szFile) > 0
    End Function

    ''' <summary>Clear All Tracks: every track the master holds (live or backup), its file and its row, goes.</summary>
    Private Function ClearAllTracks() As String()
        Dim arrTracks As New List(Of cTrackMasterRec)
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            If objTracks.FindAllTracks(False, False, True) Then
                Do While Not objTracks.EOF
                    Dim objRec As New cTrackMasterRec
                    objRec.InitFromDatabase(objTracks)
                    arrTracks.Add(objRec)
                    objTracks.MoveNext()
                Loop
            End If
            objTracks.Close()
            For Each objRec As cTrackMasterRec In arrTracks
                objRec.DeleteTrack(m_szAppPath, Nothing)
            Next
        End SyncLock
        Console.WriteLine(arrTracks.Count & " tracks cleared")
        Return Done()
    End Function

    ''' <summary>
    ''' The tracks' terminal locks go (the one track named, else every one), their clerk locks too when asked: the
    ''' track is open on no terminal, as the till frees a track it holds.
    ''' </summary>
    Private Function ResetTrackLocks(ByVal szFileName As String, ByVal bClerkLocks As Boolean) As String()
        Dim iCount As Integer = 0
        SyncLock m_objLock
            Dim objTracks As New cTrackingMaster
            Dim bFound As Boolean
            If szFileName.Length > 0 Then
                Dim objFind As cTrackingMaster.cFindTrackResult = objTracks.FindTrack(True, szFileName, False, False)
                If Not objFind.m_bFound Then Return Failed("Track " & szFileName & " Not Found " & objFind.m_szError)
                bFound = True
            Else
                bFound = objTracks.FindAllTracks(False, False, False)
            End If
            Do While bFound AndAlso Not objTracks.EOF
                objTracks.Edit()
                objTracks.SetFields("OnEcr", 0)
                If Not objTracks.Update() OrElse (bClerkLocks AndAlso objTracks.LongValue("LockedToClerk") <> 0 AndAlso Not SetClerkLock(objTracks, 0)) Then
                    Return Failed("Cannot Reset Track Locks " & objTracks.GetLastError.Description)
                End If
                iCount += 1
                objTracks.MoveNext()
            Loop
            objTracks.Close()
        End SyncLock
        Console.WriteLine(iCount & " track locks reset")
        Return Done()
    End Function

    ''' <summary>
    ''' Store To Next Table Or Tab with the master: the sale (szBase64) takes the master's next free number of the
    ''' new kind and is stored there as StoreTrack stores one. The answer: its code and the number.
    ''' </summary>
    Private Function MakeTrackNextTableOrTab(ByVal lClerkID As Long, ByVal iLocation As Integer, ByVal eNewType As cTransaction.eTrackType, ByVal szBase64 As String) As String()
        Dim objTrans As cTransaction = SentTrack(szBase64)
        SyncLock m_objLock
            Dim lSeqNo As Long = New cTCPSession(m_szAppPath, Nothing, False, False, Nothing).NextTabTableSequenceNo(eNewType)
            objTrans.TrackType = eNewType
            objTrans.Offset = lSeqNo
            Dim arrStored() As String = StoreTrack(lClerkID, iLocation, False, objTrans)
            If arrStored(0) <> "0" Then Return arrStored
            Return Done(CStr(CInt(cTCPClient2.cStoreTrackResult.eNumErrorCodes.eOK)), CStr(lSeqNo))
        End SyncLock
    End Function

#End Region

End Module
