' Accepts TCP connections on one configurable port and hands each accepted client to a new
' cILinkSession in socket mode, and feeds the lines of files reported by a text file listener to a
' cILinkSession in text mode. InIt must run first: it copies the ECR record's settings into fields
' that StartServer and every session constructor read. StartServer creates the listener and a
' background accept thread. StopServer clears m_bRunning_29000 and stops the listeners. The flag
' and m_objListener_29000 are shared between the caller's thread and the accept thread.
Imports System.Net.Sockets
Imports System.Net

Public Class ciLinkServer

#Region "variable defines"
    ''' <summary>
    ''' Despite its name, this listener binds to m_iPort, which may be any configured port.
    ''' </summary>
    Private m_objListener_29000 As TcpListener = Nothing
    Private m_objListener_25000 As TcpListener = Nothing
    Private m_objListener_29010 As TcpListener = Nothing
    Private m_objListener_29020 As TcpListener = Nothing
    Private m_objListener_29030 As TcpListener = Nothing
    Private m_objListenThread_29000 As Threading.Thread = Nothing
    Private WithEvents m_objTextFileListener As EposDatabase.cTextFileListener
    ''' <summary>
    ''' The accept loop tests this on each pass and after a failed accept, so StopServer clears it
    ''' before stopping the listener.
    ''' </summary>
    Private m_bRunning_29000 As Boolean
    ''' <summary>
    ''' Taken from the ECR record's BillManagerPortNo, and StartServer replaces any value below 1
    ''' with 29000. m_iPortNo is stored separately and does not affect the listener.
    ''' </summary>
    Private m_iPort As Integer
    Private m_szIP As String
    ''' <summary>
    ''' Holds a DayOfWeek value, where 0 is Sunday. Because it starts at 0, a first pass on a Sunday
    ''' does not trigger the daily memory flush, while a first pass on any other day does.
    ''' </summary>
    Private m_iLastDay As Integer = 0
    Private m_szAppPath As String = String.Empty
    Private m_bServerRunning As Boolean = False
    Private m_bWantStatusEvents As Boolean
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_bEnableOnPacketEvent As Boolean = False
    Private m_bShowClerks As Boolean = False
    Private m_bShowTables As Boolean = False
    Private m_bShowTabs As Boolean = False
    Private m_bOnlyShowTracksWithBillPrinted As Boolean = False
    Private m_iEFTMediaNo As Integer = 0
    Private m_iTimeOutSeconds As Integer = 0
    Private m_iCashMediaNo As Integer = 0
    Private m_bRecieptOn As Boolean = False
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType
    Private m_iSendSalesToTerminal As Integer
    Private m_iPortNo As Integer = 0
    Private m_szLocation As String = String.Empty
    Private m_bOnlyShowBillPrinted As Boolean
    Private m_bInternetOK As Boolean
    Private m_iBillManagerPrinterNo As Integer
    Private m_bBillManagerReceiptOnPED As Boolean
    Private m_bSendLogo As Boolean
    Private m_bReceiptAlwaysOn As Boolean
    Private m_eBillManagerType As EposDatabase.cECRRec.eEFTBillSystem
    Private m_objEngine As cEposEngine = Nothing
    Private m_bBillManagerSendLogo As Boolean
    Private m_iMasterRetrys As Integer

#End Region

    ''' <summary>
    ''' The ECR record's values take precedence over several arguments. Cash media, EFT media,
    ''' receipts-always-on and the printer number are reassigned from objThisECR further down, so
    ''' those arguments end up with no effect on the stored fields.
    ''' </summary>
    Public Sub InIt(ByVal szAppPath As String, _
                    ByVal objEngine As cEposEngine, _
                    ByVal objThisECR As EposDatabase.cECRRec, _
                    ByVal iPortNo As Integer, _
                    ByVal iCashMediaNo As Integer, _
                    ByVal iEFTMediaNo As Integer, _
                    ByVal bReceiptAlwaysOn As Boolean, _
                    ByVal bReceiptOn As Boolean, _
                    ByVal iBillManagerPrinterNo As Integer, _
                    ByVal bWantStatusEvents As Boolean, _
                    ByVal bBillManagerSendLogo As Boolean)

        Me.m_objThisEcr = objThisECR
        Me.m_szAppPath = szAppPath
        Me.m_objEngine = objEngine
        Me.m_bBillManagerSendLogo = bBillManagerSendLogo
        Me.m_bWantStatusEvents = bWantStatusEvents
        Me.m_eBillManagerClerkType = objThisECR.BillManagerClerkType
        Me.m_iSendSalesToTerminal = objThisECR.SendSalesToTerminal
        Me.m_iPortNo = iPortNo
        Me.m_iCashMediaNo = iCashMediaNo
        Me.m_iEFTMediaNo = iEFTMediaNo
        Me.m_bRecieptOn = bReceiptOn
        Me.m_iBillManagerPrinterNo = iBillManagerPrinterNo
        Me.m_bReceiptAlwaysOn = bReceiptAlwaysOn
        Me.m_bShowClerks = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowClerksOnStartOptions)
        Me.m_bShowTables = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowTableOptions)
        Me.m_bShowTabs = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowTabsOnStartOptions)
        ' The location code comes from the global options rather than from the ECR record, and
        ' every session receives it.
        Me.m_szLocation = EposDatabase.cGlobalOptions.GetOption.LocationCode

        Me.m_bOnlyShowBillPrinted = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrOnlyShowBillPrinted)
        Me.m_iMasterRetrys = m_objThisEcr.MasterConnectRetrys
        Me.m_iTimeOutSeconds = m_objThisEcr.BillManagerTimeout
        Me.m_bSendLogo = bBillManagerSendLogo
        Me.m_eBillManagerType = m_objThisEcr.BillManagerEFTSystem
        Me.m_bShowClerks = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowClerksOnStartOptions)
        Me.m_bShowTables = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowTableOptions)
        Me.m_bShowTabs = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrShowTabsOnStartOptions)
        Me.m_bOnlyShowTracksWithBillPrinted = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrOnlyShowBillPrinted)
        Me.m_iCashMediaNo = m_objThisEcr.BillManagerCashMediaNo
        Me.m_iEFTMediaNo = m_objThisEcr.BillManagerEFTMediaNo
        ' Receipts-always-on is taken from the PoLink receipts flag and replaces the
        ' bReceiptAlwaysOn argument stored above.
        Me.m_bReceiptAlwaysOn = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.eEftBillMgrReceiptsForPoLinkOn)
        m_eBillManagerClerkType = m_objThisEcr.BillManagerClerkType
        Me.m_bBillManagerReceiptOnPED = m_objThisEcr.GetFlag3(EposDatabase.cECRRec.eFlags3.eFlg3BillManagerReceiptAtTendering)
        ' The printer falls back to the ECR's receipt printer when no bill manager printer is set.
        ' For example, BillManagerPrinterNo 0 with ReceiptPrinter 2 gives printer 2.
        If objThisECR.BillManagerPrinterNo <> 0 Then
            Me.m_iBillManagerPrinterNo = objThisECR.BillManagerPrinterNo
        Else
            Me.m_iBillManagerPrinterNo = objThisECR.ReceiptPrinter
        End If
        Me.m_bRecieptOn = bReceiptOn
        ' The IP is stored, but StartServer binds to IPAddress.Any, so only the port decides where
        ' connections are accepted.
        Me.m_szIP = objThisECR.BillManagerIP
        Me.m_iPort = objThisECR.BillManagerPortNo

    End Sub

    ''' <summary>
    ''' Does nothing and returns a no-error result if the listener already exists. A listener left
    ''' behind by a failed Start is therefore not retried until StopServer clears it.
    ''' </summary>
    Public Function StartServer() As cStartServerResult
        Dim objResult As cStartServerResult = New cStartServerResult()

        ' For example, a BillManagerPortNo of 0 makes the server listen on 29000.
        If Me.m_iPort < 1 Then Me.m_iPort = 29000 'default to DB port unless read earlier from settings

        If m_objListener_29000 Is Nothing Then
            Try
                ' The TcpListener constructor throws for a port outside 0 to 65535, for example
                ' 70000. That error is returned in the result and the listener stays Nothing.
                m_objListener_29000 = New TcpListener(IPAddress.Any, Me.m_iPort)
            Catch ex As Exception
                m_objListener_29000 = Nothing
                objResult.m_bError = True
                objResult.m_szError = ex.Message
            End Try

            If m_objListener_29000 IsNot Nothing Then
                ' Both buffer sizes are set on the underlying socket before Start is called.
                m_objListener_29000.Server.ReceiveBufferSize = 65530
                m_objListener_29000.Server.SendBufferSize = 65530
                Try
                    m_objListener_29000.Start()
                    m_bServerRunning = True
                Catch ex As Exception
                    ' The result reports an error when Start throws, and carries the
                    ' exception message.
                    objResult.m_bError = True
                    objResult.m_szError = ex.Message
                    m_bServerRunning = False
                End Try
                ' The accept thread is created only when Start succeeded, so DoListen_29000 never
                ' runs against a listener that is not listening.
                If m_bServerRunning = True Then
                    m_bRunning_29000 = True
                    m_objListenThread_29000 = New System.Threading.Thread(AddressOf DoListen_29000)
                    m_objListenThread_29000.Name = "iLink TCP Listen Thread"
                    m_objListenThread_29000.Priority = System.Threading.ThreadPriority.AboveNormal
                    Try
                        m_objListenThread_29000.Start()
                    Catch ex As Exception
                        m_objListenThread_29000 = Nothing
                    End Try
                    ' If the thread failed to start, StopServer releases the listener so a later
                    ' StartServer can retry. The returned result still reports no error in this
                    ' case.
                    If m_objListenThread_29000 Is Nothing Then
                        StopServer()
                    End If
                End If
            End If
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Can be called while the accept thread is blocked. Stopping the listener makes the pending
    ''' AcceptTcpClient throw, and because the running flag is cleared first, the thread exits its
    ''' loop.
    ''' </summary>
    Public Sub StopServer()
        ' A single counter serves every wait loop below. Once about 40 polls of 50 ms (about 2
        ' seconds) have been spent, each later listener sleeps at most once more.
        Dim iCount As Integer = 0

        m_bRunning_29000 = False

        ' The text file listener is stopped and released, so no further GotFile events reach this
        ' instance.
        If m_objTextFileListener IsNot Nothing Then
            m_objTextFileListener.StopListen()
            m_objTextFileListener = Nothing
        End If

        If m_objListener_25000 IsNot Nothing Then
            Try
                m_objListener_25000.Stop()
                While m_objListener_25000.Server.Connected = True
                    Threading.Thread.Sleep(50)
                    iCount += 1
                    If iCount > 40 Then Exit While
                End While
            Catch ex As Exception
            End Try
            m_objListener_25000 = Nothing
        End If

        If m_objListener_29010 IsNot Nothing Then
            Try
                m_objListener_29010.Stop()
                While m_objListener_29010.Server.Connected = True
                    Threading.Thread.Sleep(50)
                    iCount += 1
                    If iCount > 40 Then Exit While
                End While
            Catch ex As Exception
            End Try
            m_objListener_29010 = Nothing
        End If

        If m_objListener_29020 IsNot Nothing Then
            Try
                m_objListener_29020.Stop()
                While m_objListener_29020.Server.Connected = True
                    Threading.Thread.Sleep(50)
                    iCount += 1
                    If iCount > 40 Then Exit While
                End While
            Catch ex As Exception
            End Try
            m_objListener_29020 = Nothing
        End If

        If m_objListener_29030 IsNot Nothing Then
            Try
                m_objListener_29030.Stop()
                While m_objListener_29030.Server.Connected = True
                    Threading.Thread.Sleep(50)
                    iCount += 1
                    If iCount > 40 Then Exit While
                End While
            Catch ex As Exception
            End Try
            m_objListener_29030 = Nothing
        End If

        ' The main listener is stopped last and then set to Nothing, which allows the next
        ' StartServer call to create a fresh one.
        If m_objListener_29000 IsNot Nothing Then
            Try
                m_objListener_29000.Stop()
                While m_objListener_29000.Server.Connected = True
                    Threading.Thread.Sleep(50)
                    iCount += 1
                    If iCount > 40 Then Exit While
                End While
            Catch ex As Exception
            End Try
            m_objListener_29000 = Nothing
        End If


    End Sub

#Region "listen thread"
    ''' <summary>
    ''' Runs on the thread created by StartServer. Each client is handled on this same thread, so
    ''' the next connection is not accepted until StartiLink returns or throws.
    ''' </summary>
    Private Sub DoListen_29000()
        Dim objClient As System.Net.Sockets.TcpClient = Nothing
        Try
            While m_bRunning_29000
                Try
                    ' Blocks until a client connects or the listener is stopped.
                    objClient = m_objListener_29000.AcceptTcpClient()
                Catch ex As Exception
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication AcceptTcpClient EX: " & ex.Message)
                    ' A failure with the flag still set is treated as transient. The loop
                    ' continues with a Nothing client, which is then logged as "Client NULL"
                    ' below.
                    If m_bRunning_29000 = False Then
                        objClient = Nothing
                        Exit While
                    Else
                        objClient = Nothing
                    End If
                End Try
                If objClient IsNot Nothing Then
                    If objClient.Client IsNot Nothing Then
                        ' The remote endpoint is logged to identify the connecting device.
                        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication Started On Port: " & CStr(m_iPort) & " Device: " & objClient.Client.RemoteEndPoint.ToString)
                        Dim objSess As cILinkSession

                        ' Each session gets a snapshot of the current settings, and the business
                        ' date is read from the ECR record at connection time.
                        objSess = New cILinkSession(Me.m_szAppPath, objClient, Me.m_bEnableOnPacketEvent, Me.m_bWantStatusEvents, m_objThisEcr, Me.m_bShowClerks, Me.m_bShowTables, _
                                                    Me.m_bShowTabs, Me.m_iEFTMediaNo, Me.m_bOnlyShowTracksWithBillPrinted, Me.m_bRecieptOn, m_iBillManagerPrinterNo, _
                                                    Me.m_iCashMediaNo, Me.m_bReceiptAlwaysOn, Me.m_objThisEcr.BusinessDate, _
                                                    m_objThisEcr.SendSalesToTerminal, _
                                                    m_iTimeOutSeconds, _
                                                    cILinkSession.eCommsMode.eSocket, _
                                                    Me.m_eBillManagerClerkType, _
                                                    m_szLocation, _
                                                    True, _
                                                    Me.m_objEngine, _
                                                    Me.m_iMasterRetrys)
                        Try
                            ' Exceptions from a session are logged and swallowed so the accept
                            ' loop keeps running for further devices.
                            objSess.StartiLink()
                        Catch ex As Exception
                            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication TcpSession EX: " & ex.Message)
                        End Try
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication Client.Client NULL")
                    End If
                Else
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication Client NULL")
                End If
                ' Memory is flushed at most once per change of weekday, checked only after each
                ' accept attempt. For example, on a first connection on a Wednesday, m_iLastDay
                ' moves from 0 to 3 and a flush runs; later Wednesday connections skip it.
                If m_iLastDay <> Date.Now.DayOfWeek Then
                    m_iLastDay = Date.Now.DayOfWeek
                    EposDatabase.MemoryManagement.FlushAllMemory()
                End If
            End While
        Catch ex As Threading.ThreadAbortException
            ' Only a thread abort is caught here. Any other exception raised outside the inner Try
            ' blocks ends the thread unhandled.
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ePosLink, "Communication ThreadAbort EX: " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Builds a session with no TcpClient in text mode, marks it as a bill lodge from the pay
    ''' manager before any line is processed, and passes each line to it in file order along with
    ''' the file name.
    ''' </summary>
    Private Sub m_objTextFileListener_GotFile(ByVal sender As Object, ByVal e As EposDatabase.cTextFileListener.TextFileEventArgs) Handles m_objTextFileListener.GotFile

        Dim objSession As cILinkSession

        objSession = New cILinkSession(Me.m_szAppPath, Nothing, _
                                       Me.m_bEnableOnPacketEvent, Me.m_bWantStatusEvents, m_objThisEcr, Me.m_bShowClerks, Me.m_bShowTables, _
                                       Me.m_bShowTabs, Me.m_iEFTMediaNo, Me.m_bOnlyShowTracksWithBillPrinted, Me.m_bRecieptOn, Me.m_iBillManagerPrinterNo, _
                                       Me.m_iCashMediaNo, Me.m_bReceiptAlwaysOn, Me.m_objThisEcr.BusinessDate, _
                                       m_objThisEcr.SendSalesToTerminal, _
                                       m_iTimeOutSeconds, _
                                       cILinkSession.eCommsMode.eTEXT, _
                                       m_eBillManagerClerkType, _
                                       m_szLocation, _
                                       True, _
                                       Me.m_objEngine, _
                                       Me.m_iMasterRetrys)
        objSession.FromPayMgrBillLodge = True
        ' A file with no lines array produces no processing, and the session is simply dropped.
        If e.LinesArray IsNot Nothing Then
            For Each szLine In e.LinesArray
                objSession.ProcessTextPacket(CStr(szLine), e.FileName)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returned by StartServer. m_bError is False and m_szError is empty unless creating or
    ''' starting the listener threw, in which case m_szError holds the exception message.
    ''' </summary>
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
