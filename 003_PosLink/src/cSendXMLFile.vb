' Queues XML documents as files on disk and sends them from a background thread, either posting
' them to the configured web address or, when that address begins with c:\, moving them into that
' folder. Init stores the settings, clamps the timeout, creates the main, Failed and Notifications
' folders and starts one send thread. The two Send overloads write files that the thread's
' DoSendFiles loop picks up through DoSendLoop. The caller's thread and the send thread share
' m_bRunning, which Close clears to stop work, and m_bAbortWait, which a write sets to cut the
' idle wait short. A post that fails with a TLS error is retried through a proxy.
Imports System.Threading
Imports EposWebComms

Public Class cSendXMLFile

    ''' <summary>
    ''' Returned by Init; Init never sets its error fields, so it always reports success.
    ''' </summary>
    Public Class InitResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Carries a failure to OnSendError handlers: a fixed title, a message naming the short file
    ''' name, and the file path as GetFiles listed it.
    ''' </summary>
    Public Class SendXMLEventArgs
        Inherits EventArgs
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szTitle As String = String.Empty
        Public m_szFileName As String = String.Empty
    End Class

    ''' <summary>
    ''' Returned by both Send overloads; m_bError is set only when the file could not be created or
    ''' written.
    ''' </summary>
    Public Class SendResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    Private m_szVersionString As String = String.Empty
    ''' <summary>
    ''' Target of every post. Empty makes Init stop the sender, and a value starting with c:\ in any
    ''' case is treated as a folder to move files into.
    ''' </summary>
    Private m_szURL As String = String.Empty
    ''' <summary>
    ''' Seconds per web request; Init clamps it to the range 5 through 30.
    ''' </summary>
    Private m_iTimeout As Integer = 30
    Private m_szHTTPHeader As String = String.Empty
    Private m_szHTTPValue As String = String.Empty
    Private m_bShowErrors As Boolean = False
    Private m_szCompanyCode As String = ""
    Private m_szLocation As String = ""

    ''' <summary>
    ''' Set true after a proxy retry succeeds and not reset anywhere in this class.
    ''' </summary>
    Private m_bProxyFallBackOn As Boolean
    ''' <summary>
    ''' Acts only on a result flagged as a TLS error. It repeats the same method, URL, headers,
    ''' body, content type and accept value through cEPOSFileImportRequests, using the global
    ''' web-service credentials and proxy details. Because objRes is ByRef, the caller's result is
    ''' replaced by the proxy result, so the caller's later error check judges the retry and not the
    ''' first attempt. Any other failure is passed back untouched.
    ''' </summary>
    Private Sub FallBackToProxy(ByRef objRes As cWebRequest.cWebRequestResult)
        If objRes IsNot Nothing Then
            If objRes.m_bTLSError Then
                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML, "Falling Back To Proxy")
                Dim objSend As New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, m_objThisEcr, m_szAppPath, m_szVersionString, gblOptions.objProxyDetails)
                objRes = objSend.ProxyRequest(objRes.m_szMethodUsed, objRes.m_szURLUsed, objRes.m_objHeaders, objRes.m_szDataToPostUsed, objRes.m_szContentTypeUsed, objRes.m_szAccecptUsed)
                objSend.Dispose()
                objSend = Nothing
                If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    m_bProxyFallBackOn = True
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML, "Falling Back OK")
                Else
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML, "Falling Back Error " & objRes.m_szError)
                End If
            End If
        End If
    End Sub

    Public Shared m_objSendLock As New Object
    Private m_bRunning As Boolean = False
    Private m_objSendThread As System.Threading.Thread = Nothing

    ''' <summary>
    ''' Folder name under the application path, holding pending files plus the Failed and
    ''' Notifications subfolders; Init replaces it only with a non-empty value.
    ''' </summary>
    Private m_szTransFolder As String = "TransXMLToSend"

    ''' <summary>
    ''' Sends each .XML file in szFolder in turn and returns how many were deleted as sent. A file
    ''' counts as sent when it was posted without error, was moved to the c:\ target, or was empty.
    ''' The first file that fails is moved to szFailMoveToFolder if one is given, and is reported
    ''' through OnSendError if bShowError is set. That failure ends the pass, so later files wait
    ''' for the next pass and keep their order. Once m_bRunning is cleared, the remaining files are
    ''' skipped.
    ''' </summary>
    Private Function DoSendLoop(ByVal szFolder As String, ByVal szFailMoveToFolder As String, ByVal bShowError As Boolean) As Long
        Dim lFilesSent As Long = 0
        ' Files come in the order GetFiles gives for its creation-time sort, and that order
        ' decides which file holds up the rest on failure.
        Dim arrFiles As ArrayList = EposDatabase.cUtilities.GetFiles(szFolder, "*.XML", EposDatabase.clsCompareFileInfo.eSortOrder.DcreationTime)
        If arrFiles IsNot Nothing AndAlso arrFiles.Count > 0 Then
            Dim Wreq As New cWebRequest(m_szAppPath, m_szVersionString)
            Wreq.TimeOutSeconds = m_iTimeout
            Dim objRes As cWebRequest.cWebRequestResult
            ' Headers are built once per pass, so changed header settings take effect on the next
            ' pass; Nothing means no custom header is sent.
            Dim objHeaders As cWebRequest.cHeaderInfo = CreateHeaders()
            Dim bSetToSent As Boolean = False
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML_Debug, "Sending Files: " & szFolder & " Count = " & arrFiles.Count)
            For Each szFile As String In arrFiles
                If m_bRunning Then
                    Dim szFileShort As String = System.IO.Path.GetFileName(szFile)
                    bSetToSent = False
                    Dim sr As System.IO.StreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFile)
                    Dim szPostData As String = String.Empty
                    If sr IsNot Nothing Then
                        szPostData = sr.ReadToEnd()
                    Else
                        ' A file that cannot be opened ends the whole pass without being counted,
                        ' moved or reported.
                        Exit For
                    End If
                    EposDatabase.cUtilities.CloseStreamReader(sr)
                    ' An empty file counts as sent and is deleted, not retried.
                    If szPostData.Length > 0 Then
                        If m_szURL.ToLower.StartsWith("c:\") Then
                            ' Local-folder delivery moves the file in under its own name; a failed
                            ' move is handled like a failed post.
                            If EposDatabase.cUtilities.MoveFileEx(szFile, m_szURL & "\" & szFileShort) Then
                                bSetToSent = True
                            End If
                        Else
                            ' The body is posted as application/xml with an empty accept value. A
                            ' TLS failure is retried through the proxy before the outcome is
                            ' judged.
                            objRes = Wreq.DoPostRequest(m_szURL, objHeaders, szPostData, "application/xml", String.Empty)

                            'Try To proxy
                            FallBackToProxy(objRes)

                            If objRes.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                bSetToSent = True
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML_Debug, "Sending Failed XML File Result ERROR = " & objRes.m_iStatusCode & " Error: " & objRes.m_szError)
                            End If
                        End If
                    Else
                        bSetToSent = True
                    End If
                    If bSetToSent Then
                        lFilesSent += 1
                        EposDatabase.cUtilities.DeleteFile(szFile)
                    Else
                        ' The main-folder pass moves the file into Failed. The Failed and
                        ' Notifications passes give an empty folder name, so the file stays put
                        ' and is tried first again on the next pass.
                        If szFailMoveToFolder.Length > 0 Then
                            EposDatabase.cUtilities.MoveFileEx(szFile, szFailMoveToFolder & "\" & szFileShort)
                        End If
                        If bShowError Then
                            Dim objError As New SendXMLEventArgs
                            objError.m_bError = True
                            objError.m_szTitle = "Transaction XML Error"
                            objError.m_szError = "Failed To Send File " & szFileShort
                            objError.m_szFileName = szFile
                            RaiseEvent OnSendError(Me, objError)
                        End If
                        Exit For
                    End If
                End If
            Next
        End If
        Return lFilesSent
    End Function

    Private m_bAbortWait As Boolean = False

    ''' <summary>
    ''' Each pass retries Failed first, then new transactions, then notifications. An exception is
    ''' logged and the next pass follows; m_bRunning is cleared only by Close.
    ''' </summary>
    Private Sub DoSendFiles()
        While m_bRunning
            Try
                Dim lTotSend As Long = 0

                If m_bRunning = True Then
                    lTotSend += DoSendLoop(m_szAppPath & m_szTransFolder & "\Failed", "", False)
                End If

                If m_bRunning = True Then
                    lTotSend += DoSendLoop(m_szAppPath & m_szTransFolder, m_szAppPath & m_szTransFolder & "\Failed", m_bShowErrors)
                End If

                If m_bRunning = True Then
                    lTotSend += DoSendLoop(m_szAppPath & m_szTransFolder & "\Notifications", "", False)
                End If

                ' The idle wait happens only when the whole pass sent nothing; any success leads
                ' straight into another pass.
                If lTotSend = 0 Then
                    Dim iLoop As Integer
                    For iLoop = 1 To 10   'Wait 10 seconds or until we get new data
                        ' When m_bRunning is false the loop runs out without sleeping, so the
                        ' thread exits promptly.
                        If m_bRunning Then
                            If m_bAbortWait Then    'if we get new data the wait aborts
                                Exit For
                            End If
                            System.Threading.Thread.Sleep(1000)
                        End If
                    Next
                    ' The flag is reset only after a wait. A write that lands while files are
                    ' being sent leaves it set, so the next idle wait ends at once.
                    m_bAbortWait = False
                End If
            Catch ex As Exception
                EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.SendTransXML, "Send Loop Error " & ex.Message)
                ' Pauses a second after an error so that a failure which keeps repeating does not
                ' spin the loop.
                System.Threading.Thread.Sleep(1000)
            End Try
        End While
    End Sub

#Region "Write Files"
    ''' <summary>
    ''' Queues a notification under Notifications, named 1- plus a new GUID, so each call gets a
    ''' fresh name unrelated to any transaction.
    ''' </summary>
    Public Function Send(ByVal arrLines As ArrayList) As SendResult
        Dim szFileName As String = "1-" & Guid.NewGuid().ToString() & ".XML"
        Return WriteFile(m_szAppPath & m_szTransFolder & "\Notifications\" & szFileName, arrLines)
    End Function

    ''' <summary>
    ''' Joins the non-empty lines with no separator and writes them as one file. It writes nothing
    ''' and returns no error when there is no URL, the sender is not running, or arrLines is Nothing
    ''' or empty, so callers cannot tell a skipped write from a written one. After the writer is
    ''' closed, m_bAbortWait is set even if the write failed, which ends the send thread's idle
    ''' wait.
    ''' </summary>
    Private Function WriteFile(ByVal szFileName As String, ByVal arrLines As ArrayList) As SendResult
        Dim SendRes As New SendResult
        If m_szURL.Length > 0 AndAlso m_bRunning Then
            Dim szData As String = String.Empty
            If arrLines IsNot Nothing AndAlso arrLines.Count > 0 Then
                Dim sw As System.IO.StreamWriter = EposDatabase.cUtilities.OpenStreamWriter(szFileName, False, False)
                If sw IsNot Nothing Then
                    For Each szLine As String In arrLines
                        If szLine IsNot Nothing AndAlso szLine.Length > 0 Then
                            szData &= szLine
                        End If
                    Next
                    Try
                        sw.Write(szData)
                    Catch ex As Exception
                        SendRes.m_bError = True
                        SendRes.m_szError = "Failed To Write File: " & szFileName
                    End Try
                    EposDatabase.cUtilities.CloseStreamWriter(sw)
                    m_bAbortWait = True
                Else
                    SendRes.m_bError = True
                    SendRes.m_szError = "Failed To Create File: " & szFileName
                End If
            End If
        End If
        Return SendRes
    End Function

    ''' <summary>
    ''' The transaction file name is 2-, then the business date as year, two-digit month and
    ''' two-digit day, then the transaction number and the POS number. For example, month 3, day 5,
    ''' transaction 1234 at POS 2 gives 2-&lt;year&gt;0305-1234-2.XML. Sending the same transaction
    ''' again produces the same name.
    ''' </summary>
    Public Function Send(ByVal arrLines As ArrayList, ByVal lTransNo As Long, ByVal iTransPOS As Integer, ByVal dtBusDate As Date) As SendResult
        Dim szFileName As String = "2-" & dtBusDate.Year & dtBusDate.Month.ToString.PadLeft(2, "0"c) & dtBusDate.Day.ToString.PadLeft(2, "0"c) & "-" & lTransNo.ToString & "-" & iTransPOS & ".XML"
        Return WriteFile(m_szAppPath & m_szTransFolder & "\" & szFileName, arrLines)
    End Function
#End Region

    ''' <summary>
    ''' Stores the settings and creates the folders before starting the thread. A thread is created
    ''' only if none exists yet, so a second Init updates the settings but starts no second sender.
    ''' m_bRunning is set before Start so that the loop's first check passes. An empty URL stops any
    ''' running sender through Close.
    ''' </summary>
    Public Function Init(ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeOut As Integer, ByVal szHttpHeader As String, ByVal szHttpValue As String, ByVal bShowErrors As Boolean, ByVal szVersionString As String, ByVal szTransFolder As String, ByVal szCompanyCode As String, ByVal szLocationCode As String, ByVal objThisEcr As EposDatabase.cECRRec) As InitResult

        Dim InitRes As New InitResult

        m_szAppPath = szAppPath
        m_szVersionString = szVersionString
        m_szURL = szURL
        m_iTimeout = iTimeOut
        m_szHTTPHeader = szHttpHeader
        m_szHTTPValue = szHttpValue
        m_bShowErrors = bShowErrors
        m_szCompanyCode = szCompanyCode
        m_szLocation = szLocationCode
        m_objThisEcr = objThisEcr

        If szTransFolder.Length > 0 Then
            m_szTransFolder = szTransFolder
        End If

        ' A c:\ target is created as a folder so that moves into it can succeed.
        If m_szURL.ToLower.StartsWith("c:\") Then
            EposDatabase.cUtilities.CreateFolder(m_szURL)
        End If

        If m_iTimeout < 5 Then
            m_iTimeout = 5
        End If

        If m_iTimeout > 30 Then
            m_iTimeout = 30
        End If

        EposDatabase.cUtilities.CreateFolder(szAppPath & m_szTransFolder)
        EposDatabase.cUtilities.CreateFolder(szAppPath & m_szTransFolder & "\Failed")
        EposDatabase.cUtilities.CreateFolder(szAppPath & m_szTransFolder & "\Notifications")

        If m_szURL.Length > 0 Then
            If m_objSendThread Is Nothing Then
                m_objSendThread = New System.Threading.Thread(AddressOf DoSendFiles)
                m_objSendThread.Priority = ThreadPriority.BelowNormal
                m_bRunning = True
                m_objSendThread.Start()
            End If
        Else
            Close()
        End If

        Return InitRes

    End Function

    ''' <summary>
    ''' Deletes every file in the main, Failed and Notifications folders, discarding anything still
    ''' unsent. It does nothing until Init has set the application path.
    ''' </summary>
    Public Sub EndOfDay(ByVal dtBusDate As Date)
        If m_szAppPath.Length > 0 Then
            EposDatabase.cUtilities.DeleteFilesFromFolder(m_szAppPath & m_szTransFolder, "*.*", 0)
            EposDatabase.cUtilities.DeleteFilesFromFolder(m_szAppPath & m_szTransFolder & "\Failed", "*.*", 0)
            EposDatabase.cUtilities.DeleteFilesFromFolder(m_szAppPath & m_szTransFolder & "\Notifications", "*.*", 0)
        End If
    End Sub

    Public ReadOnly Property URL() As String
        Get
            If m_szURL IsNot Nothing Then
                Return Trim(m_szURL)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears m_bRunning first so the loop stops between files, then aborts the thread through
    ''' AbortThread. The thread reference is kept, so a later Init will not create a new thread.
    ''' </summary>
    Public Sub Close()
        m_bRunning = False
        EposDatabase.cUtilities.AbortThread(Me.m_objSendThread)
    End Sub

    ''' <summary>
    ''' Returns Nothing unless both the header name and value are non-empty. An exception from
    ''' AddHeader is swallowed, leaving a header object without that header.
    ''' </summary>
    Private Function CreateHeaders() As cWebRequest.cHeaderInfo
        Dim objRes As cWebRequest.cHeaderInfo = Nothing
        If m_szHTTPHeader IsNot Nothing AndAlso m_szHTTPHeader.Length > 0 AndAlso m_szHTTPValue.Length > 0 Then
            objRes = New cWebRequest.cHeaderInfo
            Try
                objRes.AddHeader(m_szHTTPHeader, m_szHTTPValue)
            Catch ex As Exception

            End Try
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Raised on the send thread, and only for failures in the main transaction folder when error
    ''' display is enabled.
    ''' </summary>
    Public Event OnSendError(ByVal sender As Object, ByVal e As SendXMLEventArgs)
End Class
