' Runs the engine's background upload loops and fills the restaurant table plan with live status.
' PostSalesData1 and PostSalesData2 each repeat while their own running flag is set, record a
' heartbeat time, call a fixed sequence of send routines, and then wait; SendClerkMessageFiles is
' one step of the first loop and reads that loop's flag so it can stop between files.
' SendFailedHttpRequestsProc and SendFailedWebVouchersProc retry requests saved as files in
' folders under the application path, every 30 seconds. InitTableStatus collects restaurant tracks
' and, when allowed, reservations, then hands them to SafeInitTableStatusControl, which moves onto
' the table plan's UI thread before marking tables and redrawing those that changed.
Option Explicit On
Imports EposDatabase
Imports EposDatabase.cRecord.sRecListRec
Imports EposDatabase.cIDatabase.sIDBTableDef
Imports EposComms.cComms.sScreenDef
Imports System.Threading
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports EposDatabase.clsCompareFileInfo
Imports EposDatabase.cTables
Imports CustomControl
Imports System.Windows.Forms
Imports System.Drawing
Imports EposWebComms
Imports System.IO
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Uploads the files in the ClerkMessagesToSend folder, oldest creation time first, and returns
    ''' False as soon as one file cannot be read, sent or deleted, leaving it and every later file
    ''' for the next pass. Only .OUT and .RED files are sent. Other fully read files and zero-byte
    ''' files are deleted unsent, and .{D} files are left alone.
    ''' </summary>
    Private Function SendClerkMessageFiles() As Boolean
        Dim bOK As Boolean = True
        ' The folder name is appended to szAppPath with no separator, so szAppPath must already
        ' end with one.
        Dim szPath As String = gblOptions.szAppPath & "ClerkMessagesToSend"
        ' Created on the first .OUT or .RED file and disposed after the loop, so one service
        ' object serves the whole pass and none is built when nothing needs sending.
        Dim objFilesToSend As cEPOSFileImportRequests = Nothing

        Dim dwResult As cEPOSFileImportRequests.SendFileResult
        Dim l As Integer
        Dim szFile As String
        Dim szFileName As String
        Dim szTransactionNumber As String
        Dim szFileExtension As String
        Dim objStream As FileStream = Nothing
        Dim objBuff() As Byte = Nothing
        Dim lBytesRead As Long
        Dim bEndOfFile As Boolean
        Dim bProcessOK As Boolean
        ' Sent with every file. It stays empty when no licence information is loaded.
        Dim szSerialNumber As String = String.Empty
        Dim lEcrNo As Long
        If Not gblOptions.cThisECR Is Nothing Then
            lEcrNo = gblOptions.cThisECR.EcrNo
        End If
        If Not gblOptions.objLicenceInfo Is Nothing Then
            szSerialNumber = gblOptions.objLicenceInfo.PcSerialNo
        End If
        ' All three settings must be present, otherwise no file is touched and the function
        ' returns True.
        If cGlobalOptions.GetOption.CompanyCode.Length > 0 AndAlso cGlobalOptions.GetOption.LocationCode.Length > 0 AndAlso cGlobalOptions.GetOption.FileImportServiceURL.Length > 0 Then
            Dim colFiles As ArrayList = cUtilities.GetFiles(szPath, "*.*", eSortOrder.FileCreationTime)
            ' Stored in the shared options before any file is handled, so it counts every file
            ' found at the start of the pass, including ones skipped or left behind.
            gblOptions.iClerkMessagesToSendCount = colFiles.Count
            If gblOptions.iClerkMessagesToSendCount > 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData1, "In SendClerkMessageFiles = " & CStr(gblOptions.iClerkMessagesToSendCount))
                For l = 0 To colFiles.Count - 1
                    szFile = CStr(colFiles.Item(l))
                    ' Checked before each file, so clearing the running flag leaves the remaining
                    ' files on disk for a later pass.
                    If m_bPostSales1ThreadRunning = False Then Exit For
                    szFileName = Path.GetFileName(szFile)
                    ' For a file named 1234.OUT the transaction number is "1234" and the extension
                    ' ".OUT". The extension is compared in upper case, so ".out" is handled the
                    ' same way.
                    szTransactionNumber = Path.GetFileNameWithoutExtension(szFile)
                    szFileExtension = Path.GetExtension(szFile)
                    ' These files are skipped before being opened, so they are never read, sent or
                    ' deleted here.
                    If szFileExtension.ToUpper = ".{D}" Then Continue For
                    objStream = cUtilities.OpenFileStream(szFile)
                    If Not objStream Is Nothing Then
                        ' The stream is closed straight after this single read, before any network
                        ' call. ReadInBuffer reports the byte count and whether the end of the
                        ' file was reached.
                        ReadInBuffer(objStream, objBuff, lBytesRead, bEndOfFile)
                        cUtilities.CloseFileStream(objStream)
                        ' A zero-byte file skips the upload and goes straight to deletion through
                        ' bProcessOK.
                        If lBytesRead > 0 Then
                            ' Only a file read completely in one call is sent. Otherwise the pass
                            ' ends with False and the file stays in place.
                            If bEndOfFile Then
                                bProcessOK = False
                                Select Case szFileExtension.ToUpper
                                    Case ".{D}"
                                        Thread.Sleep(0)
                                    ' The .OUT and .RED branches behave identically. The extension
                                    ' itself is passed to the service along with the raw bytes.
                                    Case ".OUT"
                                        If objFilesToSend Is Nothing Then
                                            objFilesToSend = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                        End If
                                        If Not objFilesToSend Is Nothing Then
                                            ' A Nothing result records the service object's
                                            ' LastException, and an error result records its
                                            ' message. Either way the pass stops, so later files
                                            ' never overtake a failed one. Success clears the
                                            ' stored error text.
                                            dwResult = objFilesToSend.RecieveClerkMessageFile(szSerialNumber, szTransactionNumber, szFileExtension, objBuff)
                                            If Not dwResult Is Nothing Then
                                                If Not dwResult.IsError Then
                                                    m_szLastFileImport_ServiceException = String.Empty
                                                    bProcessOK = True
                                                Else
                                                    m_szLastFileImport_ServiceException = dwResult.ErrorMessage
                                                    bOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastFileImport_ServiceException = objFilesToSend.LastException
                                                bOK = False
                                                Exit For
                                            End If
                                        Else
                                            m_szLastFileImport_ServiceException = "FileImportService NULL"
                                            bOK = False
                                            Exit For
                                        End If
                                    Case ".RED"
                                        If objFilesToSend Is Nothing Then
                                            objFilesToSend = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                        End If
                                        If Not objFilesToSend Is Nothing Then
                                            dwResult = objFilesToSend.RecieveClerkMessageFile(szSerialNumber, szTransactionNumber, szFileExtension, objBuff)
                                            If Not dwResult Is Nothing Then
                                                If Not dwResult.IsError Then
                                                    m_szLastFileImport_ServiceException = String.Empty
                                                    bProcessOK = True
                                                Else
                                                    m_szLastFileImport_ServiceException = dwResult.ErrorMessage
                                                    bOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastFileImport_ServiceException = objFilesToSend.LastException
                                                bOK = False
                                                Exit For
                                            End If
                                        Else
                                            m_szLastFileImport_ServiceException = "FileImportService NULL"
                                            bOK = False
                                            Exit For
                                        End If
                                    ' Any other extension is counted as processed and therefore
                                    ' deleted without being sent.
                                    Case Else
                                        bProcessOK = True
                                End Select
                            Else
                                bProcessOK = False
                                bOK = False
                                Exit For
                            End If
                        Else
                            bProcessOK = True
                        End If
                        ' A file is deleted only after it has been handled. If the delete fails,
                        ' the pass ends with False and the file will be found and sent again next
                        ' time.
                        If bProcessOK AndAlso cUtilities.DeleteFile(szFile) = False Then
                            bOK = False
                            Exit For
                        End If
                    Else
                        ' A file that cannot be opened also ends the pass.
                        bOK = False
                        Exit For
                    End If
                    If m_bPostSales1ThreadRunning = False Then Exit For
                Next l
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData1, "Out SendClerkMessageFiles")
            End If
        End If
        ' Reached whether the loop finished or exited early, so the service object is always
        ' released once created.
        If Not objFilesToSend Is Nothing Then
            objFilesToSend.Dispose()
            objFilesToSend = Nothing
        End If

        Return bOK
    End Function


    ''' <summary>
    ''' Worker loop that, on each cycle, passes every .txt file in the FailedHttp folder, oldest
    ''' first, to one shared cWebRequest for resending, then waits 30 seconds. This loop deletes
    ''' nothing itself.
    ''' </summary>
    Private Sub SendFailedHttpRequestsProc()
        Const SEND_DELAY As Integer = 30
        Dim szFailedHttpRequestsPath As String = gblOptions.szAppPath & "FailedHttp"
        Do While m_bSendFailedHttpRequestsRunning
            ' A Nothing result from GetFiles is tolerated and simply means nothing to send this
            ' cycle.
            Dim colFiles As ArrayList = cUtilities.GetFiles(szFailedHttpRequestsPath, "*.txt", eSortOrder.FileCreationTime)
            If Not colFiles Is Nothing Then
                If colFiles.Count > 0 Then
                    Dim objWebRequest As New cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
                    For Each szFile As String In colFiles
                        objWebRequest.ResendFailedRequest(szFile)

                        ' Checked after each resend, so a stop request abandons the rest of the
                        ' batch.
                        If m_bSendFailedHttpRequestsRunning = False Then Exit For
                    Next
                End If
            End If
            ' The wait is skipped once the flag is cleared, so the loop ends without the 30-second
            ' delay.
            If m_bSendFailedHttpRequestsRunning = True Then WaitSeconds(SEND_DELAY)
        Loop
    End Sub

    ''' <summary>
    ''' Worker loop that retries failed voucher calls saved in FailedWebVouchers every 30 seconds.
    ''' .Txt files are replayed one line each through cWebVoucherRedeem, and .icp files are sent to
    ''' the iCoupon service. A file is deleted when it is handled, empty or missing; otherwise it
    ''' stays for the next cycle.
    ''' </summary>
    Private Sub SendFailedWebVouchersProc()
        Const SEND_DELAY As Integer = 30
        Dim szFailedVouchersPath As String = gblOptions.szAppPath & "FailedWebVouchers"
        Dim bProcessOK As Boolean
        Dim szLine As String

        ' One redeem object is kept for the whole life of the thread, not rebuilt each cycle.
        Dim objWebVoucherRedeem As New cWebVoucherRedeem

        Do While m_bSendFailedWebVouchersThreadRunning
            Try
                ' Records the start time of every cycle, even when the folder does not exist.
                m_dtLastFailedVouchersDate_Thread = Date.Now
                If m_bSendFailedWebVouchersThreadRunning AndAlso m_bSendFailedWebVouchersThreadRunning AndAlso cUtilities.DirectoryExists(szFailedVouchersPath) Then
                    Dim colFiles As ArrayList
                    Dim objStreamReader As StreamReader
                    colFiles = cUtilities.GetFiles(szFailedVouchersPath, "*.Txt", eSortOrder.FileCreationTime)
                    If Not colFiles Is Nothing Then
                        If colFiles.Count > 0 Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.SendFailedVouchers, "In SendFailedVouchers = " & CStr(colFiles.Count))

                            For Each szFile As String In colFiles
                                If szFile Is Nothing = False AndAlso szFile.Length > 0 Then
                                    bProcessOK = False
                                    Dim szFileName As String = Path.GetFileName(szFile)
                                    objStreamReader = cUtilities.OpenFileStreamReader(szFile)
                                    If objStreamReader Is Nothing = False Then
                                        ' Only the first line of each file is used, and the rest
                                        ' of the file is ignored.
                                        szLine = objStreamReader.ReadLine
                                        cUtilities.CloseStreamReader(objStreamReader)
                                        If Not szLine Is Nothing Then
                                            bProcessOK = objWebVoucherRedeem.ProcessFileLine(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, szLine, gblOptions.cThisECR.EcrNo)
                                        Else
                                            bProcessOK = True   'empty file
                                        End If
                                    Else
                                        bProcessOK = True   'file does not exist
                                    End If
                                    ' Unlike SendClerkMessageFiles, a failed file does not stop
                                    ' the batch. It stays on disk, and a one-second pause
                                    ' separates it from the next file.
                                    If bProcessOK Then
                                        cUtilities.DeleteFile(szFile)
                                    Else
                                        Thread.Sleep(1000)
                                    End If
                                    If m_bSendFailedWebVouchersThreadRunning = False Then Exit For
                                End If
                            Next
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.SendFailedVouchers, "Out SendFailedVouchers")
                        End If
                    End If
                    ' For .icp files the first line is the target URL. All following lines are
                    ' joined with no separator to form the body sent to it.
                    colFiles = cUtilities.GetFiles(szFailedVouchersPath, "*.icp", eSortOrder.FileCreationTime)
                    If Not colFiles Is Nothing Then
                        If colFiles.Count > 0 Then
                            Dim objInterFace As cInterfaces.ciCouponInterface
                            objInterFace = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.iCoupon, gblOptions.szAppPath)
                            ' Without both a URL and an API key in the iCoupon interface settings,
                            ' the .icp files are left untouched until a later cycle.
                            If objInterFace.URL.Length > 0 AndAlso objInterFace.APIKey.Length > 0 Then
                                Dim objiCoupon As New cICouponRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, cGlobalOptions.GetOption.LocationCode,
                                                                        cGlobalOptions.GetOption.CompanyCode, objInterFace.ClientID, objInterFace.APIKey, objInterFace.LocationRef,
                                                                        objInterFace.ServiceProviderRef, objInterFace.TradingOutletRef, LocationDescription, gblOptions.szVersionString)
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.SendFailedVouchers, "In SendFailedVouchers iCoupon = " & CStr(colFiles.Count))
                                For Each szFile As String In colFiles
                                    If szFile Is Nothing = False AndAlso szFile.Length > 0 Then
                                        Dim szUrl As String
                                        Dim szVoucherDetails As String
                                        bProcessOK = False
                                        Dim szFileName As String = Path.GetFileName(szFile)
                                        objStreamReader = cUtilities.OpenFileStreamReader(szFile)
                                        If objStreamReader Is Nothing = False Then
                                            szUrl = objStreamReader.ReadLine
                                            szVoucherDetails = String.Empty
                                            ' When the first line is missing or empty, the body
                                            ' stays empty, and the file is deleted below as empty.
                                            If Not szUrl Is Nothing AndAlso szUrl.Length > 0 Then
                                                szLine = objStreamReader.ReadLine
                                                Do While szLine Is Nothing = False
                                                    szVoucherDetails &= szLine
                                                    szLine = objStreamReader.ReadLine
                                                Loop
                                            End If
                                            cUtilities.CloseStreamReader(objStreamReader)
                                            If szVoucherDetails.Length > 0 Then
                                                ' Success means the response's m_bError flag is
                                                ' False.
                                                bProcessOK = objiCoupon.SendSales(szUrl, szVoucherDetails).m_bError = False
                                            Else
                                                bProcessOK = True   'empty file
                                            End If
                                        Else
                                            bProcessOK = True   'file does not exist
                                        End If
                                        If bProcessOK Then
                                            cUtilities.DeleteFile(szFile)
                                        Else
                                            Thread.Sleep(1000)
                                        End If
                                        If m_bSendFailedWebVouchersThreadRunning = False Then Exit For
                                    End If
                                Next
                                ' The iCoupon request object is created and disposed once per
                                ' batch of .icp files.
                                objiCoupon.Dispose()
                                objiCoupon = Nothing
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.SendFailedVouchers, "Out SendFailedVouchers")
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception abandons the rest of this cycle. Unprocessed files stay, and the
                ' loop still waits and repeats.
                DoAssert(ex)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.SendFailedVouchers, "SendFailedWebVouchersProc Exception: " & ex.Message, cLog.SeverityLevel.Exception)
            End Try
            ' Unlike SendFailedHttpRequestsProc, this wait is not guarded by the running flag.
            WaitSeconds(SEND_DELAY)
        Loop
    End Sub

    ''' <summary>
    ''' Second upload worker. While its flag is set, and only when no restore is in progress and a
    ''' company code exists, it runs the sales, journal and transaction senders in that order, each
    ''' one only if the flag is still set. An exception is logged and its message kept in
    ''' m_szPostSalesDataException2.
    ''' </summary>
    Private Sub PostSalesData2()
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData2, "In PostSalesData2")
        Do While m_bPostSales2ThreadRunning
            Try
                ' Heartbeat time, stamped at the start of every cycle, including cycles that skip
                ' all work.
                m_dtLastSendSales2Date_Thread = Date.Now
                If RestoringProgram = False AndAlso cGlobalOptions.GetOption.CompanyCode.Length > 0 Then
                    If m_bPostSales2ThreadRunning Then SendSalesFilesV2()
                    If m_bPostSales2ThreadRunning Then SendJournalSalesFiles()
                    If m_bPostSales2ThreadRunning Then SendTransactions()
                End If
            Catch ex As Exception
                DoAssert(ex)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData2, "PostSalesData2 Exception: " & ex.Message, cLog.SeverityLevel.Exception)
                m_szPostSalesDataException2 = ex.Message
            End Try
            ' Outside the Try block, so the 10-second wait also follows a cycle that threw.
            WaitSecondsWithBreak2(10)
        Loop
        ' Logs the flag value seen on exit.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData2, "Out PostSalesData2 State = " & CStr(m_bPostSales2ThreadRunning))
    End Sub

    ''' <summary>
    ''' First upload worker. The first six senders need a company code, and the rest run whenever no
    ''' restore is in progress. Every call is guarded by the running flag, and the Boolean returned
    ''' by SendClerkMessageFiles is not used here.
    ''' </summary>
    Private Sub PostSalesData1()
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData1, "In PostSalesData1")
        Do While m_bPostSales1ThreadRunning
            Try
                m_dtLastSendSales1Date_Thread = Date.Now
                If RestoringProgram = False Then
                    If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then
                        If m_bPostSales1ThreadRunning Then SendReportFiles()
                        If m_bPostSales1ThreadRunning Then SendLoyaltyFilesV2()
                        If m_bPostSales1ThreadRunning Then SendCashLessFiles()
                        If m_bPostSales1ThreadRunning Then SendWebOrderStatus()
                        If m_bPostSales1ThreadRunning Then SendPlayLinkFiles()
                        If m_bPostSales1ThreadRunning Then SendClerkMessageFiles()
                    End If
                    If m_bPostSales1ThreadRunning Then SendNoneRoomSalesFiles()
                    If m_bPostSales1ThreadRunning Then SendTemplateFiles()
                    If m_bPostSales1ThreadRunning Then SendRemoteSales()
                    If m_bPostSales1ThreadRunning Then SendReceiptsToMaster()
                    If m_bPostSales1ThreadRunning Then RecordSalesData()
                    If m_bPostSales1ThreadRunning Then SendComoFiles()
                    If m_bPostSales1ThreadRunning Then Send5LoyaltyFiles()
                    If m_bPostSales1ThreadRunning Then
                        ' When the last data-import error mentions an invalid company code or an
                        ' unresolvable host name, and the current time is past
                        ' m_dtLastAutoDiscoverCheck, the licence file is checked again with True.
                        ' If both phrases appear, CheckLicenceFile runs twice.
                        If EposDataImportException.Length > 0 Then
                            If EposDataImportException.ToLower.IndexOf("invalid company code") > -1 AndAlso Date.Compare(Date.Now, m_dtLastAutoDiscoverCheck) > 0 Then
                                CheckLicenceFile(True)
                            End If
                            If EposDataImportException.ToLower.IndexOf("the remote name could not be resolved") > -1 AndAlso Date.Compare(Date.Now, m_dtLastAutoDiscoverCheck) > 0 Then
                                CheckLicenceFile(True)
                            End If
                        End If
                    End If
                End If
                ' Inside the Try block, so a cycle that throws skips this wait and the loop starts
                ' again at once. PostSalesData2 waits in both cases.
                WaitSecondsWithBreak1(10)
            Catch ex As Exception
                DoAssert(ex)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData1, "PostSalesData1 Exception: " & ex.Message, cLog.SeverityLevel.Exception)
                m_szPostSalesDataException1 = ex.Message
            End Try
        Loop
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSalesData1, "Out PostSalesData1 State = " & CStr(m_bPostSales1ThreadRunning))
    End Sub

    ''' <summary>
    ''' Applies reservations and open-bill details to the table plan and redraws the changed tables.
    ''' It calls itself through Invoke when used off the plan's UI thread, so all plan changes
    ''' happen on that thread. Nothing happens when no table plan exists.
    ''' </summary>
    Public Sub SafeInitTableStatusControl(ByVal objCollTracks As Collection, ByVal objResult As cTracking.cTrackMasterResult)
        Dim objDelegate As DelegateInitTableStatusControl

        If m_objTablePlan Is Nothing = False Then
            If m_objTablePlan.InvokeRequired Then
                objDelegate = New DelegateInitTableStatusControl(AddressOf SafeInitTableStatusControl)
                Try
                    ' Exceptions raised by the marshalled call are reported through DoAssert and
                    ' not passed back to the caller.
                    m_objTablePlan.Invoke(objDelegate, New Object() {objCollTracks, objResult})
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Else
                ' With no track collection, statuses are neither cleared nor filled. Only the time
                ' checks and redraws below run. InitTableStatus passes Nothing when bGetStatus is
                ' False.
                If objCollTracks Is Nothing = False Then
                    ' Clearing first means a table with no current booking or track loses its old
                    ' status.
                    m_objTablePlan.ClearAllStatus()
                    ' Reservations are applied only on eSucess. InitTableStatus starts with
                    ' eAbort, so reservations are skipped unless GetReservations succeeded.
                    If objResult.Result = cTracking.eTrackMasterResponse.eSucess AndAlso objCollTracks Is Nothing = False Then
                        Try
                            If Not objResult.CollectionResult Is Nothing Then
                                For Each objReservation As cReservationRec In objResult.CollectionResult
                                    Dim objTable As TablePlanDetRec
                                    If Not m_objTablePlan.Tables Is Nothing Then
                                        For Each objTable In m_objTablePlan.Tables
                                            ' Each reservation is compared with every table by
                                            ' table number, and only reservations in the eBooked
                                            ' state change a table.
                                            If Not objTable Is Nothing AndAlso objTable.m_lTableNo = objReservation.m_TableNo Then
                                                Select Case objReservation.m_Status
                                                    Case cReservationRec.eStatus.eBooked
                                                        objTable.m_TableStatus = TablePlanDetRec.TableStatus.eReserved
                                                        objTable.CustomerName = objReservation.m_szCustomerName
                                                        ' CInt throws when the covers value is outside the
                                                        ' Integer range. The Catch below then stops applying
                                                        ' the remaining reservations.
                                                        objTable.m_lCovers = CInt(objReservation.m_lCovers)
                                                        objTable.m_bStatusUpdated = True
                                                End Select
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                            DoAssert(ex)
                        End Try
                    End If
                    Try
                        Dim objPrintGroups As New cPrintGroup
                        Dim lColour As Long
                        ' Every track is compared with every table, so the cost grows with tracks
                        ' times tables.
                        For Each objTrackMasterRec As cTrackMasterRec In objCollTracks
                            For Each objTable As TablePlanDetRec In m_objTablePlan.Tables
                                If Not objTable Is Nothing Then
                                    Dim bValid As Boolean = False
                                    ' A track matches a table whose own number, or the number it
                                    ' is joined to, equals the track's m_Offset. For example, if
                                    ' table 6 is joined to table 5, a track with offset 5 matches
                                    ' both table 5 and table 6, so both show the same bill.
                                    If objTable.m_lJoinedToTableNo = objTrackMasterRec.m_Offset Then bValid = True
                                    If objTable.m_lTableNo = objTrackMasterRec.m_Offset Then bValid = True
                                    If bValid Then
                                        lColour = 0
                                        ' The colour comes from the print group keyed by course
                                        ' status. It stays 0 when the status is 0 or no such group
                                        ' is cached.
                                        If objTrackMasterRec.m_iCourseStatus > 0 Then
                                            Dim objPrnGrp As cPrintGroupRec = objPrintGroups.FindCache(objTrackMasterRec.m_iCourseStatus)
                                            If Not objPrnGrp Is Nothing Then
                                                lColour = objPrnGrp.StatusColour
                                            End If
                                        End If
                                        objTable.m_bStatusUpdated = True
                                        Dim szClerkName As String = String.Empty
                                        ' The clerk name comes from the first clerk who sold an
                                        ' item, and is empty when that number is 0 or the clerk is
                                        ' not cached.
                                        If objTrackMasterRec.m_lFirstClerkSoldItem > 0 Then
                                            Dim objClerk As cClerkRec = New cClerk().FindCache(objTrackMasterRec.m_lFirstClerkSoldItem)
                                            If Not objClerk Is Nothing Then szClerkName = objClerk.Description
                                        End If

                                        Dim szPrnGrp As String = String.Empty
                                        ' Looked up again for its description. Unlike the colour
                                        ' lookup, this one runs even when the course status is 0.
                                        Dim objPrnGrpRec As cPrintGroupRec = objPrintGroups.FindCache(objTrackMasterRec.m_iCourseStatus)
                                        If Not objPrnGrpRec Is Nothing Then szPrnGrp = objPrnGrpRec.Description Else szPrnGrp = String.Empty
                                        objTable.AddInfo(objTrackMasterRec.m_bLocal, objTrackMasterRec.m_szFileName, objTrackMasterRec.m_dSubTotal, objTrackMasterRec.m_dtTimeBillPrinted, objTrackMasterRec.m_dtTimeLastStored, objTrackMasterRec.m_dtTimeOpened, objTrackMasterRec.m_iOnEcr, objTrackMasterRec.m_lBillNo, objTrackMasterRec.m_lCovers, objTrackMasterRec.m_Offset, objTrackMasterRec.m_lClerkLastUsed, objTrackMasterRec.PLUCount, objTrackMasterRec.m_szSeatsAssigned, objTrackMasterRec.TrackDescription, objTrackMasterRec.m_bEngineer, objTrackMasterRec.m_bTraining, objTrackMasterRec.m_iCourseStatus, lColour, String.Empty, szClerkName, szPrnGrp, CurrencySymbol, objTrackMasterRec.ResBookingRef, objTrackMasterRec.ResCheckID)
                                    End If
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        DoAssert(ex)
                    End Try
                End If
                Try
                    ' Runs in every case, including when no tracks were supplied, so inactivity
                    ' times are re-checked on every call.
                    For Each objTable As TablePlanDetRec In m_objTablePlan.Tables
                        If Not objTable Is Nothing Then
                            objTable.CheckTimes(m_objTablePlan.InactivityBillTimeout, m_objTablePlan.InactivityMainTimeout)
                            ' Only flagged tables on the level now displayed are redrawn. The flag
                            ' is reset on every level, so a table on a hidden level is not redrawn
                            ' later for this change.
                            If objTable.m_bStatusUpdated Then
                                If m_objTablePlan.CurrentLevel = objTable.m_lLevelNo Then
                                    ' The area is grown by 50 pixels on each side. A table at
                                    ' (100,200) sized 80 by 60 redraws (50,150) sized 180 by 160.
                                    Dim lBorder As Integer = 50
                                    Dim rect As New Rectangle(objTable.getRect.X - lBorder, objTable.getRect.Y - lBorder, objTable.getRect.Width + (lBorder * 2), objTable.getRect.Height + (lBorder * 2))
                                    m_objTablePlan.SafeInvalidateRect(rect)
                                End If
                                objTable.m_bStatusUpdated = False
                            End If
                        End If
                    Next
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fetches restaurant tracks and, when possible, reservations, then passes them to
    ''' SafeInitTableStatusControl. With bGetStatus False, nothing is fetched and the control only
    ''' refreshes times and redraws.
    ''' </summary>
    Public Sub InitTableStatus(ByVal bInitPlanFirst As Boolean, ByVal bGetStatus As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, ByVal bUnattended As Boolean)
        ' Runs before any status is fetched, so the status is applied to the rebuilt plan.
        If bInitPlanFirst Then SafeInitPlan(Nothing)

        Dim bFailed As Boolean = False
        Dim objResult As New cTracking.cTrackMasterResult
        ' Starts as eAbort so that reservations are ignored unless GetReservations replaces this
        ' result.
        objResult.Result = cTracking.eTrackMasterResponse.eAbort

        If bGetStatus Then
            Dim objTrack As New cTracking
            Dim objResultTracks As cTracking.GetTracksListResult
            objResultTracks = objTrack.GetTracksList(cTransaction.eTrackType.eRestaurant, bFailed, True, False, cLog.eLogType.MiscErrors, objCurrentClerk, gblOptions.cThisECR, objTrans, bUnattended, gblOptions.szAppPath, -1)
            If Not objResultTracks.m_arrTracks Is Nothing Then
                ' Reservations are fetched only when tracks came back, bFailed was not set, and at
                ' least one function of type eViewTableBookings is defined.
                If Not bFailed AndAlso (New cFunctions).GetFunctionsFromType(cFunctions.FunctionKey.eViewTableBookings).Count > 0 Then
                    objResult = objTrack.GetReservations(-1, cReservationRec.eStatus.eNone, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                End If
            End If
            ' The tracking connection is closed before the results go to the UI routine.
            objTrack.Disconnect()
            ' If m_arrTracks is Nothing, the control neither clears nor fills statuses. It only
            ' re-checks times and redraws.
            SafeInitTableStatusControl(objResultTracks.m_arrTracks, objResult)
        Else
            SafeInitTableStatusControl(Nothing, objResult)
        End If
    End Sub


End Class
