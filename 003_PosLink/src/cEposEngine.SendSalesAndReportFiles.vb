' Uploads queued point-of-sale files from three folders under the application path to an EPOS data
' import web service, and deletes each file once the service accepts it. Each sender lists its
' folder and reads one file at a time into a byte array. It routes the file by extension to a
' ReceivePosLink call on one cEPOSDataImportRequests instance, created when first needed, and
' disposes that instance when the pass ends. The sales and journal senders run only while
' m_bPostSales2ThreadRunning is True, and the report sender only while m_bPostSales1ThreadRunning
' is True. All three write the latest service error to m_szLastEposDataImport_ServiceException,
' which EposDataImportException reads back.
Imports System.Threading
Imports SoapApis
Imports EposDatabase
Imports Microsoft
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase

    ''' <summary>
    ''' Sends the files in SalesDataToSend in the order GetFiles returns them and returns False at
    ''' the first failure, leaving that file and the rest for a later call. .CMD files go to
    ''' ReceivePosLinkCommandFile, .TXT files to ReceivePosLinkFile and .JNL files to
    ''' ReceivePosLinkJournal. .OTA files and files that DateFromFileName marks as non-sales stay in
    ''' the folder without failing the pass. Other extensions and empty files are deleted unsent.
    ''' Returns True when the required options are missing or the folder is empty.
    ''' </summary>
    Private Function SendSalesFilesV2() As Boolean
        Dim lCount As Long
        Dim bReadOk As Boolean

        ' Created on the first file that needs it and reused for the rest of the loop, so a folder
        ' of 20 files opens one service client, not 20. It is disposed after the loop.
        Dim objEposDataImportService As cEPOSDataImportRequests = Nothing

        Dim oColSalesFiles As ArrayList
        ' szAppPath is joined to the folder name with no separator added, so it is expected to end
        ' with one.
        Dim szSalesFilesFolder As String = gblOptions.szAppPath & "SalesDataToSend"
        Dim iLoop As Integer
        Dim szFileToSend As String

        Dim szFileNameOnly As String
        Dim szFileName As String
        Dim szFileExtension As String
        Dim fs As FileStream = Nothing
        Dim arrBuffer() As Byte = Nothing
        Dim DateResult As cDateFromFileResult
        Dim rImportEnumReturnFileRes As SoapApis.EposDataImport.eNumReturnStatus
        Dim bDeleteFile As Boolean

        Dim szEodSerialNumber As String = String.Empty
        Dim iEcrNo As Integer = 0

        ' Becomes False on the first failure. The check at the bottom of the loop then ends the
        ' pass, and this value is returned.
        Dim fResult As Boolean = True

        ' Read once, so every file in this pass is sent with the same compression choice.
        Dim bUseCompression As Boolean = Me.CompressionEnabled

        ' (x Is Nothing = False) groups as (x Is Nothing) = False, meaning x IsNot Nothing.
        ' Without an ECR object, the ECR number sent with every upload stays 0.
        If (gblOptions.cThisECR Is Nothing = False) Then iEcrNo = gblOptions.cThisECR.EcrNo

        ' Without licence info, the serial number passed with every upload stays String.Empty.
        If (gblOptions.objLicenceInfo Is Nothing = False) Then szEodSerialNumber = gblOptions.objLicenceInfo.PcSerialNo

        ' All three options must be non-empty. Otherwise nothing is listed, sent or deleted, the
        ' waiting-files count in gblOptions is not updated, and the function returns True.
        If (EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.LocationCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.SalesPostingServiceURL.Length > 0) Then
            ' GetFiles returns full paths in the ascending order defined by clsCompareFileInfo.
            oColSalesFiles = cUtilities.GetFiles(szSalesFilesFolder, "*.*", clsCompareFileInfo.eSortOrder.Ascending)
            ' Published so other code can read how many sales files are waiting. It is the count
            ' at the start of the pass and is not lowered as files are deleted.
            gblOptions.iSalesFilesToSendCount = oColSalesFiles.Count

            If (gblOptions.iSalesFilesToSendCount > 0) Then

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "In SendSalesFilesV2 " & gblOptions.iSalesFilesToSendCount & " Files")

                ' Each iteration handles one file, and the loop ends as soon as fResult turns
                ' False, so at most one failing file is tried per call.
                For iLoop = 0 To oColSalesFiles.Count - 1
                    szFileToSend = oColSalesFiles(iLoop)

                    ' Reset for each file so that a delete decision made for the previous file
                    ' does not carry over.
                    bDeleteFile = False

                    ' Checked before each file, so a stop request halts the pass between files. A
                    ' stopped thread counts as a failure and ends the loop.
                    If (m_bPostSales2ThreadRunning = True) Then
                        szFileName = Path.GetFileName(szFileToSend)
                        szFileNameOnly = Path.GetFileNameWithoutExtension(szFileToSend)
                        szFileExtension = Path.GetExtension(szFileToSend)

                        ' ToUpper makes the extension test case-insensitive. Files with this
                        ' extension are logged and left in the folder without changing fResult.
                        If ((szFileExtension.ToUpper() <> ".{D}")) Then
                            ' DateResult supplies the terminal number, day, month, year, session
                            ' number and non-sales flag used below, all taken from the file path
                            ' by DateFromFileName.
                            DateResult = DateFromFileName(szFileToSend)
                            ' A Nothing stream means the file could not be opened. That fails the
                            ' pass without deleting the file.
                            fs = cUtilities.OpenFileStream(szFileToSend)
                            If (fs Is Nothing = False) Then
                                ' The code relies on this call to fill arrBuffer, lCount and
                                ' bReadOk. The stream is closed straight after, so it no longer
                                ' holds the file when the file is later deleted.
                                Call ReadInBuffer(fs, arrBuffer, lCount, bReadOk)
                                Call cUtilities.CloseFileStream(fs)

                                ' Zero bytes means the file is deleted unsent, whatever bReadOk
                                ' says. More than zero bytes with bReadOk False keeps the file and
                                ' fails the pass.
                                If (lCount > 0) Then
                                    If bReadOk Then
                                        ' Non-sales files are logged and kept. They neither fail
                                        ' the pass nor get deleted, so they are seen again on
                                        ' every call.
                                        If (DateResult.m_bNonSalesFile = False) Then
                                            ' Routes by the upper-cased extension. Each sending
                                            ' branch marks the file for deletion only when the
                                            ' service answers with error code OK.
                                            Select Case (szFileExtension.ToUpper)

                                                Case ".{D}"
                                                    System.Threading.Thread.Sleep(0)

                                                ' .OTA files leave bDeleteFile False and fResult
                                                ' True, so they remain in the folder and the loop
                                                ' moves on.
                                                Case ".OTA"
                                                    'Not Sending This Type 

                                                Case ".CMD"
                                                    ' Builds the shared client from the company,
                                                    ' location, web-service credentials, licence,
                                                    ' version and proxy details. Later branches reuse
                                                    ' it.
                                                    If (objEposDataImportService Is Nothing) Then objEposDataImportService = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                                                    If (objEposDataImportService Is Nothing) = False Then

                                                        ' Command files are sent exactly as read, never
                                                        ' compressed, together with the terminal, date and
                                                        ' session number from the file name, the serial
                                                        ' number and the ECR number.
                                                        rImportEnumReturnFileRes = objEposDataImportService.ReceivePosLinkCommandFile(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                                DateResult.m_iTerminalNo, DateResult.Day, DateResult.Month, DateResult.Year, szFileName, arrBuffer, arrBuffer.Length, szEodSerialNumber, iEcrNo, DateResult.m_iSessionNo)

                                                        ' A Nothing result means the call itself produced no
                                                        ' answer. The client's LastException is then logged
                                                        ' and stored in place of a service message.
                                                        If (rImportEnumReturnFileRes Is Nothing = False) Then
                                                            ' Only an OK error code clears the stored exception
                                                            ' text and marks the file for deletion. Any other
                                                            ' code keeps the file and stores the service's own
                                                            ' message.
                                                            If (rImportEnumReturnFileRes.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK) Then
                                                                m_szLastEposDataImport_ServiceException = String.Empty

                                                                bDeleteFile = True
                                                            Else
                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkCommandFile - Web Service Return Error: " & rImportEnumReturnFileRes.m_szMessage)
                                                                m_szLastEposDataImport_ServiceException = rImportEnumReturnFileRes.m_szMessage

                                                                ' Stops the pass after this file, and the file stays
                                                                ' on disk to be retried on a later call.
                                                                fResult = False
                                                            End If
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkCommandFile - Web Service Ex: " & objEposDataImportService.LastException)
                                                            m_szLastEposDataImport_ServiceException = objEposDataImportService.LastException

                                                            fResult = False
                                                        End If
                                                    Else
                                                        m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"

                                                        fResult = False
                                                    End If

                                                ' .TXT files go through the same client, with
                                                ' optional compression, before ReceivePosLinkFile.
                                                Case ".TXT"
                                                    If (objEposDataImportService Is Nothing) Then objEposDataImportService = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                                                    If (objEposDataImportService Is Nothing) = False Then


                                                        Dim cCompressedFileResultsFile As cUtilities.cCompressByteArrayResult
                                                        ' With compression on, CompressByteArray supplies
                                                        ' both the bytes to send and the compression type
                                                        ' code passed to the service.
                                                        If (bUseCompression) Then
                                                            cCompressedFileResultsFile = cUtilities.CompressByteArray(arrBuffer)
                                                            Dim cDecompressedFileResults As cUtilities.cDecompressBytesResult = cUtilities.DecompressBytes(cCompressedFileResultsFile.m_arrRet)
                                                            If (cDecompressedFileResults.m_arrRet Is Nothing = False) Then
                                                                If (cDecompressedFileResults.m_arrRet.Length <> arrBuffer.Length) Then
                                                                End If
                                                            End If
                                                        Else
                                                            ' With compression off, the raw buffer is wrapped
                                                            ' with compression type 0, so the upload call below
                                                            ' is the same in both cases. For example, a
                                                            ' 4,096-byte file is sent as 4,096 bytes with type
                                                            ' 0.
                                                            cCompressedFileResultsFile = New cUtilities.cCompressByteArrayResult
                                                            cCompressedFileResultsFile.m_iCompressType = 0
                                                            cCompressedFileResultsFile.m_arrRet = arrBuffer
                                                        End If

                                                        ' The length passed is that of m_arrRet, the bytes
                                                        ' actually sent. With compression on, this differs
                                                        ' from the file's size on disk.
                                                        rImportEnumReturnFileRes = objEposDataImportService.ReceivePosLinkFile(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                                DateResult.m_iTerminalNo, DateResult.Day, DateResult.Month, DateResult.Year, szFileName, cCompressedFileResultsFile.m_arrRet, cCompressedFileResultsFile.m_arrRet.Length, False, DateResult.m_iSessionNo, szEodSerialNumber, iEcrNo, cCompressedFileResultsFile.m_iCompressType)

                                                        ' Same result handling as the command branch, with
                                                        ' log lines tagged ReceivePosLinkFile.
                                                        If (rImportEnumReturnFileRes Is Nothing = False) Then
                                                            If (rImportEnumReturnFileRes.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK) Then
                                                                m_szLastEposDataImport_ServiceException = String.Empty

                                                                bDeleteFile = True
                                                            Else
                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkFile - Web Service Return Error: " & rImportEnumReturnFileRes.m_szMessage)
                                                                m_szLastEposDataImport_ServiceException = rImportEnumReturnFileRes.m_szMessage

                                                                fResult = False
                                                            End If
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkFile - Web Service Ex: " & objEposDataImportService.LastException)
                                                            m_szLastEposDataImport_ServiceException = objEposDataImportService.LastException

                                                            fResult = False
                                                        End If
                                                    Else
                                                        m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"

                                                        fResult = False
                                                    End If

                                                ' .JNL files found in the sales folder are sent here
                                                ' through ReceivePosLinkJournal, with the same
                                                ' compression handling as .TXT.
                                                ' SendJournalSalesFiles sends the same extension
                                                ' from its own folder.
                                                Case ".JNL"
                                                    If (objEposDataImportService Is Nothing) Then objEposDataImportService = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                                                    If (objEposDataImportService Is Nothing) = False Then

                                                        Dim cCompressedFileResultsFile As cUtilities.cCompressByteArrayResult
                                                        If (bUseCompression) Then
                                                            cCompressedFileResultsFile = cUtilities.CompressByteArray(arrBuffer)
                                                            Dim cDecompressedFileResults As cUtilities.cDecompressBytesResult = cUtilities.DecompressBytes(cCompressedFileResultsFile.m_arrRet)
                                                            If (cDecompressedFileResults.m_arrRet Is Nothing = False) Then
                                                                If (cDecompressedFileResults.m_arrRet.Length <> arrBuffer.Length) Then
                                                                End If
                                                            End If
                                                        Else
                                                            cCompressedFileResultsFile = New cUtilities.cCompressByteArrayResult
                                                            cCompressedFileResultsFile.m_iCompressType = 0
                                                            cCompressedFileResultsFile.m_arrRet = arrBuffer
                                                        End If

                                                        ' Unlike ReceivePosLinkFile, this call takes no
                                                        ' session number.
                                                        rImportEnumReturnFileRes = objEposDataImportService.ReceivePosLinkJournal(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                                DateResult.m_iTerminalNo, DateResult.Day, DateResult.Month, DateResult.Year, szFileName, cCompressedFileResultsFile.m_arrRet, cCompressedFileResultsFile.m_arrRet.Length, False, szEodSerialNumber, iEcrNo, cCompressedFileResultsFile.m_iCompressType)

                                                        If (rImportEnumReturnFileRes Is Nothing = False) Then
                                                            If (rImportEnumReturnFileRes.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK) Then
                                                                m_szLastEposDataImport_ServiceException = String.Empty

                                                                bDeleteFile = True
                                                            Else
                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkJournal - Web Service Return Error: " & rImportEnumReturnFileRes.m_szMessage)
                                                                m_szLastEposDataImport_ServiceException = rImportEnumReturnFileRes.m_szMessage

                                                                fResult = False
                                                            End If
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReceivePosLinkJournal - Web Service Ex: " & objEposDataImportService.LastException)
                                                            m_szLastEposDataImport_ServiceException = objEposDataImportService.LastException

                                                            fResult = False
                                                        End If
                                                    Else
                                                        m_szLastEposDataImport_ServiceException = "EPOSDataImportService NULL"

                                                        fResult = False
                                                    End If

                                                ' Any other extension is logged and deleted unsent,
                                                ' so it never blocks the queue, but its contents are
                                                ' not uploaded.
                                                Case Else
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "Unhandled File: " & szFileToSend & " Deleting")
                                                    bDeleteFile = True

                                            End Select
                                        Else
                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "Non Sale File: " & szFileToSend & " Skipping")
                                        End If
                                    Else
                                        ' Keeps the file and fails the pass, so an unread file is
                                        ' retried on a later call rather than deleted.
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "ReadOK = false for File: " & szFileToSend)

                                        fResult = False
                                    End If
                                Else
                                    ' Empty files are deleted so they neither stop later files nor
                                    ' return on every pass.
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "nCount = 0 for File: " & szFileToSend)

                                    bDeleteFile = True
                                End If

                                ' Single deletion point for every outcome that chose to drop the
                                ' file: accepted uploads, unknown extensions and empty files.
                                If (bDeleteFile = True) Then
                                    Dim szError As String = String.Empty

                                    ' DeleteFileEx reports its error text through szError. A file
                                    ' that cannot be deleted fails the pass, and because it stays
                                    ' on disk, a file the service already accepted is listed and
                                    ' sent again next time.
                                    If (cUtilities.DeleteFileEx(szFileToSend, szError) = False) Then
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "Failed To Delete File: " & szFileToSend & " Error: " & szError)
                                        fResult = False
                                    End If
                                End If
                            Else
                                ' A file that cannot be opened is kept and logged, and the pass
                                ' stops here.
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "fs IS NULL For File: " & szFileToSend)

                                fResult = False
                            End If
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "File is D File Ext: " & szFileToSend & " Skipping")
                        End If

                    Else
                        ' When the thread flag is off, the file is left untouched and the pass
                        ' ends with False.
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "PostSales2ThreadRunning Not Running")

                        fResult = False
                    End If

                    ' Single exit point for every failure above, so later files are never sent
                    ' ahead of one that failed.
                    If (fResult = False) Then
                        Exit For
                    End If
                Next

                ' Logged only when the folder had files at the start of the pass.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.EODIMPORT, "Out SendSalesFilesV2 OK = " & fResult)
            End If
        End If

        ' Runs whether or not the options check passed. The client exists only if at least one
        ' file reached a sending branch.
        If (objEposDataImportService Is Nothing = False) Then
            objEposDataImportService.Dispose()
            objEposDataImportService = Nothing
        End If

        ' True means each file handled this pass was sent, kept by rule, or deleted without error.
        Return (fResult)
    End Function


    ''' <summary>
    ''' Sends .RPT files from ReportDataToSend through ReceivePosLinkReport, deleting each accepted
    ''' file, and stops at the first failure with Exit For rather than a check at the bottom of the
    ''' loop. It depends on m_bPostSales1ThreadRunning, checked before and after each file, and a
    ''' cleared flag ends the loop without setting the result to False. Other extensions and empty
    ''' files are deleted unsent and non-sales files are kept. Failures inside the loop are not
    ''' logged.
    ''' </summary>
    Private Function SendReportFiles() As Boolean
        Dim lCount As Long
        Dim bReadOk As Boolean

        Dim objEposDataImportService As cEPOSDataImportRequests = Nothing

        Dim oColReportFiles As ArrayList
        ' A separate queue folder, gated by the same three required options as the sales sender.
        Dim szReportFilesFolder As String = gblOptions.szAppPath & "ReportDataToSend"
        Dim iLoop As Integer
        Dim szFileToSend As String

        Dim szFileNameOnly As String
        Dim szFileName As String
        Dim szFileExtension As String
        Dim fs As FileStream = Nothing
        Dim arrBuffer() As Byte = Nothing
        Dim DateResult As cDateFromFileResult
        Dim rReturnFileRes As SoapApis.EposDataImport.eNumReturnStatus
        Dim bDeleteFile As Boolean

        Dim szEodSerialNumber As String = String.Empty
        Dim iEcrNo As Integer = 0

        Dim fResult As Boolean = True

        ' Read once per pass, as in the sales sender.
        Dim bUseCompression As Boolean = Me.CompressionEnabled

        If (gblOptions.cThisECR Is Nothing = False) Then iEcrNo = gblOptions.cThisECR.EcrNo

        If (gblOptions.objLicenceInfo Is Nothing = False) Then szEodSerialNumber = gblOptions.objLicenceInfo.PcSerialNo

        If (EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.LocationCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.SalesPostingServiceURL.Length > 0) Then
            oColReportFiles = cUtilities.GetFiles(szReportFilesFolder, "*.*", clsCompareFileInfo.eSortOrder.Ascending)
            ' Count at the start of the pass, published in gblOptions for other code to read.
            gblOptions.iReportFilesToSendCount = oColReportFiles.Count

            If (gblOptions.iReportFilesToSendCount > 0) Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.REPORTS, "In SendReportFiles = " & gblOptions.iReportFilesToSendCount)

                For iLoop = 0 To oColReportFiles.Count - 1
                    szFileToSend = oColReportFiles(iLoop)

                    ' Checked before any work on the file, so a stop request leaves this file and
                    ' later ones in place and returns the current fResult.
                    If (m_bPostSales1ThreadRunning = False) Then Exit For

                    szFileName = Path.GetFileName(szFileToSend)
                    szFileNameOnly = Path.GetFileNameWithoutExtension(szFileToSend)
                    szFileExtension = Path.GetExtension(szFileToSend)

                    ' Files with the .{D} extension are skipped silently here and do not count as
                    ' failures.
                    If ((szFileExtension.ToUpper() <> ".{D}")) Then
                        DateResult = DateFromFileName(szFileToSend)
                        fs = cUtilities.OpenFileStream(szFileToSend)
                        If (fs Is Nothing = False) Then
                            Call ReadInBuffer(fs, arrBuffer, lCount, bReadOk)
                            Call cUtilities.CloseFileStream(fs)

                            If (lCount > 0) Then
                                If bReadOk Then
                                    ' Reset only after a successful read. The other paths either
                                    ' set bDeleteFile to True or leave the loop before the
                                    ' deletion test, so a value from the previous file is never
                                    ' used.
                                    bDeleteFile = False
                                    ' Non-sales report files leave bDeleteFile False, so they are
                                    ' kept and the loop continues.
                                    If (DateResult.m_bNonSalesFile = False) Then
                                        Select Case (szFileExtension.ToUpper)
                                            Case ".{D}"
                                                System.Threading.Thread.Sleep(0)

                                            ' Only report files are uploaded, and the shared
                                            ' client is created on the first one.
                                            Case ".RPT"
                                                If (objEposDataImportService Is Nothing) Then objEposDataImportService = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                                                If (objEposDataImportService Is Nothing) = False Then

                                                    Dim cCompressedFileResultsFile As cUtilities.cCompressByteArrayResult
                                                    If (bUseCompression) Then
                                                        cCompressedFileResultsFile = cUtilities.CompressByteArray(arrBuffer)
                                                        Dim cDecompressedFileResults As cUtilities.cDecompressBytesResult = cUtilities.DecompressBytes(cCompressedFileResultsFile.m_arrRet)
                                                        If (cDecompressedFileResults.m_arrRet Is Nothing = False) Then
                                                            If (cDecompressedFileResults.m_arrRet.Length <> arrBuffer.Length) Then
                                                            End If
                                                        End If
                                                    Else
                                                        cCompressedFileResultsFile = New cUtilities.cCompressByteArrayResult
                                                        cCompressedFileResultsFile.m_iCompressType = 0
                                                        cCompressedFileResultsFile.m_arrRet = arrBuffer
                                                    End If

                                                    ' Sends the possibly compressed bytes with the
                                                    ' terminal number and date from the file name. This
                                                    ' call takes no session number.
                                                    rReturnFileRes = objEposDataImportService.ReceivePosLinkReport(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                            DateResult.m_iTerminalNo, DateResult.Day, DateResult.Month, DateResult.Year, szFileName, cCompressedFileResultsFile.m_arrRet, cCompressedFileResultsFile.m_arrRet.Length, szEodSerialNumber, iEcrNo, cCompressedFileResultsFile.m_iCompressType)

                                                    ' AndAlso short-circuits, so m_eErrorCode is read
                                                    ' only when a result came back. Both a missing
                                                    ' result and a non-OK code take the Else branch.
                                                    If (rReturnFileRes Is Nothing = False) AndAlso (rReturnFileRes.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK) Then
                                                        m_szLastEposDataImport_ServiceException = String.Empty

                                                        bDeleteFile = True
                                                    Else
                                                        ' In both failure cases, the stored text comes from
                                                        ' the client's LastException, not from the result's
                                                        ' message.
                                                        m_szLastEposDataImport_ServiceException = objEposDataImportService.LastException

                                                        fResult = False

                                                        Exit For
                                                    End If
                                                Else
                                                    m_szLastEposDataImport_ServiceException = "EposDataImportService NULL"

                                                    fResult = False

                                                    Exit For
                                                End If

                                            ' Any other extension, for example .TXT, is deleted
                                            ' without being sent.
                                            Case Else
                                                bDeleteFile = True

                                        End Select
                                    End If
                                Else
                                    ' A failed read of a non-empty file keeps it and ends the
                                    ' pass.
                                    fResult = False

                                    Exit For
                                End If
                            Else
                                ' Zero bytes read: the file is deleted, as in the other senders.
                                bDeleteFile = True
                            End If

                            ' DeleteFile reports only success or failure. A failure ends the pass
                            ' with False and leaves an accepted report on disk, to be sent again.
                            If (bDeleteFile = True) AndAlso (cUtilities.DeleteFile(szFileToSend) = False) Then
                                fResult = False

                                Exit For
                            End If
                        Else
                            ' A report file that cannot be opened ends the pass and stays in the
                            ' folder.
                            fResult = False

                            Exit For
                        End If
                    End If
                    ' Second check, so a stop request raised during an upload ends the loop before
                    ' the next file is read.
                    If (m_bPostSales1ThreadRunning = False) Then Exit For
                Next

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.REPORTS, "Out SendReportFiles")
            End If
        End If

        ' Reached on every path, including the Exit For exits above, because they leave only the
        ' loop and not the function.
        If (objEposDataImportService Is Nothing = False) Then
            objEposDataImportService.Dispose()
            objEposDataImportService = Nothing
        End If

        ' False only after a read, open, upload or delete failure. A stop request on its own
        ' returns True.
        Return (fResult)
    End Function


    ''' <summary>
    ''' Sends .JNL files from JournalDataToSend through ReceivePosLinkJournal, following the same
    ''' steps, checks and failure rule as SendSalesFilesV2. It is gated by the same
    ''' m_bPostSales2ThreadRunning flag, logs under the JOURNALIMPORT type and stores its count in
    ''' iJournalFilesToSendCount. Only .JNL files are uploaded: other extensions and empty files are
    ''' deleted unsent, non-sales and .{D} files are kept, and the first failure ends the pass.
    ''' </summary>
    Private Function SendJournalSalesFiles() As Boolean
        Dim lCount As Long
        Dim bReadOk As Boolean

        Dim objEposDataImportService As cEPOSDataImportRequests = Nothing

        Dim oColSalesFiles As ArrayList
        ' Journal queue folder. Its files are listed in ascending order, like the sales queue.
        Dim szSalesFilesFolder As String = gblOptions.szAppPath & "JournalDataToSend"
        Dim iLoop As Integer
        Dim szFileToSend As String

        Dim szFileNameOnly As String
        Dim szFileName As String
        Dim szFileExtension As String
        Dim fs As FileStream = Nothing
        Dim arrBuffer() As Byte = Nothing
        Dim DateResult As cDateFromFileResult
        Dim rImportEnumReturnFileRes As SoapApis.EposDataImport.eNumReturnStatus
        Dim bDeleteFile As Boolean

        Dim szEodSerialNumber As String = String.Empty
        Dim iEcrNo As Integer = 0

        Dim fResult As Boolean = True

        Dim bUseCompression As Boolean = Me.CompressionEnabled

        If (gblOptions.cThisECR Is Nothing = False) Then iEcrNo = gblOptions.cThisECR.EcrNo

        If (gblOptions.objLicenceInfo Is Nothing = False) Then szEodSerialNumber = gblOptions.objLicenceInfo.PcSerialNo

        If (EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.LocationCode.Length > 0) AndAlso (EposDatabase.cGlobalOptions.GetOption.SalesPostingServiceURL.Length > 0) Then
            oColSalesFiles = cUtilities.GetFiles(szSalesFilesFolder, "*.*", clsCompareFileInfo.eSortOrder.Ascending)
            ' Count at the start of the pass, published for other code to read.
            gblOptions.iJournalFilesToSendCount = oColSalesFiles.Count

            If (gblOptions.iJournalFilesToSendCount > 0) Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "In SendJournalSalesFiles " & gblOptions.iJournalFilesToSendCount & " Files")

                For iLoop = 0 To oColSalesFiles.Count - 1
                    szFileToSend = oColSalesFiles(iLoop)

                    bDeleteFile = False

                    ' Shares the sales thread flag, so stopping that thread also stops journal
                    ' sending. A cleared flag fails the pass.
                    If (m_bPostSales2ThreadRunning = True) Then
                        szFileName = Path.GetFileName(szFileToSend)
                        szFileNameOnly = Path.GetFileNameWithoutExtension(szFileToSend)
                        szFileExtension = Path.GetExtension(szFileToSend)

                        If ((szFileExtension.ToUpper() <> ".{D}")) Then
                            DateResult = DateFromFileName(szFileToSend)
                            fs = cUtilities.OpenFileStream(szFileToSend)
                            If (fs Is Nothing = False) Then
                                Call ReadInBuffer(fs, arrBuffer, lCount, bReadOk)
                                Call cUtilities.CloseFileStream(fs)

                                If (lCount > 0) Then
                                    If bReadOk Then
                                        If (DateResult.m_bNonSalesFile = False) Then
                                            Select Case (szFileExtension.ToUpper)

                                                Case ".{D}"
                                                    System.Threading.Thread.Sleep(0)

                                                ' Same client creation on first use as in the sales
                                                ' sender. This is the only branch here that sends.
                                                Case ".JNL"
                                                    If (objEposDataImportService Is Nothing) Then objEposDataImportService = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                                                    If (objEposDataImportService Is Nothing) = False Then

                                                        Dim cCompressedFileResultsFile As cUtilities.cCompressByteArrayResult
                                                        If (bUseCompression) Then
                                                            cCompressedFileResultsFile = cUtilities.CompressByteArray(arrBuffer)
                                                            Dim cDecompressedFileResults As cUtilities.cDecompressBytesResult = cUtilities.DecompressBytes(cCompressedFileResultsFile.m_arrRet)
                                                            If (cDecompressedFileResults.m_arrRet Is Nothing = False) Then
                                                                If (cDecompressedFileResults.m_arrRet.Length <> arrBuffer.Length) Then
                                                                End If
                                                            End If
                                                        Else
                                                            cCompressedFileResultsFile = New cUtilities.cCompressByteArrayResult
                                                            cCompressedFileResultsFile.m_iCompressType = 0
                                                            cCompressedFileResultsFile.m_arrRet = arrBuffer
                                                        End If

                                                        ' Same call and arguments as the .JNL branch of
                                                        ' SendSalesFilesV2, so a journal is handled the same
                                                        ' way whichever folder it was queued in.
                                                        rImportEnumReturnFileRes = objEposDataImportService.ReceivePosLinkJournal(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                                                                DateResult.m_iTerminalNo, DateResult.Day, DateResult.Month, DateResult.Year, szFileName, cCompressedFileResultsFile.m_arrRet, cCompressedFileResultsFile.m_arrRet.Length, False, szEodSerialNumber, iEcrNo, cCompressedFileResultsFile.m_iCompressType)

                                                        If (rImportEnumReturnFileRes Is Nothing = False) Then
                                                            If (rImportEnumReturnFileRes.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.OK) Then
                                                                m_szLastEposDataImport_ServiceException = String.Empty

                                                                bDeleteFile = True
                                                            Else
                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "ReceivePosLinkJournal - Web Service Return Error: " & rImportEnumReturnFileRes.m_szMessage)
                                                                m_szLastEposDataImport_ServiceException = rImportEnumReturnFileRes.m_szMessage

                                                                fResult = False
                                                            End If
                                                        Else
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "ReceivePosLinkJournal - Web Service Ex: " & objEposDataImportService.LastException)
                                                            m_szLastEposDataImport_ServiceException = objEposDataImportService.LastException

                                                            fResult = False
                                                        End If
                                                    Else
                                                        m_szLastEposDataImport_ServiceException = "EPOSDataImportService NULL"

                                                        fResult = False
                                                    End If

                                                ' Extensions other than .JNL are logged and then
                                                ' deleted without being sent.
                                                Case Else
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "Unhandled File: " & szFileToSend & " Skipping")
                                                    bDeleteFile = True

                                            End Select
                                        Else
                                            ' Kept in the folder and seen again on the next call.
                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "Non Sale File: " & szFileToSend & " Skipping")
                                        End If
                                    Else
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "ReadOK = false for File: " & szFileToSend)

                                        fResult = False
                                    End If
                                Else
                                    ' Empty journal files are deleted so they do not block the
                                    ' queue.
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "nCount = 0 for File: " & szFileToSend)

                                    bDeleteFile = True
                                End If

                                If (bDeleteFile = True) Then
                                    Dim szError As String = String.Empty

                                    ' A failed delete fails the pass, so an accepted journal left
                                    ' on disk is uploaded again next time.
                                    If (cUtilities.DeleteFileEx(szFileToSend, szError) = False) Then
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "Failed To Delete File: " & szFileToSend & " Error: " & szError)
                                        fResult = False
                                    End If
                                End If
                            Else
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "fs IS NULL For File: " & szFileToSend)

                                fResult = False
                            End If
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "File is D File Ext: " & szFileToSend & " Skipping")
                        End If

                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "PostSales2ThreadRunning Not Running")

                        fResult = False
                    End If

                    ' Any failure above ends the loop here, so later journals wait for the next
                    ' call.
                    If (fResult = False) Then
                        Exit For
                    End If
                Next

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.JOURNALIMPORT, "Out SendJournalSalesFiles OK = " & fResult)
            End If
        End If

        ' Client disposed once per pass, whether or not any upload took place.
        If (objEposDataImportService Is Nothing = False) Then
            objEposDataImportService.Dispose()
            objEposDataImportService = Nothing
        End If

        Return (fResult)
    End Function

    ''' <summary>
    ''' Exposes the last stored service error. A Nothing field is returned as String.Empty, so
    ''' callers can test Length without a null check.
    ''' </summary>
    Private ReadOnly Property EposDataImportException() As String
        Get
            If (m_szLastEposDataImport_ServiceException Is Nothing = False) Then
                Return (m_szLastEposDataImport_ServiceException)
            Else
                Return (String.Empty)
            End If
        End Get
    End Property
End Class
