' Rolls the ECR's business date forward and carries out related end-of-day work for cEposEngine.
' CheckBusDate is the periodic entry point: it throttles itself with BUSDATECHECK_SECONDS and
' calls CheckBusDateProcess. CheckBusDateProcess gets the due business dates from GetBusDates, may
' resync the clock and recompute them, and honours an optional delay held in m_objEODDelayRec
' before it calls DoEndOfDayProc and LogEOD. Other private routines download themes, write open
' tracks into command files, purge web orders and reset kitchen video monitors. These routines
' share state through gblOptions, cGlobalOptions, cGlobalFlags and the engine's timer and delay
' fields.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.cRecordset
Imports EposComms
Imports CustomControl.CustomTextbox

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Downloads theme templates through the file-import web service and saves each one as a theme
    ''' under the app path. It first requests the set for an empty company code, then, if a company
    ''' code is configured, the company's own set. The company request is made only when the first
    ''' reply is non-null. Templates that are null or have no lines are skipped.
    ''' </summary>
    Private Sub GetThemes()
        Dim objGetFile As cEPOSFileImportRequests
        Dim objReply As cEPOSFileImportRequests.GetTemplatesResult
        Dim objTheme As cThemes.cThemeRec

        ' The request object is built from the global company, location and web-service
        ' credentials, plus this ECR, the app path, the version and the proxy details.
        objGetFile = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, _
                                                 cGlobalOptions.GetOption.LocationCode, _
                                                 cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                                                 gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        objReply = objGetFile.GetTemplates(String.Empty, 20)
        If objReply IsNot Nothing Then
            If objReply.m_arrTemplates IsNot Nothing Then
                For Each tmpTemplate As cEPOSFileImportRequests.WebTemplate In objReply.m_arrTemplates
                    If tmpTemplate IsNot Nothing Then
                        If tmpTemplate.m_szTemplateLine IsNot Nothing AndAlso tmpTemplate.m_szTemplateLine.Length > 0 Then
                            objTheme = New cThemes.cThemeRec()
                            objTheme.GUID = tmpTemplate.m_szGUID
                            ' Each template line is appended in order to the theme record before
                            ' SaveTheme writes it out.
                            For Each szThmLine As String In tmpTemplate.m_szTemplateLine
                                objTheme.AddLine(szThmLine)
                            Next
                            objTheme.SaveTheme(gblOptions.szAppPath)
                        End If
                    End If
                Next
            End If
            If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then       'Company level themes are optional
                ' Same handling as the first pass, applied to the company-specific templates,
                ' which are saved after the first set.
                objReply = objGetFile.GetTemplates(cGlobalOptions.GetOption.CompanyCode, 20)
                If objReply IsNot Nothing Then
                    If objReply.m_arrTemplates IsNot Nothing Then
                        For Each tmpTemplate As cEPOSFileImportRequests.WebTemplate In objReply.m_arrTemplates
                            If tmpTemplate IsNot Nothing Then
                                If tmpTemplate.m_szTemplateLine IsNot Nothing AndAlso tmpTemplate.m_szTemplateLine.Length > 0 Then
                                    objTheme = New cThemes.cThemeRec()
                                    objTheme.GUID = tmpTemplate.m_szGUID
                                    For Each szThmLine As String In tmpTemplate.m_szTemplateLine
                                        objTheme.AddLine(szThmLine)
                                    Next
                                    objTheme.SaveTheme(gblOptions.szAppPath)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' Dispose is reached on every normal path, including when the first reply is Nothing.
        objGetFile.Dispose()
        objGetFile = Nothing
    End Sub

    ''' <summary>
    ''' Writes a HostDataDump command file listing the open tracks for this ECR. For tracks whose
    ''' saved transaction has items, it also writes a PoleStatus command file with one line per
    ''' consolidated item. Returns True only when the HostDataDump file opened. A null ECR, or an
    ''' EcrNo of zero or less, writes no file and returns False.
    ''' </summary>
    Private Function SendOpenTracksToStockNetAtEOD(ByVal dtBusDate As DateTime, ByVal objThisEcr As cECRRec) As Boolean
        Dim objTracking As New cTrackingMaster
        Dim objFile As cPosLinkCommandFile = Nothing
        Dim iEcrRefNo As Integer
        Dim bOk As Boolean = False
        Dim objTrackMaster As cTrackMasterRec
        ' Read once and passed to every track reply line.
        Dim bSendFiles As Boolean = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendFilesToMaster)
        Dim objFileTO As cPosLinkCommandFile = Nothing
        Dim bFileTOOpen As Boolean
        Dim arrTracks As ArrayList

        If objThisEcr IsNot Nothing Then
            iEcrRefNo = objThisEcr.EcrNo
            ' On a non-master ECR, non-local tracks are collected and deleted before the reporting
            ' pass below scans the tracks again.
            If objThisEcr.IsMaster = False Then
                arrTracks = New ArrayList()
                If objTracking.FindAllTracks(False, False, True) Then
                    While objTracking.EOF = False
                        objTrackMaster = New cTrackMasterRec()
                        objTrackMaster.InitFromDatabase(objTracking)
                        If objTrackMaster.m_bLocal = False Then
                            arrTracks.Add(objTrackMaster)    'Get a list of files that need to be deleted and delete them after this process
                        End If
                        objTracking.MoveNext()
                    End While
                End If
                ' Deletion starts only after the scan has finished and the recordset is closed, so
                ' the loop never deletes while it is iterating.
                objTracking.Close()
                If arrTracks.Count > 0 Then
                    For Each objTrackMaster In arrTracks
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ProgressLog, "Delete Track Type: " & objTrackMaster.TrackTypeString & " GUID: " & objTrackMaster.FileName & " In SendOpenTracksToStockNet", cLog.SeverityLevel.Information)
                        objTrackMaster.DeleteTrack(gblOptions.szAppPath, objThisEcr)
                    Next
                End If
            End If
        End If

        If iEcrRefNo > 0 Then
            ' The HostDataDump file is stamped with this ECR number, the business date passed in
            ' and the current session.
            objFile = New cPosLinkCommandFile(gblOptions.szAppPath, iEcrRefNo, dtBusDate, cPosLinkCommandFile.eNumPosLinkCommands.HostDataDump, objThisEcr, GetCurrentSession)
            bOk = objFile.Open()
            If bOk Then
                ' Each valid open track is read back as a serialized transaction from its track
                ' path. A track that does not deserialize adds no line.
                If objTracking.FindAllTracks(False, False, True) Then
                    While objTracking.EOF = False
                        objTrackMaster = New cTrackMasterRec()
                        objTrackMaster.InitFromDatabase(objTracking)
                        If objTrackMaster.ValidOpenTrack Then
                            Dim szTrackName As String = objTrackMaster.GetTrackPath(gblOptions.szAppPath)
                            Dim bDeleteAfterReading As Boolean = False
                            Dim szTranGuid As String = vbNullString
                            Dim objLiveTran As cTransaction = cTransaction.Deserialize(szTrackName, bDeleteAfterReading, szTranGuid)
                            If objLiveTran IsNot Nothing Then
                                Dim dtFirstBusDate As DateTime = objLiveTran.FirstBusinessDate
                                ' The reply line uses the transaction's first business date, not
                                ' dtBusDate, so a track opened on an earlier day reports that
                                ' earlier day.
                                Dim szReply1 As String = objTrackMaster.StockNetReplyString(iEcrRefNo, dtFirstBusDate, bSendFiles)
                                objFile.AddLine(szReply1)
                                Dim arrItems As SortedList(Of Integer, cTransItem) = objLiveTran.ConsolidatedItems(False)
                                If arrItems IsNot Nothing AndAlso arrItems.Count > 0 Then
                                    ' The PoleStatus file is created lazily, on the first
                                    ' transaction that has items, and Open is tried only once. If
                                    ' that open fails, bFileTOOpen stays False and the item lines
                                    ' of all later tracks are skipped as well.
                                    If objFileTO Is Nothing Then
                                        objFileTO = New cPosLinkCommandFile(gblOptions.szAppPath, iEcrRefNo, dtBusDate, cPosLinkCommandFile.eNumPosLinkCommands.PoleStatus, objThisEcr, GetCurrentSession)
                                        bFileTOOpen = objFileTO.Open()
                                    End If
                                    If bFileTOOpen Then
                                        For Each objItem As cTransItem In arrItems.Values
                                            ' Each item line is tagged with the owning
                                            ' transaction's GUID.
                                            objFileTO.AddLine(objItem.StockNetReplyString(objLiveTran.TransactionGUID))
                                        Next
                                    End If
                                End If
                            End If
                        End If
                        objTracking.MoveNext()
                    End While
                Else
                    ' When the track query finds nothing, one line built from an empty track
                    ' record and dtBusDate is written, so the HostDataDump file still has content.
                    objTrackMaster = New cTrackMasterRec()
                    Dim szReply As String = objTrackMaster.StockNetReplyString(iEcrRefNo, dtBusDate, bSendFiles)
                    objFile.AddLine(szReply)
                End If

                objTracking.Close()
            End If

            ' The main file is closed even when Open failed. The PoleStatus file is closed only if
            ' it was ever created.
            objFile.Close()
            objFile = Nothing

            If objFileTO IsNot Nothing Then
                objFileTO.Close()
                objFileTO = Nothing
            End If
        End If

        Return bOk
    End Function

    ''' <summary>
    ''' Stamps m_dtLastCheckBusDate_Thread on every call. When the business-date timer is due, it
    ''' runs CheckBusDateProcess unattended, with no label and bFromBoot False, then schedules the
    ''' next check BUSDATECHECK_SECONDS later.
    ''' </summary>
    Public Sub CheckBusDate()
        m_dtLastCheckBusDate_Thread = DateTime.Now
        If TimerSecondsNowDue(m_objNextBusDateCheck, BUSDATECHECK_SECONDS) Then
            Dim objLabel As Label = Nothing
            Dim bFromBoot As Boolean = False
            Dim objPosKeyEventArgs As New PosLinkKeyEventArgs()
            CheckBusDateProcess(objLabel, bFromBoot, objPosKeyEventArgs, True, gblOptions.objRearDisplay, gblOptions.cThisECR)
            ' This rescheduling also follows the early exits in CheckBusDateProcess, which set the
            ' same next-check time themselves.
            m_objNextBusDateCheck = DateTime.Now.AddSeconds(BUSDATECHECK_SECONDS)
        End If
    End Sub

    ''' <summary>
    ''' Returns every business date that is due to close, oldest first, starting from the ECR's
    ''' current business date at the configured start time. An empty list means no rollover is due.
    ''' The log type chooses where each added date is recorded.
    ''' </summary>
    Private Function GetBusDates(ByVal eLog As cLog.eLogType) As ArrayList
        Dim dtCurrentBusDate As DateTime = MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, cGlobalOptions.GetOption.BusDayStartHour, cGlobalOptions.GetOption.BusDayStartMin, 0)
        ' Now is rebuilt from its parts down to seconds, so any sub-second part is dropped before
        ' the comparison.
        Dim dtNow As DateTime = MakeDate(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second)

        Dim arrBusDates As New ArrayList
        Dim dtNextBusDate As DateTime
        Do    'To handle the case when the server/firebird has been offline with possible for large offset.
            ' With a start hour after midday, date D closes at D plus the start time; otherwise it
            ' closes at D+1 plus the start time. Example with a 06:00 start, no stagger, business
            ' date the 10th and now the 12th at 08:00: the 10th closes at 06:00 on the 11th and
            ' the 11th at 06:00 on the 12th, both passed. The 12th closes at 06:00 on the 13th, so
            ' the list is the 10th and the 11th.
            If cGlobalOptions.GetOption.BusDayStartHour > 12 Then
                dtNextBusDate = dtCurrentBusDate
            Else
                dtNextBusDate = dtCurrentBusDate.AddDays(1)
            End If
            ' A non-zero m_iStaggerDayMin shifts every close time by that many minutes; a negative
            ' value moves it earlier.
            If m_iStaggerDayMin <> 0 Then
                dtNextBusDate = dtNextBusDate.AddMinutes(m_iStaggerDayMin)
            End If
            ' A date closes once now equals or passes its close time, and the loop continues for
            ' as many days as the ECR is behind.
            If Date.Compare(dtNow, dtNextBusDate) < 0 Then Exit Do

            cLog.Log(gblOptions.szAppPath, eLog, "In GetBusDates Adding Date: " & FormatDateString(dtCurrentBusDate, True) & " Because " & FormatDateTime(dtNow) & " >= " & FormatDateTime(dtNextBusDate))

            arrBusDates.Add(dtCurrentBusDate)
            ' Only the day advances; the start hour and minute in dtCurrentBusDate stay the same.
            dtCurrentBusDate = dtCurrentBusDate.AddDays(1)
        Loop

        Return arrBusDates
    End Function

    ''' <summary>
    ''' Rolls the business date forward when GetBusDates reports due dates. It runs DoEndOfDayProc
    ''' for the current business date first, and, when the latest due date differs, logs the days in
    ''' between and runs it again for that latest date. When nothing is due, it updates the label
    ''' and warns about a business date that is far from the clock.
    ''' </summary>
    Public Sub CheckBusDateProcess( _
ByRef objLabel As Label, _
ByVal bFromBoot As Boolean, _
ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
ByVal bUnattended As Boolean, _
ByRef objRearDisplay As cRearDisplay, _
ByRef objThisECR As cECRRec _
)

        'We add the bFromBoot value so this is only set when the application is coming up. We don't want every single peice of code to check the time regularly
        Dim arrBusDates As ArrayList
        If FileExists(gblOptions.szAppPath & "ManualEOD.txt") = False Then 'Don't check bus date if there are ManualEOD process in progress

            arrBusDates = GetBusDates(cLog.eLogType.TransactionLog)
            ' When dates are due and the SyncTime flag is set, the clock is resynchronised and the
            ' list is recomputed from the new time, so a wrong clock alone does not start end of
            ' day. The recomputation passes eLogType.None.
            If arrBusDates.Count > 0 AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SyncTime) Then
                SyncTime(True)

                arrBusDates = GetBusDates(cLog.eLogType.None)
            End If

            If arrBusDates.Count > 0 Then
                ' With SQL Server as the database, end of day waits for the SQLEXPRESS Windows
                ' service to start before it continues.
                If cRecordset.DatabaseType = cRecordset.eDatabase.eSQLServer Then 'Wait for MS SQL to start
                    Dim objWinService As New cWindowsService("MSSQL$SQLEXPRESS", "", "", "")
                    objWinService.WaitForStart()
                End If

                Dim dtCurrentBusDate As DateTime = MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, cGlobalOptions.GetOption.BusDayStartHour, cGlobalOptions.GetOption.BusDayStartMin, 0)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.TransactionLog, "In CheckBusDateProcess Got " & arrBusDates.Count & " BusDateStartHour = " & cGlobalOptions.GetOption.BusDayStartHour & " Current BusDate = " & dtCurrentBusDate.Year & "/" & dtCurrentBusDate.Month & "/" & dtCurrentBusDate.Day & " " & dtCurrentBusDate.Hour & ":" & dtCurrentBusDate.Minute & ":" & dtCurrentBusDate.Second)

                ' dtNewBusDate is the last list entry, the latest due date; when only one date is
                ' due, it equals the current business date.
                Dim dtNewBusDate As DateTime = CType(arrBusDates.Item(arrBusDates.Count - 1), DateTime)
                ' The first time a new target date is seen with DelayEODUntilEOSHours above zero,
                ' a delay is set for that date and the method returns. Later calls return while
                ' the delay is unexpired and fall through to end of day once it has expired. If
                ' the option is zero while a delay is active, the delay is reset and end of day
                ' proceeds at once.
                If m_objEODDelayRec.m_bInDelay Then
                    If cGlobalOptions.GetOption.DelayEODUntilEOSHours > 0 Then
                        If Date.Now < m_objEODDelayRec.m_dtDelayExpire Then   'Have we timed out yet
                            ' The next check is pushed a full interval ahead before returning.
                            m_objNextBusDateCheck = DateTime.Now.AddSeconds(BUSDATECHECK_SECONDS)
                            Exit Sub
                            'If not then end of the sub
                        End If
                    Else    'just reset the flag
                        m_objEODDelayRec.ResetDelay()
                    End If
                Else     'Not in delay
                    ' A delay date equal to dtNewBusDate means a delay for this date has already
                    ' been used, so no new delay is set.
                    If cGlobalOptions.GetOption.DelayEODUntilEOSHours > 0 AndAlso Date.Compare(m_objEODDelayRec.m_dtDelayDate, dtNewBusDate) <> 0 Then
                        m_objEODDelayRec.SetDelay(cGlobalOptions.GetOption.DelayEODUntilEOSHours, dtNewBusDate)
                        m_objNextBusDateCheck = DateTime.Now.AddSeconds(BUSDATECHECK_SECONDS)
                        Exit Sub
                    End If
                End If

                ' This first call passes the current business date with the flag False; the second
                ' call, below, passes the latest due date with True.
                DoEndOfDayProc(objLabel, gblOptions.objCurrentTransaction, bFromBoot, dtCurrentBusDate, False, Nothing, objKeyEventArgs, bUnattended, False, objRearDisplay, GetCurrentSession(), objThisECR)

                Dim bDoAutoEOD As Boolean = False
                ' Example: with due dates the 10th, 11th and 12th and a current date of the 10th,
                ' DoEndOfDayProc runs for the 10th, LogEOD runs for the 11th only, then
                ' DoEndOfDayProc runs for the 12th.
                If Date.Compare(dtCurrentBusDate, dtNewBusDate) <> 0 Then
                    bDoAutoEOD = True
                End If
                If bDoAutoEOD Then
                    If FileExists(gblOptions.szAppPath & "ManualEOD.txt") = False AndAlso arrBusDates.Count < 366 Then  'Don't log EOD if there are ManualEOD process in progress
                        ' To avoiding creating log for thousands of days when Epos has been offline for a long time.
                        For Each dtLogBusDate As DateTime In arrBusDates
                            'Log EOD for all previous days except the last. This is not done for current day, will be logged when end of day is closed
                            If Date.Compare(dtLogBusDate, dtNewBusDate) <> 0 AndAlso Date.Compare(dtLogBusDate, dtCurrentBusDate) <> 0 Then
                                ' These intermediate days are logged with no clerk, zero totals
                                ' and the current session.
                                LogEOD(dtLogBusDate, Nothing, 0, 0, GetCurrentSession())
                            End If
                        Next
                    End If

                    DoEndOfDayProc(objLabel, gblOptions.objCurrentTransaction, bFromBoot, dtNewBusDate, False, Nothing, objKeyEventArgs, bUnattended, True, objRearDisplay, GetCurrentSession(), objThisECR)
                End If
                ' The logged date is read from the ECR record, not from the local date variables.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.TransactionLog, "Out CheckBusDateProcess New Bus Date: " & FormatDateString(gblOptions.cThisECR.BusinessDate, True))

            Else
                UpdateControlText(objLabel, "Current Business Date OK")

                Try     'Bus date is lower than current when setting the labeltext
                    Dim dtCurrentBusDate As DateTime = MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, cGlobalOptions.GetOption.BusDayStartHour, cGlobalOptions.GetOption.BusDayStartMin, 0)
                    Dim dtNow As DateTime = MakeDate(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second)
                    ' The gap is taken as an absolute number of days. Example: a business date of
                    ' the 10th at 06:00 and a clock at the 5th at 10:00 give about 4.8 days, which
                    ' is over the limit of 3.
                    Dim ts As TimeSpan = dtCurrentBusDate - dtNow
                    Dim dDays As Double = ts.TotalDays
                    If dDays < 0 Then dDays *= -1
                    If dDays > 3 Then                 'Ecr Most likely has a Major error in time. come up with an error message here.
                        ' Only the day of the month is stored, so the warning shows at most once
                        ' per calendar day, and it never shows in unattended runs.
                        If m_iLastIncorrectBusDateErrorDay <> Date.Now.Day Then    'Only pop the message up once a day
                            m_iLastIncorrectBusDateErrorDay = Date.Now.Day
                            If bUnattended = False Then
                                SafeShowMsgBox(cUsrTxt.Txt("Business Date Error"), cUsrTxt.Txt("Please Check Your Business Date/Ecr Time As It Looks Incorrect"), eDefaultButtonTimeout.SomeUserInput, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception in this check goes to DoAssert and does not propagate to the
                    ' caller.
                    cEngineBase.DoAssert(ex)
                End Try
            End If

        End If
    End Sub


    ''' <summary>
    ''' Purges web orders in two passes: first each order with a processing-complete status, then
    ''' each order whose delivery date is more than seven days before dtBusDate. In each pass, the
    ''' detail, payment, adjustment, receipt-text and KP-text rows are deleted per Customer and
    ''' OrderNo while the header query is open. The headers themselves are deleted by ID only after
    ''' that query is closed.
    ''' </summary>
    Private Sub ClearCompleteWebOrders(ByVal dtBusDate As DateTime)
        Dim objOrder As New cWebOrdersHead
        Dim arrDbIDs As New ArrayList
        Dim dtDeliveredBefore As DateTime
        Dim bOk As Boolean

        arrDbIDs.Clear()
        bOk = False
        ' Opening the header query is tried up to five times. If every attempt fails, the ID list
        ' stays empty and no header is deleted.
        For iRetry As Integer = 1 To 5
            If objOrder.Open("Select * From WebOrdersHeader Where OrderStatus=" & cWebOrdersHead.eWebOrderStatus.eProcessingComplete, False) Then
                bOk = True
                While objOrder.EOF = False
                    arrDbIDs.Add(objOrder.LongValue("ID"))

                    Dim objDetail As cRecordset = New cWebOrdersDetail
                    objDetail.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objDetail.Close()

                    Dim objPayments As cRecordset = New cWebOrdersPayments
                    objPayments.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objPayments.Close()

                    Dim objAdjust As cRecordset = New cWebOrdersAdjustments
                    objAdjust.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objAdjust.Close()

                    Dim objReceipt As cRecordset = New cWebOrdersReceiptText
                    objReceipt.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objReceipt.Close()

                    Dim objKP As cRecordset = New cWebOrdersKPText
                    objKP.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objKP.Close()

                    objOrder.MoveNext()
                End While
            End If
            objOrder.Close()
            If bOk Then Exit For
        Next

        ' Headers are deleted one at a time by their collected ID, after the recordset is closed,
        ' so the open query is never changed while it is being walked.
        For Each lngDbID As Long In arrDbIDs
            objOrder.DeleteALL("ID=" & lngDbID)
        Next
        ' The list is cleared so the second pass deletes only the headers it collects itself.
        arrDbIDs.Clear()

        ' Example: a business date of the 20th gives a cutoff of the 13th, so orders with a
        ' delivery date before the 13th are removed, whatever their status.
        dtDeliveredBefore = dtBusDate.AddDays(-7)
        bOk = False
        For iRetry As Integer = 1 To 5
            If objOrder.Open("Select * From WebOrdersHeader Where DeliveryDate < " & MakeSqlDate(dtDeliveredBefore, True), False) Then
                bOk = True
                While objOrder.EOF = False
                    arrDbIDs.Add(objOrder.LongValue("ID"))

                    ' In this pass all child rows are removed before the header.
                    Dim objDetail As cRecordset = New cWebOrdersDetail
                    objDetail.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objDetail.Close()

                    Dim objPayments As cRecordset = New cWebOrdersPayments
                    objPayments.DeleteALL("Customer=" & objOrder.LongValue("Customer") & " AND OrderNo=" & objOrder.LongValue("OrderNo"))
                    objPayments.Close()

                    Dim objAdjust As cRecordset = New cWebOrdersAdjustments
                    objAdjust.DeleteALL("Customer=@p0 AND OrderNo=@p1", objOrder.LongValue("Customer"), objOrder.LongValue("OrderNo"))
                    objAdjust.Close()

                    Dim objReceipt As cRecordset = New cWebOrdersReceiptText
                    objReceipt.DeleteALL("Customer=@p0 AND OrderNo=@p1", objOrder.LongValue("Customer"), objOrder.LongValue("OrderNo"))
                    objReceipt.Close()

                    Dim objKP As cRecordset = New cWebOrdersKPText
                    objKP.DeleteALL("Customer=@p0 AND OrderNo=@p1", objOrder.LongValue("Customer"), objOrder.LongValue("OrderNo"))
                    objKP.Close()

                    objOrder.MoveNext()
                End While
            End If
            objOrder.Close()
            If bOk Then Exit For
        Next

        For Each lngDbID As Long In arrDbIDs
            objOrder.DeleteALL("ID=" & lngDbID)
        Next
    End Sub

    ''' <summary>
    ''' Sends a business-date reset to each cached kitchen video monitor that has an IP address and
    ''' is an XTria model; other models are skipped. One TCP client and one placeholder ECR record
    ''' are shared by all monitors, with the record's ECR number set to 0 and its IP replaced for
    ''' each monitor.
    ''' </summary>
    Private Sub ResetKVMonitors(ByVal dtCurrentBusDate As DateTime)
        Dim objKV As New cKitchenVideo
        Dim hashKV As Hashtable = objKV.GetCache
        Dim hashEntry As DictionaryEntry
        Dim objKVRec As cKitchenVideoRec
        Dim objTCP As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
        Dim objTempEcrRec As New cECRRec    'Used to create an anonymous connection to the KVM unit

        If hashKV IsNot Nothing Then
            For Each objHash As Object In hashKV
                hashEntry = DirectCast(objHash, DictionaryEntry)
                objKVRec = hashEntry.Value
                If objKVRec IsNot Nothing AndAlso objKVRec.IPAddress.Length > 0 Then
                    Select Case objKVRec.m_eModelNo
                        Case cKitchenVideo.eNumKVModels.XTria
                            objTempEcrRec.EcrNo = 0
                            objTempEcrRec.IPAddress = objKVRec.IPAddress
                            ' Disconnect runs after every attempt, whether or not Connect
                            ' succeeded, before the shared client is used for the next monitor.
                            If objTCP.Connect(objTempEcrRec, 17000) Then
                                objTCP.ResetKVMonitor(dtCurrentBusDate)
                            End If
                            objTCP.Disconnect()

                        Case Else
                            'Not a model we currently support
                    End Select
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Records an end of day for dtBusDate. It queues a StockNet eLogEOD command that carries the
    ''' totals and the PosLink flag, then writes two journal entries dated to that business date.
    ''' </summary>
    Private Sub LogEOD(ByVal dtBusDate As Date, ByRef objCurrentClerk As cClerkRec, ByVal dTotalPluSales As Double, ByVal dTotalMediaSales As Double, ByVal iSessionNo As Integer)
        ' PosLinkEOD is an application sending EOD commands to Epos via WebServices
        Dim bPosLinkEOD As Boolean = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUsePosLinkEOD)
        Dim szMessage As String

        szMessage = String.Empty
        ' The message has three comma-terminated fields. For example, totals of 120.5 and 130 with
        ' the flag on give 120.5,130,True, with a trailing comma.
        szMessage &= dTotalPluSales & ","
        szMessage &= dTotalMediaSales & ","
        szMessage &= bPosLinkEOD & ","

        cReportTotals.CreateStockNetCommand(dtBusDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, cReportTotals.eNumStockNetCommands.eLogEOD, szMessage, iSessionNo)
        ' The translated End Of Day line with the formatted date is filed under the StartOfDay
        ' journal type. The application version string follows as the EodCompleted entry.
        cJournalFile.AddJournalEntryForBusDate(gblOptions.szAppPath, cUsrTxt.Txt("End Of Day") & " " & FormatDateString(dtBusDate, False), cTransaction.eManualJournalTypes.StartOfDay, gblOptions.cThisECR, objCurrentClerk, False, 0, 0, m_objPosError, dtBusDate, iSessionNo)
        cJournalFile.AddJournalEntryForBusDate(gblOptions.szAppPath, gblOptions.szVersionString, cTransaction.eManualJournalTypes.EodCompleted, gblOptions.cThisECR, objCurrentClerk, False, 0, 0, m_objPosError, dtBusDate, iSessionNo)
    End Sub

End Class
