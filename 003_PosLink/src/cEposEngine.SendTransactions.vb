' Checks that the application can write files into its SalesDataToSend and Journal folders, posts
' queued transaction files to the sales-posting web service, and runs a polling loop that sends
' LiveStore XML files. SendTransactions handles the TransactionsToSend files in the ascending
' order that GetFiles returns. It sends .BIL and .TXT payloads through one cEPOSDataImportRequests
' object that it creates when first needed. It deletes each file once the service accepts it and
' stops at the first failure, so later files wait behind the failed one. SendLiveStoreFiles
' repeats while m_bLiveStoreThreadRunning is set: it sends each XML file, deletes the files that
' were accepted, moves the files that were rejected into LiveStore\Failed, and sleeps between
' passes. The last error text from each service is kept in m_szLastEposDataImport_ServiceException
' and m_szLastLiveStore_ServiceException, and queue sizes are published in gblOptions.
Option Explicit On
Option Strict On

Imports EposComms
Imports System.IO
Imports Microsoft.VisualBasic
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports EposDatabase.cGBNCCOM
Imports System.ServiceProcess.ServiceController
Imports EposDatabase.cHardware
Imports EposDatabase.cDownloads
Imports EposDatabase.cGiveawayCodes
Imports EposDatabase.cOperator
Imports EposDatabase.cReportTotals
Imports EposDatabase.cTillFile
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cReportTotals.cVatRates
Imports EposDatabase.cEftPos
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cDrawers
Imports EposDatabase.cPMSPost
Imports EposDatabase.cVoidReasons
Imports EposDatabase.cShortcutDefinitions
Imports EposDatabase.cInterfaces
Imports EposDatabase.cDiscounts
Imports EposDatabase.cVatTypes
Imports EposDatabase.cFloat
Imports EposDatabase.cMixMatchDefs
Imports EposDatabase.cKeys
Imports CustomControl
Imports EposDatabase.cCashBucketTypes
Imports System.Threading
Imports Newtonsoft.Json
Imports PosLink.JsonResultTypes
Imports System.Net.Sockets
Imports EposDatabase.cTipTypes
Imports EposDatabase.cRoundTypes
Imports EposDatabase.cSystemTypes
Imports EposDatabase.cPriceRequired
Imports EposDatabase.cSoftwareUpdatePortalTypes
Imports HoneywellDriver
Imports EposDatabase.cNonSalesKeysTypes
Imports EposDatabase.cMoneyBack
Imports EposDatabase.cAuditAccessTypes

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Variables"
#End Region

#Region "Sub CheckSalesDataToSendAccess()"
    ''' <summary>
    ''' Tests each folder by creating a throwaway TestComms.{d} file, writing the current time to
    ''' it, closing it and deleting it. A failure at either folder shows a critical popup. The
    ''' Journal folder is tested only if SalesDataToSend passed, so at most one popup is shown per
    ''' call.
    ''' </summary>
    Private Sub CheckSalesDataToSendAccess()
        Dim bFailed As Boolean = False
        Dim szPath As String = String.Empty, szFile As String = String.Empty
        Dim sw As System.IO.StreamWriter

        szPath = gblOptions.szAppPath & "SalesDataToSend"

        'check we can create a file in salesdatatosend forled
        szFile = szPath & "\TestComms.{d}"
        ' A Nothing writer means the file could not be created, and the next check treats that the
        ' same as a failed write.
        sw = cUtilities.OpenStreamWriter(szFile, False, False)

        'quit immediatly if we cant write the test file
        If sw Is Nothing Then
            bFailed = True
        Else
            Try
                sw.WriteLine(Date.Now.ToString)
            Catch ex As Exception
                ' A write exception is reported through DoAssert and then handled as a failed
                ' check instead of being rethrown.
                cEngineBase.DoAssert(ex)
                bFailed = True
            End Try
        End If
        ' Close and delete run on the success path and the failure path alike, so the test file is
        ' not left in the folder either way.
        cUtilities.CloseStreamWriter(sw)
        cUtilities.DeleteFile(szFile)

        If bFailed Then
            SafeShowMsgBox("Critical Error", "Cannot Access The Path " & szPath & " Sales Data Will Not Be Written - Run ChkDsk", 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If

        'now check we can create a file in the journal folder
        If bFailed = False Then
            szPath = gblOptions.szAppPath & "Journal"

            szFile = szPath & "\TestComms.{d}"
            sw = cUtilities.OpenStreamWriter(szFile, False, False)

            'quit immediatly if we cant write the test file
            If sw Is Nothing _
              Then
                bFailed = True
            Else
                Try
                    sw.WriteLine(Date.Now.ToString)
                Catch ex As Exception
                    cEngineBase.DoAssert(ex)
                    bFailed = True
                End Try
            End If
            cUtilities.CloseStreamWriter(sw)
            cUtilities.DeleteFile(szFile)

            ' The popup matches the sales-folder message except that it names Journal data.
            If bFailed Then SafeShowMsgBox("Critical Error", "Cannot Access The Path " & szPath & " Journal Data Will Not Be Written - Run ChkDsk", 20, cUsrTxt.Txt("OK"),
                                           String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Always returns True, so SendTransactions always takes the compressed branch. The
    ''' uncompressed branch, which sends the raw bytes with compress type 0, is reached only if this
    ''' value changes.
    ''' </summary>
    Public ReadOnly Property CompressionEnabled As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Private Function SendTransactions() As Boolean"
    ''' <summary>
    ''' Returns True without sending anything while a restore is running or when the company code,
    ''' location code or sales posting URL is empty. Otherwise it returns False as soon as any file
    ''' fails to read, send or delete, and True when every file was handled.
    ''' </summary>
    Private Function SendTransactions() As Boolean
        Dim nCount As Long, bRead As Boolean
        Dim objEDI As cEPOSDataImportRequests = Nothing
        Dim arrFiles As ArrayList
        Dim szFileName As String = gblOptions.szAppPath & "TransactionsToSend"
        Dim nFile As Integer
        Dim szFilePath As String, szFileNameOnly As String, szFileExt As String
        Dim fs As System.IO.FileStream = Nothing
        Dim cmdBuffer As Byte() = Nothing
        Dim DateFromFileNameResult As cDateFromFileResult

        Dim eReturn As SoapApis.EposDataImport.eNumReturnStatus
        Dim sbr As SoapApis.EposDataImport.cSendBillTransactionResult

        Dim ProcessedOK As Boolean
        Dim bTransferOK As Boolean = True
        Dim compression As Boolean = CompressionEnabled

        Dim sPcSerialNo As String = String.Empty
        Dim nEcrMnemonic As Integer = 0

        ' The ECR number and the licence PC serial default to 0 and an empty string when their
        ' objects are missing. Only the .TXT call passes them on.
        If gblOptions.cThisECR IsNot Nothing Then
            nEcrMnemonic = gblOptions.cThisECR.EcrNo
        End If

        If gblOptions.objLicenceInfo IsNot Nothing Then
            sPcSerialNo = gblOptions.objLicenceInfo.PcSerialNo
        End If

        ' Returning True here reports success even though no file was touched.
        If RestoringProgram = True Then
            Return True
        End If

        ' All three settings must be non-empty before anything is posted. If one is missing, the
        ' files stay queued and the call still reports True.
        If cGlobalOptions.GetOption.CompanyCode.Length = 0 OrElse cGlobalOptions.GetOption.LocationCode.Length = 0 OrElse cGlobalOptions.GetOption.SalesPostingServiceURL.Length = 0 Then Return True

        arrFiles = cUtilities.GetFiles(szFileName, "*.*", clsCompareFileInfo.eSortOrder.Ascending)

        ' The count is published once before the loop and is not lowered as files are deleted.
        gblOptions.iTransactionFilesToSendCount = arrFiles.Count
        If gblOptions.iTransactionFilesToSendCount > 0 Then

            ' The start and end of each pass are logged only when the folder holds files.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "In SendTransactions " & gblOptions.iTransactionFilesToSendCount & " Files")

            For nFile = 0 To arrFiles.Count - 1

                szFileName = CStr(arrFiles(nFile))

                ProcessedOK = False

                ' If the posting thread flag is cleared, the first file logs the condition and
                ' sets failure, which ends the loop at once.
                If m_bPostSales2ThreadRunning = True Then
                    szFileNameOnly = Path.GetFileName(szFileName)
                    szFilePath = Path.GetFileNameWithoutExtension(szFileName)
                    szFileExt = Path.GetExtension(szFileName)

                    ' DateFromFileName supplies the terminal number, the day, month and year, and
                    ' the non-sales flag that are used below.
                    DateFromFileNameResult = DateFromFileName(szFileName)

                    ' Files with the .{d} extension are skipped without being deleted and without
                    ' setting failure, so the loop moves on to the next file.
                    If szFileExt.ToUpper <> ".{D}" Then

                        ' The stream is closed straight after reading, so the file can be deleted
                        ' later in the same pass.
                        fs = cUtilities.OpenFileStream(szFileName)
                        If fs IsNot Nothing Then

                            'read file bytes into cmdBuffer
                            ReadInBuffer(fs, cmdBuffer, nCount, bRead)

                            'close the file stream
                            cUtilities.CloseFileStream(fs)

                            ' An empty file counts as processed and is deleted. A file that was
                            ' not read completely (bRead False) sets failure and is kept for a
                            ' later call.
                            If nCount > 0 Then

                                If bRead = True Then

                                    ' Non-sales files are neither deleted nor counted as failures.
                                    ' They stay in the folder and the loop continues.
                                    If DateFromFileNameResult.m_bNonSalesFile = False Then

                                        Select Case szFileExt.ToUpper
                                            Case ".{D}"
                                                Thread.Sleep(0)

                                            Case ".BIL"
                                                'send using new sales posting webservice
                                                If objEDI Is Nothing Then
                                                    objEDI = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode,
                                                                      gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword,
                                                                      gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                                End If

                                                If objEDI IsNot Nothing Then
                                                    Dim cmpResult As cCompressByteArrayResult
                                                    ' The compressed bytes and their compress type are
                                                    ' passed together, so the service receives both the
                                                    ' payload and how it was packed.
                                                    If compression Then
                                                        cmpResult = cUtilities.CompressByteArray(cmdBuffer)
                                                        Dim dec = cUtilities.DecompressBytes(cmpResult.m_arrRet)
                                                        If dec.m_arrRet IsNot Nothing Then
                                                            If dec.m_arrRet.Length <> cmdBuffer.Length Then
                                                            End If
                                                        End If
                                                    Else
                                                        ' The uncompressed result wraps the original buffer
                                                        ' with compress type 0.
                                                        cmpResult = New cCompressByteArrayResult
                                                        cmpResult.m_iCompressType = 0
                                                        cmpResult.m_arrRet = cmdBuffer
                                                    End If
                                                    ' The bill goes to the service with the terminal
                                                    ' number taken from the file name. A Nothing result
                                                    ' means the call itself threw an exception, and in
                                                    ' that case objEDI.LastException holds the text.
                                                    sbr = objEDI.SendBillTransaction(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, DateFromFileNameResult.m_iTerminalNo, cmpResult.m_arrRet, cmpResult.m_iCompressType)
                                                    If sbr IsNot Nothing Then
                                                        ' The error text is cleared only after a successful
                                                        ' send, so it always reflects the most recent
                                                        ' outcome.
                                                        If sbr.m_bError = False Then
                                                            'All went well, set oke result.
                                                            m_szLastEposDataImport_ServiceException = String.Empty
                                                            ProcessedOK = True
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "SendBillTransaction - Web Service Return Error: " & sbr.m_szError)
                                                            m_szLastEposDataImport_ServiceException = sbr.m_szError
                                                            ' A rejected bill is kept on disk and ends the loop,
                                                            ' so no later file is sent ahead of it.
                                                            bTransferOK = False
                                                        End If
                                                    Else
                                                        '* Web service exception. Service may not have responded. Could have sent it ...
                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "SendBillTransaction - Web Service Ex: " & objEDI.LastException)
                                                        m_szLastEposDataImport_ServiceException = objEDI.LastException
                                                        ' The service may or may not have received the data.
                                                        ' The file is kept, which means it can be sent again
                                                        ' on a later call.
                                                        bTransferOK = False
                                                    End If
                                                Else
                                                    ' This branch runs only if the constructor returned
                                                    ' Nothing. It records a fixed message and stops the
                                                    ' pass.
                                                    m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"
                                                    bTransferOK = False
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "SendBillTransaction - cant create service")
                                                End If

                                            Case ".TXT"
                                                If objEDI Is Nothing Then
                                                    objEDI = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode,
                                                                      gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword,
                                                                      gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                                End If

                                                If objEDI IsNot Nothing Then
                                                    Dim cmpResult As cCompressByteArrayResult
                                                    If compression Then
                                                        cmpResult = cUtilities.CompressByteArray(cmdBuffer)
                                                        Dim dec = cUtilities.DecompressBytes(cmpResult.m_arrRet)
                                                        If dec.m_arrRet IsNot Nothing Then
                                                            If dec.m_arrRet.Length <> cmdBuffer.Length Then
                                                            End If
                                                        End If
                                                    Else
                                                        cmpResult = New cCompressByteArrayResult
                                                        cmpResult.m_iCompressType = 0
                                                        cmpResult.m_arrRet = cmdBuffer
                                                    End If
                                                    ' Unlike the .BIL call, this call also passes the
                                                    ' business date parts, the bare file name, the
                                                    ' payload length, the PC serial, the ECR number and
                                                    ' the instance GUID. The length is taken from the
                                                    ' bytes actually sent, so with compression it is the
                                                    ' compressed length.
                                                    eReturn = objEDI.ReceivePosLinkTransaction(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode,
                                                                                        DateFromFileNameResult.m_iTerminalNo, DateFromFileNameResult.Day, DateFromFileNameResult.Month, DateFromFileNameResult.Year,
                                                                                        szFileNameOnly, cmpResult.m_arrRet, cmpResult.m_arrRet.Length, False, sPcSerialNo, nEcrMnemonic,
                                                                                        gblOptions.InstanceGUID, cmpResult.m_iCompressType)
                                                    If eReturn IsNot Nothing Then
                                                        ' Success is decided by the error code inside the
                                                        ' returned status, not only by whether a status was
                                                        ' returned.
                                                        If eReturn.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK Then
                                                            'All went well, set oke result.
                                                            m_szLastEposDataImport_ServiceException = String.Empty
                                                            ProcessedOK = True
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "ReceivePosLinkTransaction - Web Service Return Error: " & eReturn.m_szMessage)
                                                            m_szLastEposDataImport_ServiceException = eReturn.m_szMessage
                                                            bTransferOK = False
                                                        End If
                                                    Else
                                                        ' A Nothing status means the call threw an
                                                        ' exception. The file is kept and the pass stops.
                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "ReceivePosLinkTransaction - Web Service Ex: " & objEDI.LastException)
                                                        m_szLastEposDataImport_ServiceException = objEDI.LastException
                                                        bTransferOK = False
                                                    End If
                                                Else
                                                    m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"
                                                    bTransferOK = False
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "ReceivePosLinkTransaction - cant create service")
                                                End If

                                            ' Any other extension is logged and then deleted
                                            ' through the ProcessedOK path, so unknown files do
                                            ' not block the queue.
                                            Case Else
                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "Unhandled File: " & szFileName & " Deleting")
                                                ProcessedOK = True

                                        End Select
                                    Else
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "Non Sale File: " & szFileName & " Skipping")
                                    End If
                                Else
                                    bTransferOK = False
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "ReadOK = false for File: " & szFileName)
                                End If
                            Else
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "nCount = 0 for File: " & szFileName)
                                ProcessedOK = True
                            End If

                            ' A delete failure also sets failure and ends the loop, even though
                            ' the service has already accepted the data.
                            If ProcessedOK Then
                                Dim szError As String = String.Empty
                                If cUtilities.DeleteFileEx(szFileName, szError) = False Then
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "Failed To Delete File: " & szFileName & " Error: " & szError)
                                    bTransferOK = False
                                End If
                            End If

                        Else
                            ' A file that cannot be opened stops the pass and stays in place.
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "fs IS NULL For File: " & szFileName)
                            bTransferOK = False
                        End If


                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "File is D File Ext: " & szFileName & " Skipping")
                    End If
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "PostSales2ThreadRunning Not Running")
                    bTransferOK = False
                End If

                ' The first failure ends the pass. Files after it are left untouched until the
                ' next call.
                If bTransferOK = False Then Exit For

            Next

            ' Logged only when files were found, giving the overall result of the pass.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Communications, "Out SendTransactions OK = " & bTransferOK)

        End If

        ' The shared request object is disposed once, after all files, and only if a .BIL or .TXT
        ' file caused it to be created.
        If objEDI IsNot Nothing Then
            objEDI.Dispose()
            objEDI = Nothing
        End If

        Return bTransferOK

    End Function

#End Region

#Region "Sub SendLiveStoreFiles()"
    ''' <summary>
    ''' Runs as a loop for the LiveStore thread. Each pass reads the URL and timeout, sends every
    ''' XML file in LiveStore in ascending order, and then sleeps for a number of seconds set by the
    ''' outcome: 0 after a normal send, 10 when there are no files, 30 when no URL is configured or
    ''' after a service error. Any exception ends the loop for good.
    ''' </summary>
    Private Sub SendLiveStoreFiles()
        Dim sFolder As String = gblOptions.szAppPath & "LiveStore"
        Dim arrFiles As ArrayList
        Dim szFile As String, nFile As Integer
        Dim objSR As IO.StreamReader
        Dim szSendXML As String
        Dim bWebServiceOK As Boolean
        Dim retVal As cLiveStore.cSendXMLResult
        Dim bFileDeleted As Boolean
        Dim iSleepSeconds As Integer
        Dim li As cLiveStoreInterface
        Dim liProvider As New cInterfaces

        ' The interface object is fetched once before the loop. Each pass then reads its URL and
        ' timeout again.
        li = CType(liProvider.GetInterFace(cInterfaces.eInterfaceType.LiveStore), cLiveStoreInterface)

        Try
            While m_bLiveStoreThreadRunning

                Dim szURL As String = String.Empty
                Dim nTimeout As Integer = 0

                If li IsNot Nothing Then
                    szURL = li.URL
                    nTimeout = li.TimeOut
                Else
                    szURL = String.Empty
                End If

                ' Without a URL nothing is sent, the last error is cleared and the pass waits 30
                ' seconds.
                If szURL.Length > 0 Then
                    arrFiles = cUtilities.GetFiles(sFolder, "*.XML", clsCompareFileInfo.eSortOrder.Ascending)

                    If arrFiles IsNot Nothing Then

                        ' The queue size is published on every pass, and it is set to 0 when the
                        ' folder is empty.
                        gblOptions.iLiveStoreFilesToSendCount = arrFiles.Count
                        If gblOptions.iLiveStoreFilesToSendCount > 0 Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.LiveStore, "In SendLiveStoreFiles " & "Files = " & gblOptions.iLiveStoreFilesToSendCount)

                            ' The LiveStore client is created on first use and kept in the field
                            ' across passes and calls. It is not disposed here.
                            If m_objLiveStoreService Is Nothing Then
                                m_objLiveStoreService = New cLiveStore(gblOptions.szAppPath, gblOptions.szVersionString)
                            End If

                            For nFile = 0 To arrFiles.Count - 1

                                szFile = CStr(arrFiles(nFile))

                                'set delete file flag off
                                bWebServiceOK = False
                                bFileDeleted = False

                                'If Live Store thread abort flag is set then exit now( sending files )
                                If m_bLiveStoreThreadRunning = False Then Exit For

                                ' A file that cannot be opened leaves both flags False, which ends
                                ' this pass below. The sleep time stays at whatever an earlier
                                ' step set; for example, after a normal send it is 0, so the next
                                ' pass starts at once.
                                objSR = cUtilities.OpenFileStreamReader(szFile)
                                If objSR IsNot Nothing Then
                                    'read xml file content to a string..
                                    szSendXML = objSR.ReadToEnd
                                    cUtilities.CloseStreamReader(objSR)

                                    If szSendXML IsNot Nothing Then
                                        ' An empty or Nothing file body is treated as sent, so the
                                        ' file is deleted without a web call.
                                        If szSendXML.Length > 0 Then
                                            'send xml using a web service
                                            retVal = m_objLiveStoreService.SendXML(gblOptions.szAppPath, szURL, nTimeout, szFile, szSendXML, gblOptions.cThisECR)
                                            Dim bConnectError As Boolean = retVal.m_bConnectError

                                            ' There are three outcomes. On success the file is
                                            ' deleted. A non-service error logs a stock command
                                            ' and moves the file to Failed, then the pass goes on
                                            ' to the next file. A service error keeps the file,
                                            ' records the error, ends the pass and waits 30
                                            ' seconds.
                                            If retVal.m_bError = False Then
                                                m_szLastLiveStore_ServiceException = String.Empty
                                                bWebServiceOK = True
                                                iSleepSeconds = 0
                                            ElseIf retVal.m_bError Then
                                                If retVal.m_bServiceError = False Then
                                                    Dim szDetails As String = String.Empty
                                                    ' The details string is the error text followed by
                                                    ' ChrW(31), and it is logged as a
                                                    ' LiveStoreFailureLogged command against the current
                                                    ' business date, ECR and session.
                                                    szDetails &= retVal.m_szError & ChrW(31)
                                                    cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, cReportTotals.eNumStockNetCommands.LiveStoreFailureLogged, szDetails, GetCurrentSession)
                                                    ' Despite its name, this flag here means the file is
                                                    ' to be moved to Failed, not deleted.
                                                    bFileDeleted = True
                                                    m_szLastLiveStore_ServiceException = String.Empty
                                                    iSleepSeconds = 0
                                                Else
                                                    bFileDeleted = False
                                                    m_szLastLiveStore_ServiceException = retVal.m_szError
                                                    ' A service-level error keeps the file in place, so
                                                    ' it is retried first on the next pass after the 30
                                                    ' second wait.
                                                    iSleepSeconds = 30
                                                End If
                                            End If
                                        Else
                                            bWebServiceOK = True
                                        End If
                                    Else
                                        bWebServiceOK = True
                                    End If
                                Else
                                    bWebServiceOK = False
                                End If

                                ' A rejected file is moved into LiveStore\Failed under the same
                                ' name, which takes it out of the queue without losing its data.
                                If bFileDeleted = True Then cUtilities.MoveFileEx(szFile, gblOptions.szAppPath & "LiveStore\Failed\" & System.IO.Path.GetFileName(szFile))

                                ' Deleting after a success also clears the error, because the
                                ' server was reached.
                                If bWebServiceOK Then
                                    'clear the exception, we did contact the server
                                    m_szLastLiveStore_ServiceException = String.Empty
                                    cUtilities.DeleteFile(szFile)
                                Else
                                    ' A file that was neither sent nor moved ends the pass, so the
                                    ' file is retried before any file after it.
                                    If bFileDeleted = False Then
                                        'If bFileDeleted = false then we have failed to send this file, break out and resend.. 
                                        Exit For
                                    End If
                                End If
                            Next  'FOR EACH szFile 'get each file in loop

                            ' The count logged here is the one taken at the start of the pass, not
                            ' the number actually sent.
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.LiveStore, "Out SendLiveStoreFiles " & "Files = " & gblOptions.iLiveStoreFilesToSendCount)
                        Else
                            'no files to send
                            iSleepSeconds = 10
                        End If  ' If m_iLiveStoreFilesToSendCount > 0
                    Else
                        'no files to send
                        iSleepSeconds = 10
                    End If  'If arr
                Else
                    ' With no URL configured there is no service to fail, so any earlier error
                    ' text is cleared.
                    m_szLastLiveStore_ServiceException = String.Empty
                    iSleepSeconds = 30
                End If

                If iSleepSeconds > 0 Then
                    ' The loop runs from 0 to iSleepSeconds, so 30 gives 31 one-second sleeps
                    ' (about 31 s) and 10 gives about 11 s. Both flags are checked each second, so
                    ' a stop request waits about one second at most.
                    For nFile = 0 To iSleepSeconds
                        'If Live Store thread abort flag is set then exit now( delaying for new files )
                        If m_bLiveStoreThreadRunning = False Then Exit For
                        Thread.Sleep(1000)
                        ' Clearing m_bRunning only shortens the wait. The outer loop continues
                        ' until m_bLiveStoreThreadRunning is cleared.
                        If m_bRunning = False Then Exit For
                    Next
                End If

            End While
        Catch ex As Exception
            ' Any exception is reported and ends the method, so the LiveStore loop does not
            ' restart by itself.
            cEngineBase.DoAssert(ex)
        End Try

    End Sub
#End Region


End Class
