' Drains the LoyaltyDataToSend folder, posting each queued file to a ledger or loyalty web service
' client picked by its upper-cased extension, and deletes a file only after the service accepts
' it. Files go one at a time in name order, and the first read, send or delete failure ends the
' pass, so later files wait behind the one that failed. The pass publishes the queue size in
' gblOptions, keeps the latest service error text in two engine fields, and watches
' m_bPostSales1ThreadRunning so it can stop between files. Both clients are built lazily inside
' the loop and disposed in a Finally block, which also runs when an exception escapes.
Imports System.Data.OleDb
Imports EposDatabase.cDatabaseSQLMetaData
Imports SoapApis
Imports SoapApis.PosLinkLoyaltyWebService
Imports System.Threading

Imports SoapApis.LedgerReference

Imports EposComms
Imports EposDatabase


Imports PosLink.cRegistry
Imports System.Xml.XPath
Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports PosLink.cUtilities
Imports SingleInstancing

Imports BioMetricsV2

Imports System.Reflection.Assembly
Imports System.Security

Imports System.Xml.Serialization

Imports EposComms.cCommsBase
Imports EposComms.cLinkSwipeDefaults
Imports System.Data.SqlClient

Imports System.Security.Cryptography.X509Certificates
Imports WebSocketSharp

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Sends every queued file in LoyaltyDataToSend to the ledger or loyalty web service,
    ''' chosen by file extension. Returns False as soon as a file cannot be read, sent or
    ''' deleted, and stops there. Returns True when every file was handled, when there is
    ''' nothing to send, or when the company code, location code or loyalty URL is not set.
    ''' </summary>
    Private Function SendLoyaltyFilesV2() As Boolean

        ' The folder name is joined to szAppPath by plain string concatenation with no separator
        ' added, so szAppPath is expected to end with one. An app path ending in a backslash gives
        ' that path plus LoyaltyDataToSend as the folder scanned below.
        Dim szPath As String = gblOptions.szAppPath & "LoyaltyDataToSend"
        ' Holds the paths returned by GetFiles for this pass only. Files that arrive after the
        ' listing is taken are not seen until the next call of this function.
        Dim colLoyaltyFiles As ArrayList

        Dim iLoop As Integer

        ' szFileName is the listed path, used to open, re-read and delete the file. szFileOnly is
        ' the name with its extension, and it is the only part sent to the services as the file's
        ' identifier.
        Dim szFileName As String

        Dim szFileOnly As String

        ' Holds the extension with its leading dot, as Path.GetExtension returns it, for example
        ' .trn for a file named A001.trn. It is upper-cased at each comparison, not when it is
        ' stored.
        Dim szExtOnly As String
        ' A binary stream used only between opening and reading one file. The text-based branches
        ' open the same file again with their own StreamReader.
        Dim sr As FileStream = Nothing
        ' Together with arrBufferToSend, these hold what ReadInBuffer reports for the current
        ' file. lDataLen decides whether anything is sent at all, and bDataCompressed decides
        ' whether the pass may go on past this file.
        Dim lDataLen As Long
        Dim bDataCompressed As Boolean


        ' Filled from the file name only after the compressed-flag check passes. Its Day, Month
        ' and Year parts go to the ledger, .BAA and .TRN calls, and its m_bNonSalesFile flag makes
        ' the loop skip the file.
        Dim dtFileDate As cDateFromFileResult


        ' The per-file decision to delete. It is reset before each file's Select and set to True
        ' only by an accepted send, or by a case with nothing to send, such as a missing first
        ' line or a short customer line.
        Dim bProcessed As Boolean
        ' Loyalty client shared by the .BAA, .TRN, .USE, .CUS, .OFF, .ADD, .STG and .STU branches.
        ' It starts as Nothing, so the Finally block can tell whether one was created.
        Dim br As cPosLinkLoyaltyRequests = Nothing
        ' Ledger client shared by .DEP and .LGR files. Like br, it stays Nothing when no file of
        ' its kind reaches the Select in this pass.
        Dim bl As cPosLinkLedgerDepositRequests = Nothing
        ' lVersionNo, lAccountNo and lDRI are shared by the .USE and .ADD branches. Every branch
        ' that reads them first assigns them in a Try whose Catch also assigns a default, so no
        ' value carries over from an earlier file.
        Dim lVersionNo As Long
        Dim lAccountNo As Long
        Dim lDRI As Long
        ' Result of the .BAA and .TRN calls. Only its m_eErrorCode and m_szError are read here.
        Dim dtSimpleResponse As SoapApis.Loyalty.ServiceCallResult
        ' Result of the ledger call. Its m_eErrorCode is compared with 0, and its m_szError is
        ' kept when the call fails.
        Dim dtLedgerReponse As LedgerReference.cServiceCallResult

        ' Starts as Nothing and is passed to ReadInBuffer for each file. The ledger branches send
        ' it unchanged. The .BAA and .TRN branches send either this buffer or a compressed copy of
        ' it.
        Dim arrBufferToSend() As Byte = Nothing

        ' Only the .ADD branch uses this flag. That branch sets it to False before reading field
        ' 8, so one .ADD file's flag cannot leak into the next.
        Dim bIsOnline As Boolean
        ' This starts True, so an empty folder or missing settings count as success. Only an
        ' explicit failure branch sets it to False.
        Dim bSentOK As Boolean = True

        ' Read once, so every file in this pass uses the same compression setting even if the
        ' option changes mid-pass.
        Dim bCompress As Boolean = CompressionEnabled

        ' The Try has a Finally but no Catch. An exception from file access, field conversion or a
        ' service call leaves this function unhandled once the clients are disposed, and the
        ' Return at the end is not reached.
        Try


        ' All three settings must be non-empty, otherwise nothing is read, sent or deleted.
        If cGlobalOptions.GetOption.CompanyCode.Length > 0 AndAlso cGlobalOptions.GetOption.LocationCode.Length > 0 AndAlso cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 0 Then


            ' Files are sent in ascending name order. Any failure ends the pass, so a later
            ' file is never sent before an earlier one that failed.
            colLoyaltyFiles = EposDatabase.cUtilities.GetFiles(szPath, "*.*", clsCompareFileInfo.eSortOrder.eNameAsc)
            ' This count is published before any sending, so it still includes files that end
            ' up skipped or unsent in this pass.
            gblOptions.iLoyaltyFilesToSendCount = colLoyaltyFiles.Count

            ' With the settings present but the folder empty, no log line is written and the
            ' function returns True with the count at 0. With any of the three settings empty, the
            ' count is not written at all and keeps the value from an earlier pass.
            If gblOptions.iLoyaltyFilesToSendCount > 0 Then
                ' The In and Out log entries bracket the loop. The Out entry is written after a
                ' normal end or after an Exit For, but not when an exception leaves the loop.
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSales, "In SendLoyaltyFilesV2 = " & gblOptions.iLoyaltyFilesToSendCount)
                ' Iterates by index over the listing taken above. Continue For moves to the next
                ' index. Exit For ends the pass and leaves the remaining files untouched on disk.
                For iLoop = 0 To colLoyaltyFiles.Count - 1

                    ' Each ArrayList element is an Object and is converted to String on
                    ' assignment. The same string is later used to open, re-read and delete the
                    ' file.
                    szFileName = colLoyaltyFiles(iLoop)
                    ' The thread flag is checked before each file, so clearing it stops the
                    ' pass between files. The current file is left untouched for the next
                    ' pass.
                    If m_bPostSales1ThreadRunning = False Then Exit For


                    ' Only this name part goes to the services. A listed path ending in A001.TRN
                    ' sends A001.TRN, with the folder dropped.
                    szFileOnly = Path.GetFileName(szFileName)
                    Path.GetFileNameWithoutExtension(szFileName)
                    ' GetExtension returns an empty string for a name with no dot. Such a file
                    ' matches no Case and falls to Case Else, where it is deleted unsent once it
                    ' has data and the compressed flag.
                    szExtOnly = Path.GetExtension(szFileName)

                    ' Files with the .{D} extension are never read, sent or deleted by this
                    ' loop. They are still included in iLoyaltyFilesToSendCount.
                    If szExtOnly.ToUpper <> ".{D}" Then
                        ' If the file cannot be opened, the pass stops with False.
                        sr = EposDatabase.cUtilities.OpenFileStream(szFileName)
                        ' ReadInBuffer is called only when the stream opened, and its results
                        ' decide everything that follows. Text-based files also go through this
                        ' binary read before their own branch reopens them as text.
                        If sr IsNot Nothing Then
                            ' The stream is closed straight after reading. This keeps the file
                            ' from being held open during the web call, and lets it be deleted
                            ' afterwards.
                            ReadInBuffer(sr, arrBufferToSend, lDataLen, bDataCompressed)
                            ' The stream is closed before the extension is examined. The text
                            ' branches below therefore open the same file again on their own,
                            ' through OpenFileStreamReader.
                            EposDatabase.cUtilities.CloseFileStream(sr)

                            ' A file that yields no data (lDataLen of 0) is marked processed
                            ' and deleted at the end of the loop without any call being made.
                            If lDataLen > 0 Then

                                ' When ReadInBuffer reports this flag as False, the pass stops
                                ' and returns False. The file is kept, and every later file
                                ' waits for another pass.
                                If bDataCompressed Then
                                    ' The day, month and year from the file name are what
                                    ' every service call in this loop sends as the file's
                                    ' date.
                                    dtFileDate = DateFromFileName(szFileName)
                                    ' Reset for every file, so an earlier file's success can
                                    ' never cause this file to be deleted.
                                    bProcessed = False

                                    ' Non-sales files are skipped and left on disk. Continue
                                    ' For jumps past the delete step, so they are never
                                    ' removed here.
                                    If dtFileDate.m_bNonSalesFile = True Then
                                        ' Continue For also bypasses the thread check at the
                                        ' bottom of the loop. The check at the top of the next
                                        ' iteration still runs before another file is touched.
                                        Continue For
                                    End If

                                    ' Because the extension is upper-cased, .trn and .TRN take the
                                    ' same branch. Unless an exception is thrown, each branch that
                                    ' calls a service ends either with bProcessed True or with
                                    ' bSentOK False and an exit from the loop.
                                    Select Case szExtOnly.ToUpper


                                        Case ".{D}"
                                            bProcessed = False
                                            System.Threading.Thread.Sleep(0)
                                            Continue For
                                        ' Ledger deposit file. The raw bytes from ReadInBuffer go
                                        ' to PosLinkAddTransactionDetails on the ledger client,
                                        ' together with the date parts taken from the file name.
                                        Case ".DEP"

                                            ' Each client is created on first use and then
                                            ' shared by every later file of its kind in this
                                            ' pass: bl for ledger files, br for loyalty files.
                                            ' Both are disposed once after the loop.
                                            If bl Is Nothing Then
                                                ' The web service user name and password are read
                                                ' from the options when the client is built. Every
                                                ' later ledger call in this pass uses those values,
                                                ' even if the options change in the meantime.
                                                bl = New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If bl IsNot Nothing Then
                                                ' .DEP and .LGR files are sent identically, as the
                                                ' raw buffer with its length. No compression is
                                                ' applied to ledger files.
                                                dtLedgerReponse = bl.PosLinkAddTransactionDetails(dtFileDate.Day, dtFileDate.Month, dtFileDate.Year, szFileOnly, arrBufferToSend, arrBufferToSend.Length)
                                                ' An error code of 0 means accepted. Any other code
                                                ' keeps the service's error text for status display
                                                ' and ends the pass with the file kept.
                                                If dtLedgerReponse.m_eErrorCode = 0 Then
                                                    ' Cleared on success, so the stored text only ever
                                                    ' describes the most recent ledger failure.
                                                    m_szLastLedger_ServiceException = String.Empty
                                                    ' Marking the file processed is what lets the delete
                                                    ' step after the Select remove it. The loop then
                                                    ' moves on to the next listed file.
                                                    bProcessed = True
                                                Else
                                                    ' The service's own error text replaces the stored
                                                    ' message. Exit For skips the delete step, so this
                                                    ' file stays first in name order for the next pass.
                                                    m_szLastLedger_ServiceException = dtLedgerReponse.m_szError
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                ' No call was made, so a fixed message is stored in
                                                ' place of a service error. The pass ends with
                                                ' False, the same as for a rejected send.
                                                m_szLastLedger_ServiceException = "LedgerWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If


                                        ' Ledger file handled through the same bl client as .DEP.
                                        ' A pass that mixes .DEP and .LGR files therefore builds
                                        ' only one ledger client.
                                        Case ".LGR"
                                            If bl Is Nothing Then
                                                bl = New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If bl IsNot Nothing Then
                                                ' The length argument is the array's own Length, not
                                                ' the lDataLen value reported by ReadInBuffer.
                                                dtLedgerReponse = bl.PosLinkAddTransactionDetails(dtFileDate.Day, dtFileDate.Month, dtFileDate.Year, szFileOnly, arrBufferToSend, arrBufferToSend.Length)
                                                ' Same acceptance rule as .DEP: an error code of 0
                                                ' clears the stored ledger error and marks the file
                                                ' for deletion.
                                                If dtLedgerReponse.m_eErrorCode = 0 Then
                                                    m_szLastLedger_ServiceException = String.Empty
                                                    bProcessed = True
                                                Else
                                                    m_szLastLedger_ServiceException = dtLedgerReponse.m_szError
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLedger_ServiceException = "LedgerWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If


                                        ' World points file. The buffer is compressed if
                                        ' compression is on, then sent through the loyalty client
                                        ' with the file-name date and the compress type.
                                        Case ".BAA"
                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then

                                                ' Holds the bytes to send and their compress type.
                                                ' It is filled either by CompressByteArray or by
                                                ' hand for the uncompressed case, so the call below
                                                ' has one form for both.
                                                Dim cResult As EposDatabase.cUtilities.cCompressByteArrayResult
                                                ' With compression on, the compressed bytes and
                                                ' their compress type are sent. With it off, type 0
                                                ' and the original buffer are sent, so the service
                                                ' can always tell which form it received.
                                                If bCompress Then
                                                    ' CompressByteArray returns the compressed bytes
                                                    ' together with the compress type value sent next to
                                                    ' them. The length sent is that of the compressed
                                                    ' array, not that of the file's buffer.
                                                    cResult = EposDatabase.cUtilities.CompressByteArray(arrBufferToSend)
                                                    Dim pResult As EposDatabase.cUtilities.cDecompressBytesResult = EposDatabase.cUtilities.DecompressBytes(cResult.m_arrRet)
                                                    If pResult.m_arrRet IsNot Nothing Then
                                                        If pResult.m_arrRet.Length <> arrBufferToSend.Length Then
                                                        End If
                                                    End If
                                                Else
                                                    ' For the uncompressed case m_arrRet is set to
                                                    ' arrBufferToSend itself with compress type 0. The
                                                    ' service call then receives exactly the bytes
                                                    ' ReadInBuffer produced.
                                                    cResult = New EposDatabase.cUtilities.cCompressByteArrayResult()
                                                    cResult.m_iCompressType = 0
                                                    cResult.m_arrRet = arrBufferToSend
                                                End If


                                                ' .BAA and .TRN build the same payload. They differ
                                                ' only in the service method: world points details
                                                ' here, transaction details for .TRN.
                                                dtSimpleResponse = br.PosLinkAddWorldPointsDetails(dtFileDate.Day, dtFileDate.Month, dtFileDate.Year, szFileOnly, cResult.m_arrRet, cResult.m_arrRet.Length, cResult.m_iCompressType)
                                                ' Only eStatusOK counts as accepted. Anything else
                                                ' keeps the error text and stops the pass.
                                                If dtSimpleResponse.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.eStatusOK Then
                                                    ' Clears the stored loyalty error, so once a loyalty
                                                    ' send succeeds, no older loyalty failure text is
                                                    ' left for display.
                                                    m_szLastLoyalty_ServiceException = String.Empty
                                                    bProcessed = True
                                                Else
                                                    ' The service's error text becomes the stored
                                                    ' loyalty error. The file is kept, and nothing after
                                                    ' it in name order is sent in this pass.
                                                    m_szLastLoyalty_ServiceException = dtSimpleResponse.m_szError
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                ' No call was made, so a fixed text is stored in
                                                ' place of a service error, and the pass ends with
                                                ' False.
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If


                                        ' Transaction file. It gets the same compression handling
                                        ' and payload as .BAA but is sent through
                                        ' PosLinkAddTransactionDetails on the loyalty client.
                                        Case ".TRN"
                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                Dim cResult As EposDatabase.cUtilities.cCompressByteArrayResult


                                                ' bCompress was read once before the loop, so every
                                                ' .BAA and .TRN file in one pass is sent in the same
                                                ' form.
                                                If bCompress Then
                                                    cResult = EposDatabase.cUtilities.CompressByteArray(arrBufferToSend)

                                                    Dim pResult As EposDatabase.cUtilities.cDecompressBytesResult = EposDatabase.cUtilities.DecompressBytes(cResult.m_arrRet)
                                                    If pResult.m_arrRet IsNot Nothing Then
                                                        If pResult.m_arrRet.Length <> arrBufferToSend.Length Then
                                                        End If
                                                    End If
                                                Else
                                                    cResult = New EposDatabase.cUtilities.cCompressByteArrayResult()
                                                    cResult.m_iCompressType = 0
                                                    cResult.m_arrRet = arrBufferToSend
                                                End If


                                                ' Day, month and year come from the file name
                                                ' through dtFileDate. The service dates the data by
                                                ' its file, not by when this pass runs.
                                                dtSimpleResponse = br.PosLinkAddTransactionDetails(dtFileDate.Day, dtFileDate.Month, dtFileDate.Year, szFileOnly, cResult.m_arrRet, cResult.m_arrRet.Length, cResult.m_iCompressType)



                                                If dtSimpleResponse.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.eStatusOK Then
                                                    m_szLastLoyalty_ServiceException = String.Empty
                                                    bProcessed = True
                                                Else
                                                    m_szLastLoyalty_ServiceException = dtSimpleResponse.m_szError
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' Use-points file. Before this branch reopens it as text,
                                        ' it had to pass the binary ReadInBuffer checks (data
                                        ' present and the compressed flag set) and the non-sales
                                        ' test.
                                        Case ".USE"
                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            ' The same Nothing guard and fixed NULL message appear
                                            ' in every loyalty branch. Only the branch's own
                                            ' handling between them differs.
                                            If br IsNot Nothing Then
                                                ' Text-based files (.USE, .CUS, .OFF, .ADD, .STG,
                                                ' .STU) are reopened as text. Only the first line is
                                                ' used, and its fields are separated by
                                                ' strArray_Seperator_ASCII_31.
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    ' Only the first line is read. Anything after the
                                                    ' first line break is ignored and is removed with
                                                    ' the file once the call succeeds.
                                                    Dim szThisLine1 As String = asIn.ReadLine

                                                    ' The reader is closed before the service call, so
                                                    ' the file is not held open during the call and can
                                                    ' be deleted afterwards.
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)

                                                    ' A file with no first line is treated as processed
                                                    ' and deleted without a call.
                                                    If szThisLine1 IsNot Nothing Then
                                                        ' Split gives at least one element, so a line with
                                                        ' no separator becomes a one-element array. Fields 0
                                                        ' and 3 are not used by this branch.
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        Dim bCDL As Boolean
                                                        Dim lCDLV As Integer
                                                        Dim lCDLCRC As Integer
                                                        Dim bForceDel As Boolean = False
                                                        Dim sForceDel As String
                                                        ' Fields 7 to 13 are optional, so shorter lines
                                                        ' still send. Missing or unconvertible values
                                                        ' default to: version 0, account 0, bCDL False,
                                                        ' lDRI, lCDLV and lCDLCRC -1, and no forced delete.
                                                        Try
                                                            ' A line with exactly 8 fields (indices 0 to 7)
                                                            ' reads the version from field 7. Fields 8 to 13
                                                            ' then fall back to their defaults, because each
                                                            ' index past the end throws and is caught.
                                                            lVersionNo = CType(arrStamp(7), Long)
                                                        Catch ex As Exception
                                                            lVersionNo = 0
                                                        End Try
                                                        Try
                                                            ' The String field is converted implicitly to Long.
                                                            ' An account that is not numeric, or that is outside
                                                            ' Long's range, throws and is replaced with 0.
                                                            lAccountNo = arrStamp(8)
                                                        Catch ex As Exception
                                                            lAccountNo = 0
                                                        End Try

                                                        Try
                                                            ' The text goes through VB's String-to-Boolean
                                                            ' conversion. True and False in any letter case are
                                                            ' accepted, numeric text counts as True when it is
                                                            ' not zero, and text such as yes throws and leaves
                                                            ' False.
                                                            bCDL = arrStamp(9)
                                                        Catch ex As Exception
                                                            bCDL = False
                                                        End Try

                                                        Try
                                                            ' The fallback DRI is -1, unlike the 0 used when the
                                                            ' version or account cannot be read.
                                                            lDRI = arrStamp(10)
                                                        Catch ex As Exception
                                                            lDRI = -1
                                                        End Try

                                                        Try
                                                            ' lCDLV and lCDLCRC are Integers. A field above
                                                            ' 2147483647 overflows during conversion, is caught,
                                                            ' and gives -1, the same as a missing field.
                                                            lCDLV = arrStamp(11)
                                                        Catch ex As Exception
                                                            lCDLV = -1
                                                        End Try

                                                        Try
                                                            lCDLCRC = arrStamp(12)
                                                        Catch ex As Exception
                                                            lCDLCRC = -1
                                                        End Try

                                                        Try
                                                            sForceDel = arrStamp(13)
                                                        Catch ex As Exception
                                                            sForceDel = String.Empty
                                                        End Try
                                                        ' Only the text "TRUE", in any letter case, turns on
                                                        ' the forced delete. Any other value, or a missing
                                                        ' field, leaves it off.
                                                        If sForceDel.ToUpper = "TRUE" Then
                                                            ' The comparison is on the upper-cased text, so
                                                            ' True, true and TRUE all set the flag, while 1 or
                                                            ' yes do not.
                                                            bForceDel = True
                                                        Else
                                                            bForceDel = False
                                                        End If


                                                        ' Fields 1, 2, 4, 5 and 6 are converted with no Try
                                                        ' around them, so a line missing any of them throws
                                                        ' from this function instead of taking a default. A
                                                        ' Nothing result from the service is a failure,
                                                        ' reported through br.LastException.
                                                        If br.PosLinkUsePoints(lVersionNo, lAccountNo, arrStamp(1), CType(arrStamp(2), Double), CType(arrStamp(4), Integer), CType(arrStamp(5), Integer), CType(arrStamp(6), Integer), bCDL, True, lDRI, lCDLV, lCDLCRC, bForceDel) Is Nothing Then
                                                            m_szLastLoyalty_ServiceException = br.LastException
                                                            bSentOK = False
                                                            Exit For
                                                        Else
                                                            m_szLastLoyalty_ServiceException = String.Empty
                                                            bProcessed = True
                                                        End If
                                                    Else
                                                        ' A file whose data passed ReadInBuffer but which
                                                        ' yields no text line is marked processed, so the
                                                        ' delete step removes it without a call.
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    ' The stored message is Cant Open File followed by
                                                    ' the listed path. The pass ends with False and the
                                                    ' file stays for a later pass.
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If

                                        ' Customer file. The first line's fields are mapped by
                                        ' position onto a new cCustomerInfo, and the customer is
                                        ' sent with a last-visit date and an account number taken
                                        ' from later fields.
                                        Case ".CUS"

                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                ' Same open, read-first-line and close sequence as
                                                ' the other text branches. The reader is released
                                                ' before the customer call.
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    Dim szThisLine1 As String = asIn.ReadLine
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)
                                                    If szThisLine1 IsNot Nothing Then
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        ' Customer lines with fewer than 9 fields are
                                                        ' deleted without being sent.
                                                        If arrStamp.Length >= 9 Then
                                                            ' The date parts and lAccount start at 0, so any
                                                            ' part that is absent or unreadable reaches MakeDate
                                                            ' or AddEditCustomer as 0.
                                                            Dim iCustomerDOB As Integer = 0
                                                            Dim iCustomerDOBMM As Integer = 0
                                                            Dim iCustomerDOBYY As Integer = 0
                                                            Dim iLastVisitDD As Integer = 0
                                                            Dim iLastVisitMM As Integer = 0
                                                            Dim iLastVisitYY As Integer = 0
                                                            Dim iLegacyVisitPart As Integer
                                                            Dim lAccount As Long
                                                            ' A new object is made for each file, so no customer
                                                            ' field can carry over from an earlier .CUS file in
                                                            ' the same pass.
                                                            Dim objCustomerInfo As New cCustomerInfo
                                                            Dim iField As Integer = 0
                                                            ' Fields are matched by position. Each conversion
                                                            ' has its own Try, so a bad value leaves that field
                                                            ' at its default while the remaining fields are
                                                            ' still read. Positions without a Case are ignored.
                                                            For Each szLine In arrStamp
                                                                ' szLine takes its type from the array, so it is a
                                                                ' String. A 9-field line fills the location,
                                                                ' customer number, title, names and four address
                                                                ' lines. Positions 18, 19 and 24, and any past 30,
                                                                ' have no Case.
                                                                Try
                                                                    Select Case iField
                                                                        Case 0
                                                                            objCustomerInfo.m_szLocation = szLine
                                                                        Case 1
                                                                            ' A customer number that is not numeric throws here.
                                                                            ' The empty Catch below swallows it, and
                                                                            ' m_lCustomerNo keeps whatever value the new
                                                                            ' cCustomerInfo holds.
                                                                            objCustomerInfo.m_lCustomerNo = CType(szLine, Long)
                                                                        Case 2
                                                                            objCustomerInfo.m_szTitle = szLine
                                                                        Case 3
                                                                            objCustomerInfo.m_szFirstName = szLine
                                                                        Case 4
                                                                            objCustomerInfo.m_szLastName = szLine
                                                                        Case 5
                                                                            objCustomerInfo.m_szAddress1 = szLine
                                                                        Case 6
                                                                            objCustomerInfo.m_szAddress2 = szLine
                                                                        Case 7
                                                                            objCustomerInfo.m_szAddress3 = szLine
                                                                        Case 8
                                                                            objCustomerInfo.m_szAddress4 = szLine
                                                                        Case 9
                                                                            objCustomerInfo.m_szPostCode = szLine
                                                                        Case 10
                                                                            objCustomerInfo.m_szPhone = szLine
                                                                        Case 11
                                                                            objCustomerInfo.m_szEmail = szLine
                                                                        Case 12
                                                                            objCustomerInfo.m_szFax = szLine
                                                                        Case 13
                                                                            ' Fields 13 to 15 are converted implicitly from
                                                                            ' String to Integer. An empty field throws, so that
                                                                            ' date-of-birth part stays 0.
                                                                            iCustomerDOB = szLine
                                                                        Case 14
                                                                            iCustomerDOBMM = szLine
                                                                        Case 15
                                                                            iCustomerDOBYY = szLine
                                                                        Case 16
                                                                            objCustomerInfo.m_szCompanyName = szLine
                                                                        Case 17
                                                                            objCustomerInfo.m_szMobile = szLine
                                                                        Case 20
                                                                            iLegacyVisitPart = szLine
                                                                        Case 21
                                                                            iLegacyVisitPart = szLine
                                                                        Case 22
                                                                            iLegacyVisitPart = szLine
                                                                        Case 23
                                                                            objCustomerInfo.m_szContactName = szLine
                                                                        Case 25
                                                                            objCustomerInfo.CardNo = szLine
                                                                        Case 26
                                                                            ' The account and the last-visit parts use the
                                                                            ' StringToLong and StringToInt helpers instead of
                                                                            ' CType, so empty or bad text in them is handled
                                                                            ' however those helpers handle it.
                                                                            lAccount = StringToLong(szLine)
                                                                        Case 27
                                                                            iLastVisitDD = StringToInt(szLine)
                                                                        Case 28
                                                                            iLastVisitMM = StringToInt(szLine)
                                                                        Case 29
                                                                            iLastVisitYY = StringToInt(szLine)
                                                                        Case 30
                                                                            objCustomerInfo.BuildingName = szLine
                                                                    End Select
                                                                Catch ex As Exception

                                                                End Try
                                                                ' The counter is advanced outside the Try, so a
                                                                ' failed conversion never shifts the later fields
                                                                ' onto the wrong positions.
                                                                iField += 1
                                                            Next


                                                            ' The date of birth comes from fields 13, 14 and 15,
                                                            ' taken as day, month and year.
                                                            objCustomerInfo.m_dtDOB = EposDatabase.cUtilities.MakeDate(iCustomerDOB, iCustomerDOBMM, iCustomerDOBYY)
                                                            ' Built from fields 27, 28 and 29 as day, month and
                                                            ' year. When a line stops before field 27, all three
                                                            ' parts reach MakeDate as 0.
                                                            Dim dtLastVisit As Date = EposDatabase.cUtilities.MakeDate(iLastVisitDD, iLastVisitMM, iLastVisitYY)

                                                            ' Any last-visit date before the year 2000 is
                                                            ' replaced with today's date before sending.
                                                            If dtLastVisit.Year < 2000 Then dtLastVisit = EposDatabase.cUtilities.MakeDate(Date.Now.Day, Date.Now.Month, Date.Now.Year)


                                                            ' The customer is sent as a new customer, looked up
                                                            ' by site and customer ID. A Nothing result is a
                                                            ' failure.
                                                            If br.AddEditCustomer(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.BySiteAndCustomerID, objCustomerInfo, lAccount, dtLastVisit, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.NewCustomer) Is Nothing Then
                                                                ' AddEditCustomer gave no object to read an error
                                                                ' from, so the stored error text comes from the
                                                                ' client's LastException.
                                                                m_szLastLoyalty_ServiceException = br.LastException
                                                                bSentOK = False
                                                                Exit For
                                                            Else
                                                                m_szLastLoyalty_ServiceException = String.Empty
                                                                bProcessed = True
                                                            End If
                                                        Else
                                                            ' Reached for a line of 1 to 8 fields. The file is
                                                            ' marked processed and so deleted, and the customer
                                                            ' data in it is never sent.
                                                            bProcessed = True
                                                        End If
                                                    Else
                                                        ' A customer file with no text line is deleted in
                                                        ' the same way, without a call.
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' Card-details file. Selected fields of the first line
                                        ' become arguments to PosLinkGetCardDetails, and fields 0,
                                        ' 2 and 3 are passed over without being used.
                                        Case ".OFF"

                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    Dim szThisLine1 As String = asIn.ReadLine
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)
                                                    If szThisLine1 IsNot Nothing Then
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        ' Lines with fewer than 9 fields are deleted unsent.
                                                        ' Empty fields are skipped, so they keep their
                                                        ' defaults: an empty terminal number, 0 for the
                                                        ' numbers and False for the points flag.
                                                        If arrStamp.Length >= 9 Then

                                                            ' Because the line has at least 9 fields, every
                                                            ' field from 1 to 8 exists. These defaults only take
                                                            ' effect when one of fields 1 and 4 to 8 is empty.
                                                            Dim sTerminalNo As String = String.Empty
                                                            Dim sLoop As String = String.Empty
                                                            Dim iCCYYMMDD As Integer
                                                            Dim iCCYYMMDDHHMM As Integer
                                                            Dim iCCYYMMDDHHMMSS As Integer
                                                            Dim dPoints As Boolean
                                                            Dim lCardNo As Long
                                                            ' Every field is visited, including any beyond 8.
                                                            ' Those match no Case and are ignored.
                                                            For iField As Integer = 0 To arrStamp.Length - 1
                                                                sLoop = arrStamp(iField)
                                                                ' Split never yields Nothing entries, so in practice
                                                                ' this test only skips empty fields.
                                                                If sLoop IsNot Nothing AndAlso sLoop.Length > 0 Then
                                                                    Select Case iField
                                                                        Case 1
                                                                            sTerminalNo = sLoop
                                                                        Case 4
                                                                            ' The three time stamps are passed as Integers. What
                                                                            ' happens to text that does not fit one is decided
                                                                            ' by StringToInt.
                                                                            iCCYYMMDD = StringToInt(sLoop)
                                                                        Case 5
                                                                            iCCYYMMDDHHMM = StringToInt(sLoop)
                                                                        Case 6
                                                                            iCCYYMMDDHHMMSS = StringToInt(sLoop)
                                                                        Case 7
                                                                            ' The text goes through VB's Boolean conversion.
                                                                            ' True or False in any letter case and numeric text
                                                                            ' are accepted, and anything else throws and keeps
                                                                            ' False.
                                                                            Try
                                                                                ' A points flag that cannot be read as a Boolean
                                                                                ' stays False.
                                                                                dPoints = CType(sLoop, Boolean)
                                                                            Catch ex As Exception
                                                                            End Try
                                                                        Case 8
                                                                            lCardNo = StringToLong(sLoop)
                                                                    End Select
                                                                End If
                                                            Next
                                                            ' Only a Nothing result counts as failure. Any
                                                            ' returned object is treated as accepted.
                                                            If br.PosLinkGetCardDetails(sTerminalNo, iCCYYMMDD, iCCYYMMDDHHMM, iCCYYMMDDHHMMSS, dPoints, lCardNo, False) Is Nothing Then
                                                                ' The stored text comes from the client's
                                                                ' LastException, as with the other calls that return
                                                                ' Nothing on failure.
                                                                m_szLastLoyalty_ServiceException = br.LastException
                                                                bSentOK = False
                                                                Exit For
                                                            Else
                                                                m_szLastLoyalty_ServiceException = String.Empty
                                                                bProcessed = True
                                                            End If
                                                        Else
                                                            ' Lines with fewer than 9 fields end here. They are
                                                            ' marked processed and deleted without a call.
                                                            bProcessed = True
                                                        End If
                                                    Else
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' Gain-points file. The first line is padded when it is
                                        ' short, field 7 gets a numeric default, and the fields
                                        ' are passed to PosLinkGainPoints.
                                        Case ".ADD"

                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    Dim szThisLine1 As String = asIn.ReadLine
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)
                                                    If szThisLine1 IsNot Nothing Then
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        ' A line shorter than 9 fields is resized to
                                                        ' 10 entries. The added entries
                                                        ' are Nothing.
                                                        If arrStamp.Length < 9 Then
                                                            ' After resizing, the highest index is 9. Field 9
                                                            ' can then be read without an index error, but field
                                                            ' 10 is still past the end and falls back to the
                                                            ' lDRI default below.
                                                            ReDim Preserve arrStamp(9)
                                                        End If
                                                        ' An empty or missing field 7 becomes "0", so the
                                                        ' Long conversion in the gain-points call does not
                                                        ' fail on it.
                                                        If arrStamp(7) IsNot Nothing Then
                                                            ' Assigning the Integer 0 to a String element stores
                                                            ' the text 0, which the later Long conversion of
                                                            ' field 7 accepts.
                                                            If arrStamp(7).Length = 0 Then arrStamp(7) = 0
                                                        Else
                                                            arrStamp(7) = 0
                                                        End If


                                                        ' The online flag (field 8), account number (field
                                                        ' 9) and DRI default to False, 0 and -1 when they
                                                        ' are missing or unreadable.
                                                        bIsOnline = False
                                                        Try
                                                            ' A padded Nothing entry and unreadable text both
                                                            ' end up as False here, whether the conversion
                                                            ' returns False or throws into the Catch.
                                                            bIsOnline = CType(arrStamp(8), Boolean)
                                                        Catch ex As Exception
                                                            bIsOnline = False
                                                        End Try

                                                        Try
                                                            ' Field 9 is converted implicitly to Long. On an
                                                            ' unpadded line of exactly 9 fields (indices 0 to
                                                            ' 8), the index is past the end, the read throws,
                                                            ' and 0 is used.
                                                            lAccountNo = arrStamp(9)
                                                        Catch ex As Exception
                                                            lAccountNo = 0
                                                        End Try

                                                        Try
                                                            ' A 9-field line and a line padded to 10 entries
                                                            ' both have no index 10, so lDRI is -1 for both.
                                                            lDRI = arrStamp(10)
                                                        Catch ex As Exception
                                                            lDRI = -1
                                                        End Try

                                                        ' Fields 1 to 6 are converted here with no Try, so
                                                        ' they must be present and numeric where a number is
                                                        ' expected. A Nothing result is a failure.
                                                        If br.PosLinkGainPoints(arrStamp(1), CType(arrStamp(2), Double), CType(arrStamp(3), Long), CType(arrStamp(4), Integer), CType(arrStamp(5), Integer), CType(arrStamp(6), Integer), CType(arrStamp(7), Long), bIsOnline, lAccountNo, True, lDRI, Nothing) Is Nothing Then
                                                            ' The stored text comes from the client's
                                                            ' LastException, because the gain-points call
                                                            ' returned no object.
                                                            m_szLastLoyalty_ServiceException = br.LastException
                                                            bSentOK = False
                                                            Exit For
                                                        Else
                                                            m_szLastLoyalty_ServiceException = String.Empty
                                                            bProcessed = True
                                                        End If
                                                    Else
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' Stamp-gain file. Up to eight positional fields are read
                                        ' into numbers and a barcode, then sent to
                                        ' PosLinkAddStamps.
                                        Case ".STG"


                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    Dim szThisLine1 As String = asIn.ReadLine
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)
                                                    If szThisLine1 IsNot Nothing Then
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        ' The numeric fields default to 0 and the barcode to
                                                        ' empty. A line with only three VAT fields therefore
                                                        ' sends a card, account, points and stamp count of
                                                        ' 0.
                                                        Dim iVAT1 As Integer
                                                        Dim iVAT2 As Integer
                                                        Dim iVAT3 As Integer
                                                        Dim lCardNo As Long
                                                        Dim lStampAccountNo As Long
                                                        Dim lPoints As Long
                                                        Dim lStamps As Long
                                                        Dim sBarCode As String = String.Empty
                                                        ' Empty fields are skipped, and values that fail to
                                                        ' convert are ignored. Both keep their defaults of
                                                        ' 0, or an empty barcode.
                                                        For iField As Integer = 0 To arrStamp.Length - 1
                                                            ' Holds one field's text. Fields past index 7 match
                                                            ' no Case and are ignored.
                                                            Dim arrItem As String = arrStamp(iField)
                                                            If arrItem IsNot Nothing AndAlso arrItem.Length > 0 Then
                                                                Try
                                                                    Select Case iField
                                                                        Case 0
                                                                            iVAT1 = CType(arrItem, Integer)
                                                                        Case 1
                                                                            iVAT2 = CType(arrItem, Integer)
                                                                        Case 2
                                                                            iVAT3 = CType(arrItem, Integer)
                                                                        Case 3
                                                                            lStampAccountNo = CType(arrItem, Long)
                                                                        Case 4
                                                                            lPoints = CType(arrItem, Long)
                                                                        Case 5
                                                                            lStamps = CType(arrItem, Long)
                                                                        Case 6
                                                                            lCardNo = CType(arrItem, Long)


                                                                        Case 7
                                                                            ' The barcode is the last field read from the file,
                                                                            ' yet it is passed fourth to PosLinkAddStamps, right
                                                                            ' after the three VAT values. The card, account,
                                                                            ' points and stamps follow it.
                                                                            sBarCode = arrItem
                                                                    End Select

                                                                Catch ex As Exception

                                                                End Try
                                                            End If
                                                        Next

                                                        ' The stamp call fails either when no result comes
                                                        ' back or when the result has m_bError set. Both
                                                        ' cases keep the file and stop the pass.
                                                        Dim dtGainStampResponse As SoapApis.Loyalty.AddStampsResult = br.PosLinkAddStamps(iVAT1, iVAT2, iVAT3, sBarCode, lCardNo, lStampAccountNo, lPoints, lStamps)
                                                        ' m_bError is read only after the result is known
                                                        ' not to be Nothing. The order of the two checks is
                                                        ' what keeps the second one from failing on a
                                                        ' missing result.
                                                        If dtGainStampResponse Is Nothing Then
                                                            m_szLastLoyalty_ServiceException = br.LastException
                                                            bSentOK = False
                                                            Exit For
                                                        Else
                                                            If dtGainStampResponse.m_bError Then
                                                                ' The result's own error text is kept, not the
                                                                ' client's LastException, because a result object
                                                                ' did come back.
                                                                m_szLastLoyalty_ServiceException = dtGainStampResponse.m_szError
                                                                bSentOK = False
                                                                Exit For
                                                            Else
                                                                m_szLastLoyalty_ServiceException = String.Empty
                                                                bProcessed = True
                                                            End If
                                                        End If
                                                    Else
                                                        ' A stamp file with no text line is deleted without
                                                        ' a call.
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' Used-stamps file. It reads three VAT values, a card
                                        ' number and a stamp count from the first line and sends
                                        ' them to PosLinkUsedStamps in that order.
                                        Case ".STU"

                                            If br Is Nothing Then
                                                br = New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                            End If

                                            If br IsNot Nothing Then
                                                Dim asIn As StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFileName)
                                                If asIn IsNot Nothing Then
                                                    Dim szThisLine1 As String = asIn.ReadLine
                                                    EposDatabase.cUtilities.CloseStreamReader(asIn)
                                                    If szThisLine1 IsNot Nothing Then
                                                        Dim arrStamp As String() = szThisLine1.Split(strArray_Seperator_ASCII_31)
                                                        Dim iVAT1 As Integer
                                                        Dim iVAT2 As Integer
                                                        Dim iVat3 As Integer
                                                        Dim lCardNo As Long
                                                        Dim lStamps As Long
                                                        ' Fields are read by position: three VAT values,
                                                        ' then the card number, then the stamp count. Empty
                                                        ' fields keep 0.
                                                        For iField As Integer = 0 To arrStamp.Length - 1
                                                            ' Fields past index 4 match no Case and are ignored.
                                                            ' A 3-field line sends a card number and stamp count
                                                            ' of 0.
                                                            Dim arrItem As String = arrStamp(iField)
                                                            If arrItem IsNot Nothing AndAlso arrItem.Length > 0 Then
                                                                Try
                                                                    Select Case iField
                                                                        Case 0
                                                                            iVAT1 = CType(arrItem, Integer)
                                                                        Case 1
                                                                            iVAT2 = CType(arrItem, Integer)
                                                                        Case 2
                                                                            iVat3 = CType(arrItem, Integer)
                                                                        Case 3
                                                                            lCardNo = CType(arrItem, Long)
                                                                        Case 4
                                                                            lStamps = CType(arrItem, Long)

                                                                    End Select
                                                                Catch ex As Exception
                                                                    ' A field that fails to convert is passed to
                                                                    ' DoAssert and keeps its default, and the loop
                                                                    ' carries on with the next field.
                                                                    DoAssert(ex)
                                                                End Try
                                                            End If
                                                        Next

                                                        ' As with gaining stamps, both a missing result and
                                                        ' m_bError count as failure.
                                                        Dim dtUsedStampsResponse As SoapApis.Loyalty.UseStampResult = br.PosLinkUsedStamps(iVAT1, iVAT2, iVat3, lCardNo, lStamps)
                                                        ' As in the stamp-gain branch, the Nothing test
                                                        ' comes before the m_bError test, so the error flag
                                                        ' is read only from a real result.
                                                        If dtUsedStampsResponse Is Nothing Then
                                                            m_szLastLoyalty_ServiceException = br.LastException
                                                            bSentOK = False
                                                            Exit For
                                                        Else
                                                            If dtUsedStampsResponse.m_bError Then
                                                                m_szLastLoyalty_ServiceException = dtUsedStampsResponse.m_szError
                                                                bSentOK = False
                                                                Exit For
                                                            Else
                                                                m_szLastLoyalty_ServiceException = String.Empty
                                                                bProcessed = True
                                                            End If
                                                        End If
                                                    Else
                                                        ' A used-stamps file with no text line is deleted
                                                        ' without a call.
                                                        bProcessed = True
                                                    End If
                                                Else
                                                    m_szLastLoyalty_ServiceException = "Cant Open File " & szFileName
                                                    bSentOK = False
                                                    Exit For
                                                End If
                                            Else
                                                m_szLastLoyalty_ServiceException = "LoyaltyWebService NULL"
                                                bSentOK = False
                                                Exit For
                                            End If
                                        ' An extension not listed above counts as processed.
                                        ' The file is deleted without being sent anywhere.
                                        Case Else
                                            ' This includes extensionless files, whose extension
                                            ' is an empty string.
                                            bProcessed = True
                                    End Select
                                Else
                                    ' This stop happens before any extension is examined. Even a
                                    ' file that would have fallen to Case Else is kept when
                                    ' ReadInBuffer reports the flag as False.
                                    bProcessed = False
                                    bSentOK = False
                                    Exit For
                                End If
                            Else
                                bProcessed = True
                            End If
                        Else
                            ' Reached only when OpenFileStream gave Nothing. Unlike the service
                            ' failures, no error text is set here, so both stored messages still
                            ' describe the most recent service call.
                            bSentOK = False
                            Exit For
                        End If
                        ' A file is deleted only after its send was accepted. If the delete
                        ' fails, the pass stops with False and the file stays in the folder,
                        ' so it would be sent again on a later pass.
                        If bProcessed Then

                            ' A False result from DeleteFile is the only delete-failure signal
                            ' this code reads. After a successful delete the loop goes on to the
                            ' next file.
                            If EposDatabase.cUtilities.DeleteFile(szFileName) = False Then
                                bSentOK = False
                                Exit For
                            End If
                        End If
                    End If
                    ' The thread flag is checked again after each file, so stopping does not
                    ' wait for the next file to be listed.
                    If Not m_bPostSales1ThreadRunning Then Exit For
                Next
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.PostSales, "Out SendLoyaltyFilesV2")
            End If


        End If
        Finally
        ' The clients are disposed after the loop whether it ended normally, through Exit For
        ' or through an exception, so each pass starts with fresh clients.
        If br IsNot Nothing Then
            br.Dispose()
            br = Nothing
        End If

        If bl IsNot Nothing Then
            bl.Dispose()
            bl = Nothing
        End If

        End Try
        ' Only reached when nothing threw. True does not mean the folder is empty: non-sales
        ' files, .{D} files and files left when the thread flag was cleared all remain, and the
        ' result is still True.
        Return bSentOK


    End Function

End Class
