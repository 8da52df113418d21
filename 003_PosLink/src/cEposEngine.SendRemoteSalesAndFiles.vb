' Drains several outbound folders under the application path, where each file is one pending item.
' Each file goes to a remote terminal or a web service and is deleted once it is accepted, or once
' it is judged not worth sending. Each sender lists its folder in eOldestFirst order, creates its
' connection or request object at most once per call and disconnects or disposes it at the end, so
' one session carries the files in order. The remote-sales, template, cashless and web-order
' senders stop at the first send failure, so later files wait behind the failed one; the two
' interface submitters at the end skip a failed file and carry on. Every loop polls the shared
' m_bPostSales1ThreadRunning flag between files, and the WaitSeconds family sleeps in one-second
' steps while checking shared flags, so a stop or break request ends the work within about a
' second.
Imports System.IO
Imports System.Threading
Imports EposDatabase
Imports EposComms
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Sends queued hand-held sales files to the terminal whose number is in SendSalesToTerminal,
    ''' over one TCP session, oldest file first. It does nothing unless InactiveTimerEnabled is set,
    ''' this terminal is configured and SendSalesToTerminal is above zero.
    ''' </summary>
    Private Sub SendRemoteSales()

        Dim szSearchPath As String = gblOptions.szAppPath & "HandHeldSalesToSend"
        Dim szFileName As String = String.Empty

        Dim bSendFile As Boolean
        Dim lstHandHeldSalesToSend As ArrayList
        Dim objDateResult As cDateFromFileResult
        Dim objHandHeldECR As cECRRec = Nothing


        If InactiveTimerEnabled Then
            'if inactive timer not running then dont send any files yet

            If gblOptions.cThisECR IsNot Nothing Then
                'get number of terminal to send remote sales to
                If gblOptions.cThisECR.SendSalesToTerminal > 0 Then
                    ' The file count is published in iHandHeldFilesToSendCount before anything is
                    ' sent, so it reflects the backlog at the start of this pass.
                    lstHandHeldSalesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)
                    gblOptions.iHandHeldFilesToSendCount = lstHandHeldSalesToSend.Count()
                    If gblOptions.iHandHeldFilesToSendCount > 0 Then

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "In SendRemoteSales Files = " & gblOptions.iHandHeldFilesToSendCount)

                        ' The client is created before the target lookup, but it only connects if
                        ' a matching IRC row is found.
                        Dim tcpClient As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

                        'get number of ecr to connect to
                        Dim ircTable As New cIRCFile()
                        ' The terminal's connection details come from the IRC table row whose
                        ' EcrNo equals SendSalesToTerminal. If the query fails or returns no rows,
                        ' objHandHeldECR stays Nothing and nothing is sent.
                        If ircTable.Open("Select * From IRC Where EcrNo = " & gblOptions.cThisECR.SendSalesToTerminal, False) = True Then

                            If ircTable.EOF = False Then

                                objHandHeldECR = New cECRRec()
                                objHandHeldECR.InitFromIRCDatabase(ircTable)
                            End If

                        End If
                        ' The table is closed whether or not Open succeeded, so no handle is held
                        ' during the slow network work that follows.
                        ircTable.Close()

                        ' The Exit_Routine label sits inside this block, so every GoTo below still
                        ' reaches Disconnect. Disconnect also runs when Connect returns False.
                        If objHandHeldECR IsNot Nothing Then

                            'connect to persist to this ecr hand held always
                            If (tcpClient.Connect(objHandHeldECR, False, 16000)) Then

                                ' Files are sent in eOldestFirst order, and any failure stops the
                                ' pass, so a later file is never delivered ahead of an earlier one
                                ' that is still waiting.
                                For Each szFileName In lstHandHeldSalesToSend

                                    bSendFile = False

                                    If szFileName IsNot Nothing Then

                                        ' A file with the .{D} extension leaves bSendFile False.
                                        ' The check below then ends the pass at that file without
                                        ' deleting it.
                                        If Path.GetExtension(szFileName).ToUpper <> ".{D}" Then

                                            ' A zero-length file has nothing to send. It counts as
                                            ' done and is deleted without contacting the terminal.
                                            If cUtilities.Filesize(szFileName) = 0 Then
                                                bSendFile = True
                                            Else
                                                ' The business date is taken from the file name.
                                                ' Files that DateFromFileName marks as non-sales are
                                                ' deleted without being sent.
                                                objDateResult = DateFromFileName(szFileName)

                                                If objDateResult.m_bNonSalesFile = False Then
                                                    ' The result of WriteHandHeldSales decides whether
                                                    ' the file is deleted. For example, with files A
                                                    ' then B queued, if A returns False then A is kept,
                                                    ' B is not tried, and both are retried on the next
                                                    ' call.
                                                    bSendFile = tcpClient.WriteHandHeldSales(szFileName, objDateResult.m_dtBusDate, True)
                                                Else
                                                    bSendFile = True
                                                End If

                                            End If


                                        End If

                                        If bSendFile = True Then
                                            'sent ok so delete it
                                            cUtilities.DeleteFile(szFileName)
                                        Else
                                            'failed to send so break
                                            GoTo Exit_Routine
                                        End If

                                        ' A stop request (m_bRunning False) is honoured only after
                                        ' the current file has been sent and deleted, so a
                                        ' half-finished file is never left behind.
                                        If m_bRunning = False Then
                                            GoTo Exit_Routine
                                        End If

                                    End If

                                    ' This check runs for every entry, including Nothing entries,
                                    ' so clearing the posting-thread flag ends the loop even when
                                    ' the list has gaps.
                                    If m_bPostSales1ThreadRunning = False Then
                                        GoTo Exit_Routine
                                    End If

                                Next

                            End If

Exit_Routine:

                            tcpClient.Disconnect()

                        End If

                        ' Logged once for each pass that found files, whether or not a connection
                        ' was made.
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "Out SendRemoteSales")
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Sleeps up to iSeconds in one-second steps. It returns early if m_bDontWaitSeconds is set,
    ''' either posting-thread flag is cleared, m_bRunning is cleared, or m_bBreakWait2 is raised.
    ''' For example, with iSeconds 30 and m_bBreakWait2 raised after 4.5 s, it returns after the
    ''' fifth sleep.
    ''' </summary>
    Private Sub WaitSecondsWithBreak2(ByVal iSeconds As Integer)
        Dim i As Integer

        For i = 1 To iSeconds

            If m_bDontWaitSeconds = True Then
                Exit For
            End If
            ' The stop flags are read before each sleep, so a wait that starts after a thread flag
            ' has cleared returns at once without sleeping.
            If m_bPostSales2ThreadRunning = False Or m_bPostSales1ThreadRunning = False Then
                Exit For
            End If
            Thread.Sleep(1000)
            If m_bRunning = False Then
                Exit For
            End If
            ' The break flag is only read after a sleep, so a request raised before the wait
            ' starts still costs one full second.
            If m_bBreakWait2 = True Then
                Exit For
            End If

        Next i

        ' The break request is consumed here so it shortens only one wait. A request left raised
        ' would end the next call after its first sleep. With iSeconds 0 the loop never runs, but
        ' a pending request is still cleared.
        If m_bBreakWait2 = True Then
            m_bBreakWait2 = False
        End If

    End Sub


    ''' <summary>
    ''' Works the same as WaitSecondsWithBreak2 but is controlled by m_bBreakWait1, so the two waits
    ''' can be cut short independently.
    ''' </summary>
    Private Sub WaitSecondsWithBreak1(ByVal iSeconds As Integer)
        Dim i As Integer

        For i = 1 To iSeconds

            If m_bDontWaitSeconds = True Then
                Exit For
            End If
            If m_bPostSales2ThreadRunning = False Or m_bPostSales1ThreadRunning = False Then
                Exit For
            End If
            Thread.Sleep(1000)
            If m_bRunning = False Then
                Exit For
            End If
            If m_bBreakWait1 = True Then
                Exit For
            End If

        Next i

        ' Clears the request so the next WaitSecondsWithBreak1 call runs its full length unless a
        ' new request is raised.
        If m_bBreakWait1 = True Then
            m_bBreakWait1 = False
        End If

    End Sub


    ''' <summary>
    ''' Waits up to iSeconds for new web orders or an explicit break, in one-second steps. It also
    ''' returns early on the same stop flags as the other waits.
    ''' </summary>
    Private Sub WaitSecondsForOnLineOrders(ByVal iSeconds As Integer)
        Dim i As Integer

        ' Both signals are cleared on entry, so only signals raised during this wait end it.
        ' Whatever was raised before the call is discarded.
        m_bBreakWaitOnLineOrders = False
        m_bWebOrdersArrived = False

        For i = 1 To iSeconds

            If m_bDontWaitSeconds = True Then
                Exit For
            End If
            If m_bPostSales2ThreadRunning = False Or m_bPostSales1ThreadRunning = False Then
                Exit For
            End If
            Thread.Sleep(1000)
            If m_bRunning = False Then
                Exit For
            End If
            ' Unlike the break waits, these flags are not cleared on exit. They keep whatever
            ' value ended the wait until the next call resets them.
            If m_bWebOrdersArrived = True OrElse m_bBreakWaitOnLineOrders = True Then
                Exit For
            End If

        Next i

    End Sub


    ''' <summary>
    ''' Plain wait that only honours m_bDontWaitSeconds and m_bRunning. Clearing the posting-thread
    ''' flags does not shorten it.
    ''' </summary>
    Private Sub WaitSeconds(ByVal iSeconds As Integer)
        Dim i As Integer

        For i = 1 To iSeconds

            If m_bDontWaitSeconds = True Then
                Exit For
            End If

            ' m_bDontWaitSeconds is tested before each sleep and m_bRunning after it. A stop
            ' request therefore returns without starting another sleep, but at most one second
            ' late.
            Thread.Sleep(1000)

            If m_bRunning = False Then
                Exit For
            End If

        Next i
    End Sub


    ''' <summary>
    ''' Waits up to iSeconds while the caller's flag stays True. Because the flag is passed ByRef,
    ''' it is read through the caller's variable before every one-second sleep.
    ''' </summary>
    Private Sub WaitSeconds(ByVal iSeconds As Integer, ByRef bRunningVar As Boolean)
        Dim i As Integer

        For i = 1 To iSeconds

            ' Both flags are tested before sleeping. If either is already False on entry, the
            ' method returns with no delay.
            If bRunningVar = False OrElse m_bRunning = False Then
                Exit For
            End If

            Thread.Sleep(1000)

        Next i

    End Sub

    ''' <summary>
    ''' Uploads the files in BioTemplatesToSend to the data-import service one at a time, oldest
    ''' first. It returns False only when a file could not be read in full or the service refused
    ''' it; no files or a missing configuration return True.
    ''' </summary>
    Private Function SendTemplateFiles() As Boolean

        Dim lFileSize As Long
        Dim bBufferFilledOK As Boolean
        Dim lstTemplFilesToSend As New ArrayList
        Dim szSearchPath As String = gblOptions.szAppPath & "BioTemplatesToSend"
        Dim szFileName As String = String.Empty
        Dim iLoop As Integer
        Dim szLeafFileName As String
        Dim objEposDataImportSvc As cEPOSDataImportRequests = Nothing
        Dim szPCSerialNo As String = String.Empty
        ' The method starts optimistic. Every failure branch below sets bReturn False and leaves
        ' the loop together.
        Dim bReturn As Boolean = True

        If gblOptions.objLicenceInfo IsNot Nothing Then
            ' The serial number sent with each upload stays empty when no licence information is
            ' loaded.
            szPCSerialNo = gblOptions.objLicenceInfo.PcSerialNo
        End If
        Dim objfile As FileStream
        Dim inBuff() As Byte = Nothing
        Dim bDeleteFile As Boolean = False

        If m_bPostSales1ThreadRunning = True Then
            If Directory.Exists(szSearchPath) = True Then

                ' Uploads need a location code and a sales-posting URL. The company code is passed
                ' to the service but is not checked here.
                If cGlobalOptions.GetOption.LocationCode.Length > 0 Then

                    If cGlobalOptions.GetOption.SalesPostingServiceURL.Length > 0 Then

                        lstTemplFilesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)


                        If lstTemplFilesToSend.Count() > 0 Then

                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "In SendTemplateFiles Files = " & lstTemplFilesToSend.Count())

                            For iLoop = 0 To lstTemplFilesToSend.Count() - 1

                                szFileName = CStr(lstTemplFilesToSend(iLoop))
                                szLeafFileName = Path.GetFileName(szFileName)

                                bDeleteFile = False

                                ' Checked before each file opens, so a stop request never
                                ' interrupts a read or an upload in progress.
                                If m_bPostSales1ThreadRunning = False Then
                                    'break if required
                                    Exit For
                                End If

                                ' If the file cannot be opened, the loop ends with bReturn still
                                ' True. The file stays for the next call and is not counted as a
                                ' failure.
                                objfile = cUtilities.OpenFileStream(szFileName)


                                If objfile IsNot Nothing Then

                                    ' ReadInBuffer fills inBuff and reports the byte count and
                                    ' whether the whole file was read. The stream is closed
                                    ' straight after, so the file can be deleted later.
                                    ReadInBuffer(objfile, inBuff, lFileSize, bBufferFilledOK)
                                    cUtilities.CloseFileStream(objfile)

                                    ' A zero-byte file is deleted without an upload, because there
                                    ' is no template data to send.
                                    If lFileSize > 0 Then

                                        If bBufferFilledOK = True Then

                                            ' The import service is created on the first file that
                                            ' needs it and reused for the rest of the pass. A pass
                                            ' with only empty files never creates it.
                                            If objEposDataImportSvc Is Nothing Then
                                                objEposDataImportSvc = New cEPOSDataImportRequests _
                                                                          (cGlobalOptions.GetOption.CompanyCode, _
                                                                           cGlobalOptions.GetOption.LocationCode, _
                                                                           gblOptions.cThisECR, _
                                                                           gblOptions.szAppPath, _
                                                                           cGlobalOptions.GetOption.WebServiceUserName, _
                                                                           cGlobalOptions.GetOption.WebServicePassword, _
                                                                           gblOptions.objLicenceInfo, _
                                                                           gblOptions.szVersionString, _
                                                                           gblOptions.objProxyDetails)
                                            End If

                                            If objEposDataImportSvc IsNot Nothing Then
                                                ' The upload counts as accepted only when the error
                                                ' code is eOK. Any other code keeps the file and
                                                ' stops the pass, so later templates wait behind it.
                                                If (objEposDataImportSvc.ReceivePosLinkFingerPrint _
                                                         (cGlobalOptions.GetOption.CompanyCode, _
                                                         cGlobalOptions.GetOption.LocationCode, _
                                                         gblOptions.cThisECR.EcrNo, _
                                                         szLeafFileName, _
                                                         inBuff, _
                                                         inBuff.Length(), _
                                                         szPCSerialNo).m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eOK) Then

                                                    bDeleteFile = True

                                                Else

                                                    bReturn = False

                                                    Exit For

                                                End If

                                            Else

                                                ' The text is stored in the shared last-exception
                                                ' field so the reason for the stop is available
                                                ' after the call.
                                                m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"

                                                bReturn = False

                                                Exit For

                                            End If

                                        Else

                                            ' A short read keeps the file and stops the pass, so a
                                            ' partly read template is never uploaded.
                                            bDeleteFile = False
                                            bReturn = False
                                            Exit For

                                        End If

                                    Else
                                        bDeleteFile = True
                                    End If
                                Else
                                    Exit For
                                End If

                                ' Every path that does not delete has already left the loop, so
                                ' this Exit For is reached only as a fallback.
                                If bDeleteFile = True Then
                                    cUtilities.DeleteFile(szFileName)
                                Else
                                    Exit For
                                End If

                            Next

                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "Out SendTemplateFiles")

                        End If

                    End If

                End If

            End If

        End If

        ' Runs on every exit path, including the early Exit For branches, so the service is
        ' disposed once per call.
        If objEposDataImportSvc IsNot Nothing Then
            objEposDataImportSvc.Dispose()
            objEposDataImportSvc = Nothing
        End If

        Return bReturn

    End Function

    ''' <summary>
    ''' Posts cashless transaction files from CashLessDataToSend to the cashless service, oldest
    ''' first, as raw bytes tagged with a date taken from the file name. It returns False only on a
    ''' short read or a service failure.
    ''' </summary>
    Private Function SendCashLessFiles() As Boolean

        Dim lFileSize As Long
        Dim bBufferFilledOK As Boolean
        Dim objCashLessReqs As cCashLessRequests = Nothing
        Dim lstCashLessFilesToSend As ArrayList
        Dim szSearchPath As String = gblOptions.szAppPath & "CashLessDataToSend"
        Dim szFileName As String = String.Empty
        Dim iLoop As Integer
        Dim szLeafFileName As String
        Dim szFileNameNoExt As String
        Dim szExtension As String
        Dim objfile As FileStream = Nothing
        Dim objDateResult As cDateFromFileResult
        Dim bDeleteFile As Boolean
        Dim inBuff() As Byte = Nothing
        Dim bReturn As Boolean = True


        ' Company code, location code and loyalty service URL must all be set. Otherwise nothing
        ' is listed and the method returns True.
        If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then

            If cGlobalOptions.GetOption.LocationCode.Length > 0 Then

                If cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 0 Then

                    lstCashLessFilesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)
                    ' The backlog count is published before any file is processed, so it covers
                    ' files that may be skipped below.
                    gblOptions.iCashLessFilesToSendCount = lstCashLessFilesToSend.Count
                    If gblOptions.iCashLessFilesToSendCount > 0 Then

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "In SendCashLessFiles = " & gblOptions.iCashLessFilesToSendCount)

                        For iLoop = 0 To lstCashLessFilesToSend.Count() - 1

                            bDeleteFile = False

                            szFileName = CStr(lstCashLessFilesToSend(iLoop))

                            If m_bPostSales1ThreadRunning = False Then
                                Exit For
                            End If

                            szLeafFileName = Path.GetFileName(szFileName)
                            szFileNameNoExt = Path.GetFileNameWithoutExtension(szFileName)
                            szExtension = Path.GetExtension(szFileName)

                            ' Files with the .{D} extension are skipped without being opened, and
                            ' they are left in place.
                            If szExtension.ToUpper <> ".{D}" Then

                                objfile = cUtilities.OpenFileStream(szFileName)
                                ' When a file cannot be opened, bDeleteFile stays False. The file
                                ' is kept and the loop moves on to the next one instead of
                                ' stopping.
                                If objfile IsNot Nothing Then

                                    ReadInBuffer(objfile, inBuff, lFileSize, bBufferFilledOK)

                                    cUtilities.CloseFileStream(objfile)

                                    ' Unlike the template sender, a zero-byte file here is neither
                                    ' sent nor deleted. It stays in the folder and is listed again
                                    ' on every call.
                                    If lFileSize > 0 Then

                                        If bBufferFilledOK = True Then

                                            ' The day, month and year sent with the transaction
                                            ' come from the file name. Files that DateFromFileName
                                            ' marks as non-sales are kept, not deleted.
                                            objDateResult = DateFromFileName(szFileName)
                                            bDeleteFile = False

                                            If objDateResult.m_bNonSalesFile = False Then

                                                Select Case szExtension.ToUpper
                                                    Case ".{D}"
                                                        bDeleteFile = False
                                                        Thread.Sleep(0)

                                                    ' Only .TRN files are posted. A file with any other
                                                    ' extension leaves bDeleteFile False and stays in
                                                    ' the folder.
                                                    Case ".TRN"

                                                        ' The request object is created once for the first
                                                        ' .TRN file and reused for the rest, then disposed
                                                        ' after the loop.
                                                        If objCashLessReqs Is Nothing Then

                                                            objCashLessReqs = New cCashLessRequests _
                                                                         (gblOptions.cThisECR, _
                                                                          gblOptions.szAppPath, _
                                                                          cGlobalOptions.GetOption.CompanyCode, _
                                                                          cGlobalOptions.GetOption.LocationCode, _
                                                                          cGlobalOptions.GetOption.WebServiceUserName, _
                                                                          cGlobalOptions.GetOption.WebServicePassword, _
                                                                          gblOptions.objProxyDetails)
                                                        End If
                                                        If objCashLessReqs IsNot Nothing Then

                                                            Dim objResult As CashLessReference.cAddTransactionDetailsResult = _
                                                            objCashLessReqs.AddTransactionDetails(objDateResult.Day, objDateResult.Month, objDateResult.Year, szLeafFileName, _
                                                                                                                inBuff, inBuff.Length)
                                                            If objResult IsNot Nothing Then
                                                                ' On success the stored service exception is
                                                                ' cleared, so it only ever describes the latest
                                                                ' failure.
                                                                If objResult.m_bError = False Then
                                                                    m_szLastCashLess_ServiceException = String.Empty
                                                                    bDeleteFile = True
                                                                Else
                                                                    m_szLastCashLess_ServiceException = objResult.m_szError
                                                                    bReturn = False
                                                                    Exit For
                                                                End If
                                                            Else
                                                                ' A Nothing result means the call itself failed. The
                                                                ' request object's LastException is stored in its
                                                                ' place, the file is kept and the pass stops.
                                                                m_szLastCashLess_ServiceException = objCashLessReqs.LastException
                                                                bReturn = False
                                                                Exit For
                                                            End If

                                                        Else
                                                            m_szLastCashLess_ServiceException = "CashLessService NULL"
                                                            bReturn = False
                                                            Exit For
                                                        End If

                                                End Select
                                            End If
                                        Else
                                            ' A short read stops the whole pass and returns False,
                                            ' while an open failure above only skips the file.
                                            bDeleteFile = False
                                            bReturn = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If

                            If bDeleteFile = True Then
                                cUtilities.DeleteFile(szFileName)
                            End If

                        Next

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eLogPosLink4, "Out SendCashLessFiles")

                    End If

                End If

            End If

        End If

        ' Runs on every exit path, so the request object is disposed once per call.
        If objCashLessReqs IsNot Nothing Then
            objCashLessReqs.Dispose()
            objCashLessReqs = Nothing
        End If

        Return bReturn

    End Function

    ''' <summary>
    ''' Reads order-status records from .STA files in WebOrderStatusToSend and posts each to the
    ''' web-orders service, oldest first. It returns False when a file cannot be opened or the
    ''' service rejects an update, and stops at that file.
    ''' </summary>
    Private Function SendWebOrderStatus() As Boolean

        Dim lFileSize As Long
        Dim bBufferFilledOK As Boolean
        Dim objWebOrdersReqs As cWebOrdersAPI = Nothing
        Dim lstWebOrdersFilesToSend As ArrayList
        Dim szSearchPath As String = gblOptions.szAppPath & "WebOrderStatusToSend"
        Dim szFileName As String = String.Empty
        Dim iLoop As Integer
        Dim szLeafFileName As String
        Dim szFileNameNoExt As String
        Dim szExtension As String
        Dim objFile As StreamReader = Nothing
        Dim bDeleteFile As Boolean
        Dim szLine As String
        Dim iFields() As String
        Dim eOrderStatus As SoapApis.WebOrdersReference.eOrderStatus
        Dim lOrderID As Long
        Dim iErrorCode As Integer
        Dim iDeliveryCharge As Integer
        Dim iOrderTotal As Integer
        Dim iCustomerReward As Integer
        Dim iMerchantReward As Integer
        Dim iAssignedReward As Integer
        Dim iField As String
        Dim iFieldNo As Integer
        Dim bReturn As Boolean = True
        Dim objRes As SoapApis.WebOrdersReference.cUpdateTotalsResult

        If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then

            If cGlobalOptions.GetOption.LocationCode.Length > 0 Then

                If cGlobalOptions.GetOption.WebOrdersServiceURL.Length > 0 Then

                    ' The backlog count is published in iWebOrderStatusToSendCount before
                    ' processing starts.
                    lstWebOrdersFilesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)
                    gblOptions.iWebOrderStatusToSendCount = lstWebOrdersFilesToSend.Count
                    If gblOptions.iWebOrderStatusToSendCount > 0 Then

                        For iLoop = 0 To lstWebOrdersFilesToSend.Count() - 1

                            bDeleteFile = False

                            szFileName = CStr(lstWebOrdersFilesToSend(iLoop))

                            If m_bPostSales1ThreadRunning = False Then
                                Exit For
                            End If

                            szLeafFileName = Path.GetFileName(szFileName)
                            szFileNameNoExt = Path.GetFileNameWithoutExtension(szFileName)
                            szExtension = Path.GetExtension(szFileName)

                            ' .{D} files are skipped silently. Every other file is logged, but
                            ' only .STA files are read, so other extensions are neither posted nor
                            ' deleted.
                            If szExtension.ToUpper <> ".{D}" Then

                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "In SendWebOrderStatus = " & gblOptions.iWebOrderStatusToSendCount & " Ext: " & szExtension.ToUpper & " File: " & szLeafFileName)

                                Select Case szExtension.ToUpper
                                    Case ".STA"

                                        objFile = cUtilities.OpenFileStreamReader(szFileName)


                                        If objFile IsNot Nothing Then

                                            ' Only the first line of the file is used. The reader
                                            ' is closed before parsing so the file can be deleted
                                            ' afterwards.
                                            szLine = objFile.ReadLine()
                                            cUtilities.CloseStreamReader(objFile)

                                            ' An empty or missing first line has nothing to post,
                                            ' so the file counts as handled and is deleted.
                                            If szLine IsNot Nothing AndAlso szLine.Length > 0 Then

                                                ' Fields are separated by the character with code
                                                ' 31. At least 14 fields are needed, so fields 0 to
                                                ' 13 can all be read; a shorter record is deleted
                                                ' without being posted.
                                                iFields = szLine.Split(ChrW(31))
                                                If iFields.Length >= 14 Then

                                                    ' The order ID, status, rewards, totals and error
                                                    ' code are all reset for each file, so an empty
                                                    ' field posts zero.
                                                    lOrderID = 0
                                                    ' Setting the enum to Nothing gives it the value 0,
                                                    ' which the status check below treats as no status.
                                                    eOrderStatus = Nothing
                                                    iMerchantReward = 0
                                                    iAssignedReward = 0
                                                    iCustomerReward = 0
                                                    iOrderTotal = 0
                                                    iDeliveryCharge = 0
                                                    iErrorCode = 0

                                                    ' Fields 0 to 5 and any fields past 13 are read but
                                                    ' ignored. For example, a record with "1234" in
                                                    ' field 6 and "3" in field 7 posts order 1234 with
                                                    ' status 3. A field left empty keeps its zero from
                                                    ' the reset above.
                                                    For iFieldNo = 0 To iFields.Length - 1
                                                        iField = iFields(iFieldNo)
                                                        If iField Is Nothing = False AndAlso iField.Length > 0 Then

                                                            Select Case iFieldNo

                                                                Case 0

                                                                Case 1
                                                                Case 2
                                                                Case 3
                                                                Case 4
                                                                Case 5

                                                                Case 6
                                                                    lOrderID = cUtilities.StringToLong(iField)
                                                                Case 7
                                                                    eOrderStatus = cUtilities.StringToInt(iField)
                                                                Case 8
                                                                    iMerchantReward = cUtilities.StringToInt(iField)
                                                                Case 9
                                                                    iAssignedReward = cUtilities.StringToInt(iField)
                                                                Case 10
                                                                    iCustomerReward = cUtilities.StringToInt(iField)
                                                                Case 11
                                                                    iOrderTotal = cUtilities.StringToInt(iField)
                                                                Case 12
                                                                    iDeliveryCharge = cUtilities.StringToInt(iField)
                                                                Case 13
                                                                    iErrorCode = cUtilities.StringToInt(iField)

                                                            End Select

                                                        End If

                                                    Next

                                                    ' A record with no order ID, or with a zero status,
                                                    ' cannot update an order. It is deleted without
                                                    ' calling the service.
                                                    If lOrderID > 0 Then

                                                        If eOrderStatus <> 0 Then

                                                            ' The web-orders client is created on the first
                                                            ' record that needs posting and reused for the rest
                                                            ' of the pass.
                                                            If objWebOrdersReqs Is Nothing Then

                                                                objWebOrdersReqs = New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                                                                                                 cGlobalOptions.GetOption.CompanyCode, _
                                                                                                 cGlobalOptions.GetOption.LocationCode, _
                                                                                                 cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                                 cGlobalOptions.GetOption.WebServicePassword, _
                                                                                                 gblOptions.InstanceGUID, _
                                                                                                 "SendStockEnabledDisabled", _
                                                                                                 gblOptions.objProxyDetails)

                                                            End If

                                                            If objWebOrdersReqs IsNot Nothing Then

                                                                ' The values are passed in the order customer,
                                                                ' assigned, merchant. In the file they sit as
                                                                ' merchant (8), assigned (9), customer (10).
                                                                objRes = objWebOrdersReqs.UpdateWebOrdersStatus(lOrderID, eOrderStatus, _
                                                                                                                iCustomerReward, iAssignedReward, _
                                                                                                                iMerchantReward, iOrderTotal, _
                                                                                                                iDeliveryCharge, iErrorCode, True)

                                                                If objRes IsNot Nothing Then

                                                                    ' On success the stored service exception is cleared
                                                                    ' and the file is deleted. A reported error keeps
                                                                    ' the file and stops the pass, so later status
                                                                    ' changes for the same order are not posted ahead of
                                                                    ' it.
                                                                    If objRes.m_objError.m_bError = False Then
                                                                        m_szWebOrders_ServiceException = String.Empty
                                                                        bDeleteFile = True
                                                                    Else
                                                                        m_szWebOrders_ServiceException = objRes.m_objError.m_szError
                                                                        bReturn = False
                                                                        Exit For
                                                                    End If

                                                                Else
                                                                    ' A Nothing result means the call itself failed. The
                                                                    ' client's LastException is stored as the reason.
                                                                    m_szWebOrders_ServiceException = objWebOrdersReqs.LastException
                                                                    bReturn = False
                                                                    Exit For
                                                                End If

                                                            Else
                                                                m_szWebOrders_ServiceException = "WEBORDERSService NULL"
                                                                bReturn = False
                                                                Exit For
                                                            End If

                                                        Else
                                                            bDeleteFile = True
                                                        End If

                                                    Else
                                                        bDeleteFile = True
                                                    End If
                                                Else
                                                    bDeleteFile = True
                                                End If
                                            Else
                                                bDeleteFile = True
                                            End If
                                        Else
                                            ' Unlike the cashless sender, a file that cannot be
                                            ' opened stops the pass and returns False, with the
                                            ' path recorded in the stored service exception.
                                            m_szWebOrders_ServiceException = "Failed To Open File: " & szFileName
                                            bReturn = False
                                            Exit For
                                        End If

                                End Select

                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrders, "Out SendWebOrderStatus bDeleteFile = " & bDeleteFile)

                            End If

                            If bDeleteFile = True Then
                                cUtilities.DeleteFile(szFileName)
                            End If

                        Next

                    End If

                End If

            End If

        End If

        ' Runs on every exit path, so the client is disposed once per call whether or not any file
        ' was posted.
        If objWebOrdersReqs IsNot Nothing Then
            objWebOrdersReqs.Dispose()
            objWebOrdersReqs = Nothing
        End If

        Return bReturn

    End Function

    ''' <summary>
    ''' Submits the purchase files in Como\Submit through the interface settings returned for eComo,
    ''' oldest first. It returns True when at least one file was deleted, and that includes files
    ''' dropped after a non-retryable error.
    ''' </summary>
    Private Function SendComoFiles() As Boolean

        Dim objInterface As EposDatabase.cInterfaces.cComoInterface = _
        New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eComo, gblOptions.szAppPath)

        Dim lstComoFilesToSend As ArrayList
        Dim szSearchPath As String = gblOptions.szAppPath & "Como\Submit"
        Dim objFile As StreamReader = Nothing
        Dim bDeleteFile As Boolean
        Dim lTotalFilesSent As Long = 0

        ' Both the URL and the API key must be set, otherwise nothing is listed and the method
        ' returns False.
        If objInterface.URL.Length > 0 AndAlso objInterface.APIKey.Length > 0 Then

            lstComoFilesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)

            If lstComoFilesToSend.Count() > 0 Then

                ' One request object is built only when files are waiting. It is shared by every
                ' file in the pass and disposed after the loop.
                Dim objComoRqst As New cComoRequests(gblOptions.cThisECR.EcrNo, _
                                                     gblOptions.cThisECR.Description, _
                                                     cGlobalOptions.GetOption.LocationCode, _
                                                     gblOptions.szAppPath, _
                                                     objInterface.URL, _
                                                     objInterface.APIKey, _
                                                     objInterface.TimeOut, _
                                                     cGlobalOptions.GetOption.CompanyCode, _
                                                     gblOptions.szVersionString)

                ' A failed file is kept, but the loop carries on with the next file. One rejected
                ' purchase therefore does not hold back the rest.
                For Each szFileName As String In lstComoFilesToSend

                    bDeleteFile = False

                    objFile = cUtilities.OpenFileStreamReader(szFileName)

                    ' A file that cannot be opened is kept and not counted. The loop continues.
                    If objFile IsNot Nothing Then

                        Dim szPurchaseXML As String = objFile.ReadToEnd()

                        If szPurchaseXML IsNot Nothing Then

                            Dim objRes As New cComoRequests.cSubmitPurchaseResult()
                            ' The whole file content is submitted as one purchase, and the outcome
                            ' comes back through objRes.
                            objComoRqst.SubmitPurchase(szPurchaseXML, objRes)

                            If objRes.m_bError = False Then
                                bDeleteFile = True
                            Else
                                'if the error number starts with a 5 (5XXXX) its something funny with the request
                                'Erros codes in the 5XXXX range are "Sytem" type errors and we dont know if the caLL
                                'was actually sucessful or not so we may end up with duplicate transactions on the como servwers
                                'so must try to avoid this by retrying...
                                If CStr(objRes.m_lErrorCode).StartsWith("5") = False Then
                                    'other error type accept as sent successfully
                                    bDeleteFile = True
                                End If
                            End If

                        Else
                            'if wrote a NULL file we should just delete it
                            bDeleteFile = True
                        End If

                        ' The reader is closed before the delete below, so the file is not held
                        ' open when it is removed.
                        cUtilities.CloseStreamReader(objFile)

                    End If

                    If bDeleteFile Then
                        ' The counter includes files deleted after an accepted error and files
                        ' whose content was Nothing, not only successful submissions.
                        lTotalFilesSent = lTotalFilesSent + 1
                        cUtilities.DeleteFile(szFileName)
                    End If

                    'break if required
                    If m_bPostSales1ThreadRunning = False Then
                        Exit For
                    End If

                Next

                objComoRqst.Dispose()
                objComoRqst = Nothing

            End If

        End If

        ' A pass in which nothing was deleted returns False, even when the settings are missing or
        ' the folder is empty.
        If lTotalFilesSent > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Posts the JSON transaction files in 5Loyalty\Submit through the interface settings returned
    ''' for e5Loyalty, oldest first. It returns True when at least one file was deleted.
    ''' </summary>
    Private Function Send5LoyaltyFiles() As Boolean


        Dim objInterface As EposDatabase.cInterfaces.c5LoyaltyInterface = _
        New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.e5Loyalty, gblOptions.szAppPath)

        Dim lstComoFilesToSend As ArrayList
        Dim szSearchPath As String = gblOptions.szAppPath & "5Loyalty\Submit"
        Dim objFile As StreamReader = Nothing
        Dim bDeleteFile As Boolean
        Dim lTotalFilesSent As Long = 0

        ' The URL and the user name must both be set; the password is passed on without being
        ' checked.
        If objInterface.URL.Length > 0 AndAlso objInterface.UserName.Length > 0 Then

            lstComoFilesToSend = cUtilities.GetFiles(szSearchPath, "*.*", clsCompareFileInfo.eSortOrder.eOldestFirst)

            If lstComoFilesToSend.Count() > 0 Then

                ' One request object serves the whole pass and is disposed after the loop.
                Dim object5LoyaltyRqst As New c5LoyaltyRequests(gblOptions.cThisECR.EcrNo, _
                                                                gblOptions.szAppPath, _
                                                                objInterface.URL, _
                                                                objInterface.UserName, _
                                                                objInterface.Password, _
                                                                objInterface.TimeOut, _
                                                                cGlobalOptions.GetOption.LocationCode, _
                                                                cGlobalOptions.GetOption.CompanyCode, _
                                                                gblOptions.szVersionString)

                For Each szFileName As String In lstComoFilesToSend

                    bDeleteFile = False

                    objFile = cUtilities.OpenFileStreamReader(szFileName)

                    If objFile IsNot Nothing Then

                        Dim szPurchaseJSON As String = objFile.ReadToEnd()

                        If szPurchaseJSON IsNot Nothing Then

                            Dim objRes As New c5LoyaltyRequests.cPostTransactionResult()
                            ' The whole file content is posted as one transaction, and the outcome
                            ' comes back through objRes.
                            object5LoyaltyRqst.PostTransactionJSON(szPurchaseJSON, objRes)

                            ' Unlike SendComoFiles, any reported error keeps the file for the next
                            ' call, whatever its error code. The loop then moves on to the next
                            ' file.
                            If objRes.m_bError = False Then
                                bDeleteFile = True
                            Else

                                bDeleteFile = False

                            End If

                        Else
                            'if wrote a NULL file we should just delete it
                            bDeleteFile = True
                        End If

                        ' The reader is closed before the file is deleted, so the delete does not
                        ' run against an open handle.
                        cUtilities.CloseStreamReader(objFile)

                    End If

                    If bDeleteFile Then
                        ' The counter includes files deleted because their content was Nothing.
                        lTotalFilesSent = lTotalFilesSent + 1
                        cUtilities.DeleteFile(szFileName)
                    End If

                    'break if required
                    If m_bPostSales1ThreadRunning = False Then
                        Exit For
                    End If

                Next

                object5LoyaltyRqst.Dispose()
                object5LoyaltyRqst = Nothing

            End If

        End If

        ' A False result means no file was deleted in this pass, for any reason: missing settings,
        ' an empty folder or every post failing.
        If lTotalFilesSent > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
