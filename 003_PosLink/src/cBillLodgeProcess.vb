' Lodges a transaction's bill with a payment terminal over TCP and posts the returned payments
' onto the transaction. Start builds and connects a cBillLodgeSession, records it in a map keyed
' by transaction GUID, and calls StartThread, which sends the bill record and, except for Verifone
' Pay Manager, starts a DoWork thread that waits for replies and adds media items until settled or
' aborted. Sessions raise OnThreadComplete when finished, and the handler drops their map entry.
' AbortEFT and Close reach live sessions through the map and stop them with CancelBill and the
' AbortThread flag. For Pay Manager, Init also listens on port 29020 and hands each connection to
' a new cILinkSession.
Imports System.Threading
Imports System.Net.Sockets
Imports EposDatabase
Imports EposComms
Public Class cBillLodgeProcess
    ''' <summary>
    ''' Selects which terminal protocol a session speaks; Connect, StartThread, CancelBill and
    ''' DoWork each branch on it, and Connect rejects eNone as unsupported.
    ''' </summary>
    Public Enum eType
        eNone = 0
        eVerifone = 1
        eWorldPay = 2
        eVerifonePayMgr = 3
    End Enum

    ''' <summary>
    ''' Lodge type given to Init; it only decides whether Init opens the port 29020 listener. Start
    ''' takes its own eLodgeType argument for each session.
    ''' </summary>
    Private m_eLodgeType As eType = eType.eNone
    Private m_szAppPath As String = String.Empty
    Private m_szLocation As String = String.Empty
    ''' <summary>
    ''' Stored by Init and passed to each cILinkSession the listener creates; Start uses its own
    ''' bInternetOK argument instead.
    ''' </summary>
    Private m_bInternetOK As Boolean
    ''' <summary>
    ''' Created by Init for the Pay Manager type only when it is Nothing; Close stops it and sets it
    ''' back to Nothing, so a later Init can create it again.
    ''' </summary>
    Private m_objListener_29020 As TcpListener = Nothing
    Private m_objListenThread_29020 As Thread
    ''' <summary>
    ''' Loop flag for DoListen_29020. Close clears it before stopping the listener, so the exception
    ''' AcceptTcpClient throws on stop is read as a shutdown rather than a passing error.
    ''' </summary>
    Private m_bRunning As Boolean = False
    ''' <summary>
    ''' Media numbers, timeout and retry count are kept only to pass on to each cILinkSession built
    ''' by the listener thread.
    ''' </summary>
    Private m_iEFTMediaNo As Integer
    Private m_iCashMediaNo As Integer
    Private m_iTimeOut As Integer
    Private m_iMasterRetrys As Integer
    Private m_objEngine As cEposEngine

    ''' <summary>
    ''' Live bill-lodge sessions keyed by transaction GUID, holding cBillLodgeSession objects. It
    ''' blocks a second lodge of the same transaction on this terminal and lets AbortEFT and Close
    ''' find running sessions. Writers lock SyncRoot because entries are also removed from worker
    ''' threads through OnThreadComplete.
    ''' </summary>
    Private m_objSessionThreadMap As New Hashtable

#Region "iLinkInit"
    ''' <summary>
    ''' Result returned by Init, Start, AbortEFT and StartThread. m_bResult starts False, so any
    ''' path that never sets it reports failure.
    ''' </summary>
    Public Class cStartResult
        Public m_szErrorText As String = String.Empty
        Public m_bResult As Boolean
    End Class


    Private m_bFirstResponseReceived As Boolean = False

    ''' <summary>
    ''' Stores the settings, then, only for eVerifonePayMgr and only when no listener exists yet,
    ''' binds a listener on all addresses at port 29020 and starts a background thread to accept
    ''' connections. m_bResult becomes True only when the listener starts here, so for other lodge
    ''' types, or when a listener already exists, the result carries False with empty error text. If
    ''' the listener cannot be constructed the result is False with no text; if starting it throws,
    ''' the exception message is returned.
    ''' </summary>
    Public Function Init(ByVal szAppPath As String,
                             ByVal eLodgeType As eType,
                             ByVal iCashMediaNo As Integer,
                             ByVal iEFTMediaNo As Integer,
                             ByVal iTimeOut As Integer,
                             ByVal szLocation As String,
                             ByVal bInternetOK As Boolean,
                             ByVal objEngine As cEposEngine,
                             ByVal iMasterRetrys As Integer) As cStartResult
        m_eLodgeType = eLodgeType
        m_szAppPath = szAppPath
        m_szLocation = szLocation
        m_bInternetOK = bInternetOK
        m_iCashMediaNo = iCashMediaNo
        m_iEFTMediaNo = iEFTMediaNo
        m_iTimeOut = iTimeOut
        m_objEngine = objEngine
        m_iMasterRetrys = iMasterRetrys

        Dim objResult As New cStartResult
        objResult.m_szErrorText = String.Empty

        Select Case eLodgeType
            Case eType.eVerifonePayMgr


                If m_objListener_29020 Is Nothing Then
                    Try
                        m_objListener_29020 = New TcpListener(Net.IPAddress.Any, 29020)
                    Catch ex As Exception
                        m_objListener_29020 = Nothing
                    End Try
                    If Not m_objListener_29020 Is Nothing Then
                        Try
                            m_objListener_29020.Start()
                            objResult.m_bResult = True
                        Catch ex As Exception
                            objResult.m_szErrorText = ex.Message
                            objResult.m_bResult = False
                        End Try
                        If objResult.m_bResult Then
                            m_bRunning = True
                            ' m_bRunning is set before the thread starts so the listen loop does
                            ' not leave on its first check of the flag.
                            m_objListenThread_29020 = New Thread(AddressOf DoListen_29020)
                            m_objListenThread_29020.Name = "iLink TCP Listen Thread 29020"
                            m_objListenThread_29020.Priority = ThreadPriority.AboveNormal
                            Try
                                m_objListenThread_29020.Start()
                            Catch ex As Exception
                                m_objListenThread_29020 = Nothing
                            End Try
                        End If
                    End If
                End If

        End Select

        Init = objResult

    End Function

    ''' <summary>
    ''' Runs on the listen thread: blocks in AcceptTcpClient, and for each connection builds a
    ''' cILinkSession from the stored settings and the ECR options, marks it as coming from a Pay
    ''' Manager bill lodge, and starts it. Failed accepts while running are dropped and the loop
    ''' waits again; once Close has cleared m_bRunning, the failed accept ends the loop. Exceptions
    ''' from StartiLink are swallowed so one bad connection does not stop the listener.
    ''' </summary>
    Private Sub DoListen_29020()

        Dim objClient As TcpClient = Nothing
        Dim objSection As cILinkSession
        Try
            While m_bRunning
                Try
                    ' Blocks until a client connects; Stop from Close makes this throw, which is
                    ' how the thread wakes up to exit.
                    objClient = m_objListener_29020.AcceptTcpClient

                Catch listenex As Exception
                    If m_bRunning = False Then
                        objClient = Nothing
                        Exit While
                    End If
                    objClient = Nothing
                End Try

                If objClient IsNot Nothing Then
                    objSection = New cILinkSession(m_szAppPath, objClient, False, False, gblOptions.cThisECR, False, False, False, m_iEFTMediaNo, False, True, -1, m_iCashMediaNo, False, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.SendSalesToTerminal, m_iTimeOut, cILinkSession.eCommsMode.eSocket, gblOptions.cThisECR.BillManagerClerkType, m_szLocation, m_bInternetOK, m_objEngine, m_iMasterRetrys)
                    ' The handler is attached before StartiLink so the one-argument
                    ' OnThreadComplete can detach it when the session ends; these sessions are
                    ' never placed in the session map.
                    AddHandler objSection.OnThreadComplete, AddressOf OnThreadComplete
                    Try
                        objSection.FromPayMgrBillLodge = True
                        objSection.StartiLink()
                    Catch ex As Exception
                    End Try
                End If

            End While
        Catch thabort As ThreadAbortException
            ' A thread abort ends the listener quietly instead of surfacing on the thread.
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Handles completion of cILinkSession objects started by the listener; it only detaches itself
    ''' from the finished session's event, since nothing else is tracked for these sessions.
    ''' </summary>
    Private Sub OnThreadComplete(sender As Object)
        If sender Is Nothing Then Return
        RemoveHandler CType(sender, cILinkSession).OnThreadComplete, AddressOf OnThreadComplete
    End Sub

    ''' <summary>
    ''' Handles completion of bill-lodge sessions: detaches from the session's event and removes its
    ''' entry from the map under the lock. The entry is removed whatever bRemoveMap says, and a key
    ''' that is already gone is ignored, so a repeated completion for the same ID is harmless.
    ''' </summary>
    Private Sub OnThreadComplete(sender As Object, szTransID As String, bRemoveMap As Boolean)
        Dim objSession As cBillLodgeSession = CType(sender, cBillLodgeSession)
        If Not objSession Is Nothing Then
            RemoveHandler objSession.OnThreadComplete, AddressOf OnThreadComplete
        End If
        SyncLock m_objSessionThreadMap.SyncRoot
            If m_objSessionThreadMap.Contains(szTransID) Then
                m_objSessionThreadMap.Remove(szTransID)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Lodges one transaction: refuses a GUID already in the map, falls back to an EFT media type
    ''' when none is given, builds and connects a session, registers it and calls StartThread. On
    ''' success an 'Eft Bill Lodged' journal entry is added to the transaction; on a StartThread
    ''' failure the registration is undone and the error text is journaled; a connect failure is
    ''' returned without any journal entry.
    ''' </summary>
    Public Function Start(ByVal objTrans As cTransaction,
                          ByVal szIP As String,
                          ByVal objMedia As cMediaRec,
                          ByVal objCurentClerk As cClerkRec,
                          ByVal dValue As Double,
                          ByVal objThisEcr As cECRRec,
                          ByVal bPrintBill As Boolean,
                          ByVal eLodgeType As eType,
                          ByVal bPrintReceipt As Boolean,
                          ByVal iReceiptNo As Integer,
                          ByVal dtBusDate As DateTime,
                          ByVal bSendTransactions As Boolean,
                          ByVal iSendSalesToTerminal As Integer,
                          ByVal bSalesByTransaction As Boolean,
                          ByVal szLocation As String,
                          ByVal bInternetOK As Boolean) As cStartResult
        Dim objResult As cStartResult

        ' The session's TransGUID is set from the transaction's TransactionGUID, so this check
        ' matches the key added below; a second Start for the same transaction while its session
        ' is live returns 'Transaction Already Lodged On This Terminal'.
        If Not m_objSessionThreadMap.Contains(objTrans.TransactionGUID) Then
            If objMedia Is Nothing Then
                ' When the caller passes no media, a media of EFT type is looked up; if none
                ' exists either, the lodge fails with 'No EFT Media' before any connection is
                ' made.
                objMedia = New cMedia().FindMediaType(cMediaRec.eNumMediaTypes.eEFT)
            End If

            If objMedia Is Nothing Then
                objResult = New cStartResult
                objResult.m_szErrorText = "No EFT Media"
                objResult.m_bResult = False
            Else
                Dim objSession As New cBillLodgeSession(m_szAppPath,
                                                        objTrans,
                                                        szIP,
                                                        objCurentClerk,
                                                        objMedia,
                                                        objThisEcr.OciusAccountNo,
                                                        objThisEcr.OciusAccountID,
                                                        objThisEcr.ReceiptPrinter,
                                                        objThisEcr,
                                                        eLodgeType,
                                                        dtBusDate,
                                                        bSendTransactions,
                                                        iSendSalesToTerminal,
                                                        bSalesByTransaction,
                                                        szLocation,
                                                        m_objEngine)
                ' Rounded to two decimal places before the session sends it and uses it as the
                ' bill value in DoWork; for example 25.456 becomes 25.46.
                objSession.ValueToPost = Math.Round(dValue, 2)
                ' Refund flag and receipt printer number are set after construction;
                ' ReceiptPrinterNo is the printer handed to ProcessMediaFinal, separate from the
                ' ECR ReceiptPrinter used for the bill print.
                objSession.IsRefund = objTrans.RefundFlags.IsRefund
                objSession.ReceiptPrinterNo = iReceiptNo

                ' Connect must succeed before anything is registered, so a failed connection
                ' leaves neither a map entry nor an event handler behind; Connect closes its own
                ' socket on failure.
                Dim objConnectResult As cBillLodgeSession.cConnectResult = objSession.Connect()
                If objConnectResult.m_bError = False Then
                    ' The handler and map entry are put in place before StartThread, because
                    ' StartThread raises OnThreadComplete synchronously for the Pay Manager type
                    ' and the DoWork thread may finish quickly for the others; registering
                    ' afterwards would leave an entry that is never removed and blocks relodging
                    ' the transaction.
                    AddHandler objSession.OnThreadComplete, AddressOf OnThreadComplete
                    SyncLock m_objSessionThreadMap.SyncRoot
                        m_objSessionThreadMap.Add(objSession.TransGUID, objSession)
                    End SyncLock
                    objResult = objSession.StartThread(bPrintBill, bPrintReceipt, bInternetOK)
                    If objResult.m_bResult Then
                        ' Journaled on the session's transaction, which is the objTrans passed in.
                        objSession.Transaction.AddJournalEntry("Eft Bill Lodged", cTransaction.eManualJournalTypes.eEftBillLodge, objThisEcr, objCurentClerk, 0, 0)
                    Else
                        ' The registration is undone by hand because a failing StartThread raises
                        ' no completion event on any of its paths.
                        RemoveHandler objSession.OnThreadComplete, AddressOf OnThreadComplete
                        SyncLock m_objSessionThreadMap.SyncRoot
                            m_objSessionThreadMap.Remove(objSession.TransGUID)
                        End SyncLock
                        objSession.Transaction.AddJournalEntry("Bill Lodge Err: " & objResult.m_szErrorText, cTransaction.eManualJournalTypes.eEftBillLodge, objThisEcr, objCurentClerk, 0, 0)
                    End If
                Else
                    objResult = New cStartResult
                    objResult.m_szErrorText = objConnectResult.m_szError
                    objResult.m_bResult = False
                End If
            End If
        Else
            objResult = New cStartResult
            objResult.m_szErrorText = "Transaction Already Lodged On This Terminal"
            objResult.m_bResult = False
        End If

        Start = objResult
    End Function

    ''' <summary>
    ''' Shuts down: clears m_bRunning before stopping the listener so the listen thread exits, then,
    ''' under the map lock, tells every registered session to stop. Sessions with no worker thread
    ''' get a CANCELBILL and their socket closed here; sessions with a worker only get AbortThread
    ''' set, which the worker's reply loops poll before it cancels and closes itself. Entries stay
    ''' in the map; workers remove them through OnThreadComplete as they finish.
    ''' </summary>
    Public Sub Close()
        m_bRunning = False
        If m_objListener_29020 IsNot Nothing Then
            Try
                m_objListener_29020.Stop()
            Catch ex As Exception
            End Try
            m_objListener_29020 = Nothing
        End If
        If m_objSessionThreadMap IsNot Nothing Then
            SyncLock m_objSessionThreadMap.SyncRoot
                Dim objSession As cBillLodgeSession
                For Each objEntry As DictionaryEntry In m_objSessionThreadMap
                    objSession = CType(objEntry.Value, cBillLodgeSession)
                    If Not objSession.ThreadRunning Then
                        objSession.CancelBill()
                        objSession.Close()
                    End If
                    objSession.AbortThread = True
                Next
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Cancels the lodge for one transaction GUID. With no session in the map it reports success,
    ''' since there is nothing to cancel. Otherwise CANCELBILL is sent: on success the worker is
    ''' flagged to abort and the socket is closed here; on failure PauseIncomming is cleared so the
    ''' worker resumes reading, and the cancel error is returned.
    ''' </summary>
    Public Function AbortEFT(ByVal szTransID As String) As cStartResult
        Dim objSession As cBillLodgeSession = Nothing
        Dim objCancelResult As cBillLodgeSession.cCancelBillResult
        Dim objResult As New cStartResult

        ' The lookup uses the transaction GUID, the same key Start registered the session under.
        If m_objSessionThreadMap.Contains(szTransID) Then
            objSession = CType(m_objSessionThreadMap(szTransID), cBillLodgeSession)
        End If

        If objSession IsNot Nothing Then
            objCancelResult = objSession.CancelBill()
            If objCancelResult.m_bError = False Then
                objResult.m_bResult = True
                objSession.AbortThread = True
                objSession.Close()
            Else
                objSession.PauseIncomming = False
                objResult.m_szErrorText = objCancelResult.m_szError
                objResult.m_bResult = False
            End If
        Else
            objResult.m_bResult = True
            objResult.m_szErrorText = String.Empty
        End If

        AbortEFT = objResult
    End Function
#End Region

#Region "BillLodge"
    ''' <summary>
    ''' One lodge attempt for one transaction: owns the TCP socket to the terminal, the outgoing B
    ''' record and, for Verifone and WorldPay types, the worker thread that waits for payments. The
    ''' expected order is constructor, property setters, Connect, then StartThread; CancelBill and
    ''' Close may then be called from other threads, coordinated with the worker through the
    ''' PauseIncomming and AbortThread flags.
    ''' </summary>
    Private Class cBillLodgeSession
        Private m_objThread As Thread = Nothing
        Private m_objTransaction As cTransaction
        Private m_eLodgeType As eType
        ''' <summary>
        ''' ECR receipt printer passed to the constructor and used only for the bill print in
        ''' StartThread; distinct from m_iReceiptPrinterNo.
        ''' </summary>
        Private m_iReceiptPrinter As Integer = 0
        Private m_szIP As String
        ''' <summary>
        ''' Socket to the terminal; ConnectSocket fills it, and Close and the Pay Manager path of
        ''' StartThread set it back to Nothing.
        ''' </summary>
        Private m_objiLinkSocket As Socket
        Private m_szAppPath As String
        Private m_objEngine As cEposEngine

        Private m_objMedia As cMediaRec
        Private m_objClerk As cClerkRec
        Private m_szLocation As String
        Private m_szTransID As String = String.Empty
        ''' <summary>
        ''' Media sequence number taken from the transaction once in the constructor; it goes into
        ''' the B record and onto every media item DoWork adds.
        ''' </summary>
        Private m_lMediaSeqNo As Long
        Private m_szOciusAccountNo As String
        Private m_szOciusAccountID As String
        Private m_objThisEcr As cECRRec
        Private m_dtBusDate As DateTime
        Private m_bSendTransactions As Boolean
        Private m_iSendSalesToTerminal As Integer
        Private m_bSalesByTransaction As Boolean
        Private m_dValueToPost As Double = 0
        ''' <summary>
        ''' Single record reused for the whole session: StartThread fills the send fields, and
        ''' DoWork calls Reset before decoding each reply into it.
        ''' </summary>
        Private m_objBRecord As New cOciusBRecord()
        Private m_bPrintBill As Boolean
        Private m_bPrintReceipt As Boolean
        ''' <summary>
        ''' Receipt printer passed to ProcessMediaFinal; stays -1 until Start sets it.
        ''' </summary>
        Private m_iReceiptPrinterNo As Integer = -1

        ''' <summary>
        ''' Raised at the end of DoWork, and by StartThread after a successful Pay Manager send; the
        ''' outer handler removes the map entry for szTransID.
        ''' </summary>
        Public Event OnThreadComplete(sender As Object, ByVal szTransID As String, bRemoveMap As Boolean)

        ''' <summary>
        ''' Ports chosen by Connect: the ILink port serves both Verifone types, the WorldPay port
        ''' the WorldPay type.
        ''' </summary>
        Private Const ILINK_PORT As Integer = 29000
        Private Const WORLDPAY_PORT As Integer = 10000

#Region "Properties"
        Public ReadOnly Property Transaction As cTransaction
            Get
                Transaction = m_objTransaction
            End Get
        End Property

        ''' <summary>
        ''' Set by Start to the rounded amount; StartThread puts it in the B record and DoWork uses
        ''' it as the bill value to cover.
        ''' </summary>
        Public Property ValueToPost As Double
            Get
                ValueToPost = m_dValueToPost
            End Get
            Set(value As Double)
                m_dValueToPost = value
            End Set
        End Property

        Public Property ReceiptPrinterNo As Integer
            Get
                ReceiptPrinterNo = m_iReceiptPrinterNo
            End Get
            Set(value As Integer)
                m_iReceiptPrinterNo = value
            End Set
        End Property

        Private m_bIsRefund As Boolean = False
        Public Property IsRefund As Boolean
            Get
                IsRefund = m_bIsRefund
            End Get
            Set(value As Boolean)
                m_bIsRefund = value
            End Set
        End Property


        Private m_lLastResponseCode As Long = 0
        Public Property LastResponseCode As Long
            Get
                LastResponseCode = m_lLastResponseCode
            End Get
            Set(value As Long)
                m_lLastResponseCode = value
            End Set
        End Property

        ''' <summary>
        ''' True once StartThread has created the worker thread object; it tests only that the field
        ''' is set, not whether the thread is still alive. Close on the outer class uses it to
        ''' decide whether to cancel directly or leave it to the worker.
        ''' </summary>
        Public ReadOnly Property ThreadRunning As Boolean
            Get
                Dim bResult As Boolean
                If m_objThread Is Nothing Then
                    bResult = False
                Else
                    bResult = True
                End If

                ThreadRunning = bResult
            End Get
        End Property

        ''' <summary>
        ''' While True, the NoTimeOut reply loops sleep instead of reading, so CancelBill can read
        ''' the reply to its own CANCELBILL on the same socket.
        ''' </summary>
        Private m_bPauseIncomming As Boolean
        Public Property PauseIncomming As Boolean
            Get
                PauseIncomming = m_bPauseIncomming
            End Get
            Set(ByVal value As Boolean)
                m_bPauseIncomming = value
            End Set
        End Property

        ''' <summary>
        ''' Polled by every reply loop (by GetReplyCRLF only when its timeout is below 1); when set,
        ''' the loop returns with m_bThreadAbort so DoWork can post a cancel and finish.
        ''' </summary>
        Private m_bAbortThread As Boolean = False
        Public Property AbortThread As Boolean
            Get
                AbortThread = m_bAbortThread
            End Get
            Set(ByVal value As Boolean)
                m_bAbortThread = value
            End Set
        End Property

        Public ReadOnly Property TransGUID As String
            Get
                TransGUID = m_szTransID
            End Get
        End Property

#End Region

#Region "ctor"
        ''' <summary>
        ''' Captures everything the session needs to run on its own thread. The clerk is stored as
        ''' the result of Clone rather than as the caller's reference, and the media sequence number
        ''' and transaction GUID are read from the transaction here, once. No connection is made;
        ''' Connect does that.
        ''' </summary>
        Public Sub New(ByVal szAppPath As String,
                          ByVal objTrans As cTransaction,
                          ByVal szIP As String,
                          ByRef objClerk As cClerkRec,
                          ByVal objMedia As cMediaRec,
                          ByVal szOciusAccountNo As String,
                          ByVal szOciusAccountID As String,
                          ByVal iReceiptPrinter As Integer,
                          ByVal objEcrRec As EposDatabase.cECRRec,
                          ByVal eLodgeType As cBillLodgeProcess.eType,
                          ByVal dtBusDate As DateTime,
                          ByVal bSendTransactions As Boolean,
                          ByVal iSendSalesToTerminal As Integer,
                          ByVal bSalesByTransaction As Boolean,
                          ByVal szLocation As String,
                          ByRef objEngine As cEposEngine
                         )
            m_eLodgeType = eLodgeType
            m_objTransaction = objTrans
            m_iReceiptPrinter = iReceiptPrinter
            m_objClerk = objClerk.Clone
            m_szIP = szIP
            m_objMedia = objMedia
            m_objThisEcr = objEcrRec
            m_szLocation = szLocation

            m_dtBusDate = dtBusDate
            m_bSendTransactions = bSendTransactions
            m_iSendSalesToTerminal = iSendSalesToTerminal
            m_bSalesByTransaction = bSalesByTransaction

            ' Called once per session, so every packet handled in DoWork shares this number; it is
            ' generated from this ECR's number.
            m_lMediaSeqNo = m_objTransaction.GenerateLongMediaSeqNo(m_objThisEcr.EcrNo)
            m_szTransID = m_objTransaction.TransactionGUID

            m_szOciusAccountNo = szOciusAccountNo
            m_szOciusAccountID = szOciusAccountID

            m_szAppPath = szAppPath
            m_objEngine = objEngine
        End Sub
#End Region

#Region "TCP"
        ''' <summary>
        ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, growing it with ReDim
        ''' Preserve, or creating it when it is Nothing. Example: arrMain holds 5 bytes and 3 are
        ''' added, so it is resized to upper bound 7 (8 bytes) and the new bytes land at indices 5
        ''' to 7.
        ''' </summary>
        Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Long)
            Dim lCurBytes As Long
            If arrMain IsNot Nothing Then
                lCurBytes = arrMain.Length
                ReDim Preserve arrMain(lCurBytes + lBytesToAdd - 1)
            Else
                lCurBytes = 0
                ' With arrMain Nothing the array is created at exactly lBytesToAdd bytes.
                ReDim arrMain(lBytesToAdd - 1)
            End If

            Array.Copy(arrToAdd, 0, arrMain, lCurBytes, lBytesToAdd)
        End Sub

        ''' <summary>
        ''' Reads one reply with no time limit, appending every chunk to m_arrBytes and decoding the
        ''' whole buffer each time with the default encoding. It stops when the decoded text ends
        ''' with szTerminator, or, when szTerminator is empty, when no more bytes arrive within 100
        ''' ms of a chunk. It also stops, with the matching error code, when the socket is Nothing
        ''' or disconnected, when Receive throws, when nothing is ready after the wait, or when
        ''' m_bAbortThread is set.
        ''' </summary>
        Private Function GetReplyNoTimeOut(ByVal objSock As Socket, ByVal szTerminator As String) As TCP_REPLY_STRUCT
            Dim objResult As New TCP_REPLY_STRUCT
            objResult.Data = String.Empty


            Dim arrChars() As Byte
            Dim bError As Boolean
            Dim lBytesRead As Long
            Dim iSocketBytes As Integer

            ' ReDim with upper bound 60000 gives a 60001-byte receive buffer; longer replies
            ' arrive over several passes and are joined by AddToArray.
            ReDim arrChars(60000)

            bError = False

            ' The outer loop ends only through the Return and Exit While paths inside it.
            While bError = False
                'Wait For Any Data Back
                If objSock Is Nothing Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Return objResult
                End If

                If objSock.Connected = False Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Exit While
                End If


                Try
                    ' Polls every 10 ms for data, leaving early on disconnect or abort; socket
                    ' exceptions here are swallowed and fall through to the Available check below.
                    While objSock.Available < 1
                        If objSock.Connected = False Then
                            objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                            Exit While
                        End If
                        If objSock.Available >= 1 Then
                            Exit While
                        End If

                        Thread.Sleep(10)

                        If bError Then
                            Exit While
                        End If

                        If m_bAbortThread Then
                            objResult.m_bThreadAbort = True
                            Exit While
                        End If
                    End While
                Catch ex As Exception

                End Try

                ' Held here while CancelBill owns the socket, checking the abort flag once a
                ' second.
                While m_bPauseIncomming = True
                    Thread.Sleep(1000)
                    If m_bAbortThread Then
                        objResult.m_bThreadAbort = True
                        Exit While
                    End If
                End While

                If m_bAbortThread Then
                    objResult.m_bThreadAbort = True
                    Exit While
                End If

                iSocketBytes = 0
                lBytesRead = 0
                Try
                    iSocketBytes = objSock.Available
                Catch ex As Exception
                    iSocketBytes = 0
                End Try

                ' Reached after a disconnect, an abort-free empty wait or a failed Available with
                ' nothing buffered; an eSocketClosed set during the wait is kept rather than
                ' overwritten with eTimeOut.
                If iSocketBytes < 1 Then
                    'This will happen if the remote socket has died
                    If objResult.eErrorCode <> eTCPErrorCodes.eSocketClosed Then objResult.eErrorCode = eTCPErrorCodes.eTimeOut
                    Exit While
                End If


                arrChars.Initialize()
                Try
                    ' Receive may return fewer bytes than the buffer holds; only lBytesRead of
                    ' them are appended.
                    lBytesRead = objSock.Receive(arrChars, 0, arrChars.Length, SocketFlags.None)
                Catch ex As Exception
                    lBytesRead = -1
                    objResult.eErrorCode = eTCPErrorCodes.eException
                    Exit While
                End Try

                If lBytesRead > 0 Then
                    AddToArray(arrChars, objResult.m_arrBytes, lBytesRead)
                    ' The whole accumulated buffer is decoded each pass, so the terminator test
                    ' sees text that spans chunk boundaries.
                    Dim szNew As String = System.Text.Encoding.Default.GetString(objResult.m_arrBytes, 0, objResult.m_arrBytes.Length)
                    Dim bTerminatorFound As Boolean = False

                    ' DoWork passes '99=0' plus a line feed for WorldPay, so the read ends only
                    ' when the accumulated text ends with exactly that; a terminator followed by
                    ' more bytes in the same buffer does not end it.
                    If szTerminator.Length > 0 Then
                        If szNew.EndsWith(szTerminator) Then
                            bTerminatorFound = True
                        End If
                    Else
                        ' With no terminator, a 100 ms pause followed by an empty socket is taken
                        ' as the end of the message.
                        Thread.Sleep(100)

                        'No Terminator Specified
                        Try
                            iSocketBytes = objSock.Available
                        Catch ex As Exception
                            iSocketBytes = 0
                        End Try
                        If iSocketBytes < 1 Then
                            bTerminatorFound = True
                        End If
                    End If

                    ' Data always holds the full text received so far, not just the newest chunk.
                    objResult.Data = szNew

                    If bTerminatorFound Then
                        Exit While
                    End If
                End If
            End While

            GetReplyNoTimeOut = objResult
        End Function


        ''' <summary>
        ''' Same wait, pause and abort handling as GetReplyNoTimeOut, but the end of a reply is
        ''' found by line ending or comma count. Once the accumulated text contains a carriage
        ''' return and is longer than 2 characters, all CR and LF characters are stripped and the
        ''' reply ends. Without a CR it still ends when Data has exactly 17 or 21 commas. Example:
        ''' 'A,B' followed by CR LF is 5 characters with a CR, so Data becomes 'A,B' and the read
        ''' stops.
        ''' </summary>
        Private Function GetReplyCRLFNoTimeOut(ByVal objSock As Socket) As TCP_REPLY_STRUCT
            Dim objResult As New TCP_REPLY_STRUCT
            objResult.Data = String.Empty

            Dim arrChars() As Byte
            Dim bError As Boolean
            Dim lBytesRead As Long
            Dim iSocketBytes As Integer


            ReDim arrChars(60000)

            bError = False

            While bError = False
                'Wait For Any Data Back
                If objSock Is Nothing Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Return objResult
                End If

                If objSock.Connected = False Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Exit While
                End If

                Try


                    While objSock.Available < 1
                        If objSock.Connected = False Then
                            objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                            Exit While
                        End If
                        If objSock.Available >= 1 Then
                            Exit While
                        End If

                        Thread.Sleep(10)

                        If bError Then
                            Exit While
                        End If

                        If m_bAbortThread Then
                            objResult.m_bThreadAbort = True
                            Exit While
                        End If

                    End While
                Catch ex As Exception

                End Try

                While m_bPauseIncomming = True
                    Thread.Sleep(1000)
                    If m_bAbortThread Then
                        objResult.m_bThreadAbort = True
                        Exit While
                    End If
                End While

                If m_bAbortThread Then
                    objResult.m_bThreadAbort = True
                    Exit While
                End If

                iSocketBytes = 0
                lBytesRead = 0
                Try
                    iSocketBytes = objSock.Available
                Catch ex As Exception
                    iSocketBytes = 0
                End Try

                If iSocketBytes < 1 Then
                    'This will happen if the remote socket has died
                    If objResult.eErrorCode <> eTCPErrorCodes.eSocketClosed Then objResult.eErrorCode = eTCPErrorCodes.eTimeOut
                    Exit While
                End If


                arrChars.Initialize()
                Try
                    lBytesRead = objSock.Receive(arrChars, 0, arrChars.Length, SocketFlags.None)
                Catch ex As Exception
                    lBytesRead = -1
                    objResult.eErrorCode = eTCPErrorCodes.eException
                    Exit While
                End Try

                If lBytesRead > 0 Then
                    AddToArray(arrChars, objResult.m_arrBytes, lBytesRead)
                    Dim szNew As String = System.Text.Encoding.Default.GetString(objResult.m_arrBytes, 0, objResult.m_arrBytes.Length)

                    Dim bTerminatorFound As Boolean = False

                    ' The length test keeps a bare CR LF, or one character plus CR, from counting
                    ' as a complete reply.
                    If szNew.IndexOf(ControlChars.Cr) <> -1 AndAlso szNew.Length > 2 Then
                        bTerminatorFound = True

                        Dim iPos As Integer
                        ' Every LF and then every CR is removed, including any in the middle of
                        ' the text, so a multi-line reply is joined into one line.
                        While True
                            iPos = szNew.IndexOf(ControlChars.Lf)
                            If iPos <= -1 Then
                                Exit While
                            End If
                            szNew = szNew.Remove(iPos, 1)
                        End While

                        While True
                            iPos = szNew.IndexOf(ControlChars.Cr)
                            If iPos <= -1 Then
                                Exit While
                            End If
                            szNew = szNew.Remove(iPos, 1)
                        End While
                    End If

                    objResult.Data = szNew

                    ' Commas are counted on Data after any stripping; exactly 17 or 21 ends the
                    ' read even without a line ending, while other counts keep waiting unless a CR
                    ' was found.
                    Dim iNumCommas As Integer = 0
                    For Each ch As Char In objResult.Data
                        If ch = "," Then
                            iNumCommas += 1
                        End If
                    Next
                    If iNumCommas = 17 Then
                        bTerminatorFound = True
                    End If
                    'Check for narrative
                    If iNumCommas = 21 Then
                        bTerminatorFound = True
                    End If

                    If bTerminatorFound Then
                        Exit While
                    End If
                End If
            End While

            GetReplyCRLFNoTimeOut = objResult
        End Function

        ''' <summary>
        ''' False when there is no socket or reading Connected throws; Socket.Connected reflects the
        ''' last socket operation, so a peer that has gone may still read True here.
        ''' </summary>
        Private ReadOnly Property IsConnected As Boolean
            Get
                Dim bConnected As Boolean
                bConnected = False

                If m_objiLinkSocket IsNot Nothing Then
                    Try
                        bConnected = m_objiLinkSocket.Connected
                    Catch ex As Exception
                        bConnected = False
                    End Try
                End If


                IsConnected = bConnected
            End Get
        End Property

        ''' <summary>
        ''' Opens m_objiLinkSocket through cTCPTimeoutConnect and judges success afterwards by
        ''' IsConnected, not by any value from its Connect; on failure the socket is released
        ''' through Close. An empty IP falls back to the loopback address.
        ''' </summary>
        Private Function ConnectSocket(ByVal iPort As Integer, ByVal szIP As String) As Boolean
            Dim bConnected As Boolean = False

            If szIP.Length = 0 Then szIP = "127.0.0.1"

            Dim objTCPTimeoutConnect As New EposComms.cTCPTimeoutConnect(m_objiLinkSocket, 5, szIP, iPort)
            objTCPTimeoutConnect.Connect()


            If IsConnected Then
                bConnected = True
            Else
                Close()
            End If

            ConnectSocket = bConnected

        End Function

        ''' <summary>
        ''' Connect's outcome: m_bError with m_szError for configuration or connection failures,
        ''' m_bConnected for whether the socket opened.
        ''' </summary>
        Public Class cConnectResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_bConnected As Boolean
        End Class

        ''' <summary>
        ''' Picks the port from the lodge type and connects. An empty or Nothing IP and an
        ''' unsupported type such as eNone are errors with no connect attempt; a failed connect is
        ''' reported as 'Failed To Connect', a line break, then the IP and port that were tried.
        ''' </summary>
        Public Function Connect() As cConnectResult
            Dim objResult As New cConnectResult()
            objResult.m_szError = String.Empty
            objResult.m_bError = False
            objResult.m_bConnected = False

            ' Nothing is normalised to an empty string so the length test below covers both.
            If m_szIP Is Nothing Then m_szIP = String.Empty
            If m_szIP.Length = 0 Then
                objResult.m_bError = True
                objResult.m_szError = "No IP Address For ILink Configured"
            Else
                Dim iPort As Integer = 0
                Select Case m_eLodgeType
                    Case eType.eVerifone
                        iPort = ILINK_PORT
                        objResult.m_bConnected = ConnectSocket(iPort, m_szIP)
                    Case eType.eWorldPay
                        iPort = WORLDPAY_PORT
                        objResult.m_bConnected = ConnectSocket(iPort, m_szIP)
                    Case eType.eVerifonePayMgr
                        iPort = ILINK_PORT
                        objResult.m_bConnected = ConnectSocket(iPort, m_szIP)
                    Case Else
                        objResult.m_bError = True
                        objResult.m_szError = "Lodge Type Not Supported"
                End Select


                If objResult.m_bError = False Then
                    If objResult.m_bConnected = False Then
                        objResult.m_bError = True
                        objResult.m_szError = "Failed To Connect" & vbCrLf & "On IP: " & m_szIP & " Port: " & iPort
                    End If
                End If
            End If

            ' Any error leaves no socket open, so a failed session holds nothing when Start drops
            ' it.
            If objResult.m_bError Then Close()

            Connect = objResult
        End Function

        ''' <summary>
        ''' Like GetReplyCRLFNoTimeOut but each wait for data is limited to lTimeOut seconds, the
        ''' pause flag is not honoured, and only 17 commas, not 21, count as complete. When a wait
        ''' times out, bError ends the outer loop after this pass and, with no bytes ready, the
        ''' result is eTimeOut. Example: with lTimeOut 10, a reply whose ending never arrives is
        ''' given up about 10 seconds after its last chunk.
        ''' </summary>
        Private Function GetReplyCRLF(ByVal objSock As Socket, ByVal bShowWaitButton As Boolean, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
            Dim objResult As New TCP_REPLY_STRUCT
            objResult.Data = String.Empty
            Dim dtSpecificTimeOut As DateTime
            Dim arrChars() As Byte
            Dim bError As Boolean
            Dim lBytesRead As Long
            Dim iSocketBytes As Integer


            ReDim arrChars(60000)

            bError = False

            While bError = False
                ' The deadline is set afresh on every pass, so the limit applies to each gap
                ' between chunks rather than to the whole reply.
                dtSpecificTimeOut = Now.AddSeconds(lTimeOut)

                'Wait For Any Data Back
                If objSock Is Nothing Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Return objResult
                End If

                If objSock.Connected = False Then
                    objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                    Exit While
                End If

                Try


                    While objSock.Available < 1
                        If Now > dtSpecificTimeOut Then
                            bError = True
                            Exit While
                        End If

                        If objSock.Connected = False Then
                            objResult.eErrorCode = eTCPErrorCodes.eSocketClosed
                            Exit While
                        End If
                        If objSock.Available >= 1 Then
                            Exit While
                        End If

                        Thread.Sleep(1)

                        If bError Then
                            Exit While
                        End If

                        If lTimeOut < 1 AndAlso m_bAbortThread Then
                            objResult.m_bThreadAbort = True
                            Exit While
                        End If

                    End While
                Catch ex As Exception

                End Try


                Try
                    iSocketBytes = objSock.Available
                Catch ex As Exception
                    iSocketBytes = 0
                End Try
                lBytesRead = 0

                If iSocketBytes < 1 Then
                    'This will happen if the remote socket has died
                    If objResult.eErrorCode <> eTCPErrorCodes.eSocketClosed Then objResult.eErrorCode = eTCPErrorCodes.eTimeOut
                    Exit While
                End If


                arrChars.Initialize()
                Try
                    lBytesRead = objSock.Receive(arrChars, 0, arrChars.Length, SocketFlags.None)
                Catch ex As Exception
                    lBytesRead = -1
                    objResult.eErrorCode = eTCPErrorCodes.eException
                    Exit While
                End Try

                If lBytesRead > 0 Then
                    AddToArray(arrChars, objResult.m_arrBytes, lBytesRead)
                    Dim szNew As String = System.Text.Encoding.Default.GetString(objResult.m_arrBytes, 0, objResult.m_arrBytes.Length)

                    Dim bTerminatorFound As Boolean = False

                    If szNew.IndexOf(ControlChars.Cr) <> -1 AndAlso szNew.Length > 2 Then
                        bTerminatorFound = True

                        Dim iPos As Integer
                        While True
                            iPos = szNew.IndexOf(ControlChars.Lf)
                            If iPos <= -1 Then
                                Exit While
                            End If
                            szNew = szNew.Remove(iPos, 1)
                        End While

                        While True
                            iPos = szNew.IndexOf(ControlChars.Cr)
                            If iPos <= -1 Then
                                Exit While
                            End If
                            szNew = szNew.Remove(iPos, 1)
                        End While
                    End If

                    objResult.Data = szNew

                    Dim iNumCommas As Integer = 0
                    For Each ch As Char In objResult.Data
                        If ch = "," Then
                            iNumCommas += 1
                        End If
                    Next
                    If iNumCommas = 17 Then
                        bTerminatorFound = True
                    End If

                    If bTerminatorFound Then
                        Exit While
                    End If
                End If
            End While

            GetReplyCRLF = objResult
        End Function

        ''' <summary>
        ''' CancelBill's result; m_bError with an empty m_szError means there was no socket to send
        ''' the cancel on.
        ''' </summary>
        Public Class cCancelBillResult
            Public m_bError As Boolean
            Public m_szError As String
        End Class

        ''' <summary>
        ''' Shuts down and closes the terminal socket, ignoring errors, and sets the field to
        ''' Nothing so later calls do nothing; Shutdown is tried only while the socket reports
        ''' connected.
        ''' </summary>
        Public Sub Close()
            If Not m_objiLinkSocket Is Nothing Then
                If IsConnected Then
                    Try
                        m_objiLinkSocket.Shutdown(SocketShutdown.Both)
                    Catch ex As Exception
                    End Try
                End If
                Try
                    m_objiLinkSocket.Close()
                Catch ex As Exception
                End Try
                m_objiLinkSocket = Nothing
            End If
        End Sub


        ''' <summary>
        ''' Sends CANCELBILL for both Verifone types and reads the reply with a 10 second limit;
        ''' only a failed send sets an error. PauseIncomming is raised for the duration so a worker
        ''' in a NoTimeOut read does not take the reply. WorldPay and other types send nothing and
        ''' report success, and with no socket the result is an error with empty text.
        ''' </summary>
        Public Function CancelBill() As cCancelBillResult
            Dim objResult As New cCancelBillResult
            Dim objReply As TCP_REPLY_STRUCT

            objResult.m_szError = String.Empty

            PauseIncomming = True

            If Not m_objiLinkSocket Is Nothing Then
                Select Case m_eLodgeType
                    Case eType.eVerifone
                        If SendTCPData("CANCELBILL", m_objiLinkSocket, False, 0, True) Then
                            objReply = GetReplyCRLF(m_objiLinkSocket, False, 10)
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = "Failed To Send CancelBill"
                        End If
                    Case eType.eVerifonePayMgr
                        If SendTCPData("CANCELBILL", m_objiLinkSocket, False, 0, True) Then
                            objReply = GetReplyCRLF(m_objiLinkSocket, False, 10)
                        Else
                            objResult.m_bError = True
                            objResult.m_szError = "Failed To Send CancelBill"
                        End If
                    Case Else
                        'Nothing
                End Select
            Else
                objResult.m_bError = True
                objResult.m_szError = String.Empty
            End If

            PauseIncomming = False

            Return objResult
        End Function

        ''' <summary>
        ''' Converts with the system default code page when bDefaultEncode is True; otherwise each
        ''' character becomes one byte from Asc, so the byte count equals the string length. Every
        ''' send in this class passes True.
        ''' </summary>
        Public Function ConvertStringToByteArray(ByVal stringToConvert As String, ByVal bDefaultEncode As Boolean) As Byte()
            Dim arrBytes() As Byte
            If bDefaultEncode = True Then
                arrBytes = System.Text.Encoding.Default.GetBytes(stringToConvert)
            Else
                Dim lIndex As Long
                Dim ch As Char
                ReDim arrBytes(stringToConvert.Length - 1)
                lIndex = 0

                For Each ch In stringToConvert
                    arrBytes(lIndex) = Asc(ch)
                    lIndex += 1
                Next
            End If


            Return arrBytes
        End Function

        ''' <summary>
        ''' Sends the whole buffer in one Send call and succeeds only when the count sent equals the
        ''' buffer length; a disconnected socket sends nothing and a thrown Send counts as -1, so
        ''' both fail for a non-empty buffer.
        ''' </summary>
        Public Function WriteTCPData(ByRef objSocket As Socket, ByVal arrSendBuff As Array) As Boolean
            Dim iTotalNumBytesSent As Integer = 0

            If objSocket Is Nothing Then
                Return False
            End If

            If arrSendBuff Is Nothing Then
                Return False
            End If


            If objSocket.Connected Then
                Try
                    iTotalNumBytesSent = objSocket.Send(arrSendBuff, 0, arrSendBuff.Length, SocketFlags.None)
                Catch ex As Exception
                    iTotalNumBytesSent = -1
                End Try
            End If

            If iTotalNumBytesSent = arrSendBuff.Length Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Encodes and writes szData; with bWaitFor1Byte it then waits up to iTimeOutSeconds for at
        ''' least one byte and consumes one, failing if none arrives or the socket drops. Every call
        ''' in this class passes False, so only the write result matters here.
        ''' </summary>
        Public Function SendTCPData(ByVal szData As String, ByVal objClient As Socket, ByVal bWaitFor1Byte As Boolean, ByVal iTimeOutSeconds As Integer, ByVal bUseDefaultEncoding As Boolean) As Boolean
            Dim bSendOK As Boolean

            If objClient Is Nothing Then
                Return False
            End If

            Dim arrData As Byte() = ConvertStringToByteArray(szData, bUseDefaultEncoding)
            bSendOK = WriteTCPData(objClient, arrData)


            If bSendOK Then
                If bWaitFor1Byte Then
                    Dim dtTimeOut As DateTime = DateTime.Now.AddSeconds(iTimeOutSeconds)
                    ' The wait ends on data, timeout or disconnect; a disconnect makes the send
                    ' count as failed.
                    While objClient.Available < 1 AndAlso Now < dtTimeOut
                        If objClient.Connected = False Then
                            bSendOK = False
                            Exit While
                        End If
                        If objClient.Available >= 1 Then
                            Exit While
                        End If
                        Thread.Sleep(2)
                    End While

                    Dim iBytesAvailable As Integer
                    Try
                        iBytesAvailable = objClient.Available
                    Catch ex As Exception
                        iBytesAvailable = 0
                    End Try

                    Dim iReadSize As Integer = 0
                    Dim arrTestAck(0) As Byte

                    If iBytesAvailable < 1 Then
                        bSendOK = False
                    Else
                        Try
                            iReadSize = objClient.Receive(arrTestAck, 0, arrTestAck.Length, SocketFlags.None)
                        Catch ex As Exception
                            iReadSize = -1
                        End Try
                    End If

                    If iReadSize > 0 Then
                        Dim szAck As String = System.Text.Encoding.Default.GetString(arrTestAck, 0, arrTestAck.Length)
                    End If

                End If
            End If


            Return bSendOK
        End Function


        ''' <summary>
        ''' Bytes waiting on the terminal socket, 0 when there is no socket or the query throws;
        ''' StartThread uses it to decide whether a reply has arrived.
        ''' </summary>
        Private ReadOnly Property Available As Integer
            Get
                Dim iAvailable As Integer = 0

                If Not m_objiLinkSocket Is Nothing Then
                    Try
                        iAvailable = m_objiLinkSocket.Available
                    Catch ex As Exception
                        iAvailable = 0
                    End Try
                End If

                Available = iAvailable
            End Get
        End Property

#End Region

#Region "Thread"

        ''' <summary>
        ''' Fills the B record with account details, sequence number, value and a merchant reference
        ''' built per lodge type, renders the bill text and sends the type's send string. It then
        ''' waits 500 ms and reads any waiting reply within 10 seconds. Once the send succeeds, Pay
        ''' Manager closes the socket and, on success, raises OnThreadComplete at once with no
        ''' worker; the other types start DoWork on a new thread. An empty send string fails with
        ''' 'No Data'.
        ''' </summary>
        Public Function StartThread(ByVal bPrintBill As Boolean, ByVal bPrintReceipt As Boolean, ByVal bInternetOK As Boolean) As cStartResult
            Dim objResult As New cStartResult

            ' Account number and ID come from the ECR record by way of Start.
            m_objBRecord.AccountNo = m_szOciusAccountNo
            m_objBRecord.AccountID = m_szOciusAccountID
            m_objBRecord.m_eModifierHexbitmap = cOciusBRecord.eModifier.eNoSpecialHandling
            m_bPrintBill = bPrintBill
            m_bPrintReceipt = bPrintReceipt

            Dim objReply As New TCP_REPLY_STRUCT
            Dim BILL_PRNT_Result As cPrinting.cPrintResult
            Dim szBill As String
            Dim szSend As String
            Select Case m_eLodgeType
                Case eType.eVerifone
                    m_objBRecord.Integration = cOciusBRecord.enumIntegration.eVerifone
                    Dim szOFFSET As String = String.Empty

                    ' The reference is the track prefix, a colon, the offset and the sequence
                    ' number in brackets; a table track with offset 12 and sequence 345 gives
                    ' 'Clk:12 (345)'. Track types not listed leave the prefix empty, giving ':12
                    ' (345)'.
                    Select Case m_objTransaction.TrackType
                        Case cTransaction.eTrackType.eTable
                            szOFFSET = "Clk"
                        Case cTransaction.eTrackType.eTab
                            szOFFSET = "Tab"
                        Case cTransaction.eTrackType.eTableAndTab
                            szOFFSET = "Tbl"
                    End Select
                    m_objBRecord.MerchantReferenceNumberInvoice = szOFFSET & ":" & m_objTransaction.Offset & " (" & m_lMediaSeqNo & ")"
                Case eType.eVerifonePayMgr
                    m_objBRecord.Integration = cOciusBRecord.enumIntegration.eVerifonePayManager
                    m_objBRecord.MerchantReferenceNumberInvoice = m_objTransaction.Offset
                Case eType.eWorldPay
                    m_objBRecord.Integration = cOciusBRecord.enumIntegration.eWorldPay
                    ' Table-and-tab tracks use the offset alone; every other track type puts its
                    ' numeric track type in front of the offset padded to four digits, so offset 7
                    ' with a track type value of 2 gives '20007'.
                    Select Case m_objTransaction.TrackType
                        Case cTransaction.eTrackType.eTableAndTab
                            m_objBRecord.MerchantReferenceNumberInvoice = m_objTransaction.Offset
                        Case Else
                            Dim szFormattedTillNo As String = m_objTransaction.Offset
                            szFormattedTillNo = szFormattedTillNo.PadLeft(4, "0"c)
                            m_objBRecord.MerchantReferenceNumberInvoice = CInt(m_objTransaction.TrackType) & szFormattedTillNo
                    End Select
            End Select

            ' Sequence number and value are set for every lodge type, after the type-specific
            ' fields.
            m_objBRecord.SequenceNumber = m_lMediaSeqNo

            m_objBRecord.m_dTransactionValue = Me.ValueToPost


            objResult.m_szErrorText = String.Empty
            objReply = Nothing

            ' The PrintDocument returned here is rendered with CRLF line endings into BillText;
            ' when PrintBill or its document is Nothing, the bill text is left unset and the send
            ' still goes ahead.
            BILL_PRNT_Result = cPrinting.PrintBill(Nothing, m_objTransaction, 1, False, m_objClerk, Not bPrintBill, 0, True, m_iReceiptPrinter, 0, Nothing, True, False, m_objThisEcr, cPrinting.eNumSendType.ePrinter, bInternetOK, Nothing, Nothing, Nothing, True, True)

            szBill = String.Empty
            If BILL_PRNT_Result IsNot Nothing Then
                If BILL_PRNT_Result.PrintDocument IsNot Nothing Then
                    szBill = BILL_PRNT_Result.PrintDocument.PrintText(Nothing, cPrinters.eNumPrinterModels.eNoAutoSetting, True, cPrintDocument.eFormatLineEndMarker.eCRLF)
                    m_objBRecord.BillText = szBill
                End If
            End If

            szSend = String.Empty
            Select Case m_eLodgeType
                Case eType.eVerifone
                    szSend = m_objBRecord.VerifoneSendString
                Case eType.eWorldPay
                    szSend = m_objBRecord.WorldPaySendString
                Case eType.eVerifonePayMgr
                    szSend = m_objBRecord.VerifonePayMgrSendString
            End Select

            If szSend.Length > 0 Then
                ' The full send string is logged before it goes out.
                cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge StartThread Sending: " & szSend)

                If SendTCPData(szSend, m_objiLinkSocket, False, 0, True) Then
                    objResult.m_bResult = True
                Else
                    objResult.m_bResult = False
                    objResult.m_szErrorText = "Failed To Send Data To ILink"
                End If
                If objResult.m_bResult Then
                    If Not m_objiLinkSocket Is Nothing Then
                        ' The fixed 500 ms pause gives the terminal time to answer; a reply is
                        ' read only if bytes are already waiting after it.
                        Thread.Sleep(500)

                        If Me.Available > 0 Then
                            objReply = Me.GetReplyCRLF(m_objiLinkSocket, False, 10)
                            cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge StartThread Got: " & objReply.Data)

                            Select Case m_eLodgeType
                                Case eType.eVerifonePayMgr
                                    ' Pay Manager needs a clean TCP read; the other types fail
                                    ' only on a negative ErrorNumberCode other than -98.
                                    If objReply.eErrorCode <> eTCPErrorCodes.eNoError Then
                                        objResult.m_bResult = False
                                        objResult.m_szErrorText = "Failed To Get Response"
                                    End If
                                Case Else
                                    If objReply.ErrorNumberCode < 0 AndAlso objReply.ErrorNumberCode <> -98 Then
                                        objResult.m_bResult = False
                                        objResult.m_szErrorText = objReply.ErrorText
                                    End If
                            End Select

                        Else
                            ' No reply at all is a failure only for Pay Manager; the other types
                            ' carry on and wait for the terminal in DoWork.
                            Select Case m_eLodgeType
                                Case eType.eVerifonePayMgr
                                    objResult.m_bResult = False
                                    objResult.m_szErrorText = "Failed To Get Response"
                            End Select
                        End If
                    End If

                    ' Pay Manager ends the session here: the socket is closed whatever the reply,
                    ' and on success the completion event removes the map entry before Start even
                    ' returns.
                    Select Case m_eLodgeType
                        Case eType.eVerifonePayMgr
                            If Not (m_objiLinkSocket Is Nothing) Then
                                Try
                                    m_objiLinkSocket.Close()
                                Catch ex As Exception
                                End Try
                                m_objiLinkSocket = Nothing
                            End If
                            If objResult.m_bResult Then
                                RaiseEvent OnThreadComplete(Me, m_szTransID, True)
                            End If
                        Case Else
                            If objResult.m_bResult Then
                                ' A session starts at most one worker; a second StartThread call
                                ' fails with 'Thread Not NULL'.
                                If m_objThread Is Nothing Then
                                    m_objThread = New Thread(AddressOf DoWork)
                                    m_objThread.Name = "ILinkWorker Thread Trans " & m_objBRecord.MerchantReferenceNumberInvoice
                                    m_objThread.Start()
                                Else
                                    objResult.m_bResult = False
                                    objResult.m_szErrorText = "Thread Not NULL"
                                End If
                            End If
                    End Select

                End If
            Else
                objResult.m_bResult = False
                objResult.m_szErrorText = "No Data"
            End If

            StartThread = objResult
        End Function

        ''' <summary>
        ''' Absolute value, so refunds compare by size: -30.00 becomes 30.00.
        ''' </summary>
        Private Function Fabs(ByVal dValue As Double) As Double
            If dValue < 0 Then
                dValue = dValue * -1
            End If
            Fabs = dValue
        End Function

        ''' <summary>
        ''' Worker loop for Verifone and WorldPay sessions. Each pass waits without limit for a
        ''' reply, splits WorldPay replies into packets, and for each packet that decodes as an
        ''' approved transaction adds the card's media and any cashback, charity or gratuity items,
        ''' then runs media finalisation. It stops when the sale is cashed off or the returned total
        ''' covers the bill, on a read error, on abort, or after any single WorldPay reply. It then
        ''' may send CANCELBILL, closes the socket and raises OnThreadComplete.
        ''' </summary>
        Public Sub DoWork()
            Dim objReply As New TCP_REPLY_STRUCT
            Dim objTracking As New cTracking
            Dim dTotalMoneyBackDue As Double = 0
            ' Bill value as rounded by Start; compared by size with the running total of returned
            ' amounts.
            Dim dBillValue As Double = Me.ValueToPost
            Dim iLoopCount As Integer = 0
            Dim bContinueToLoop As Boolean = True
            Dim bPostCancel As Boolean = False
            Dim objGlobalSettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencyInterface)

            While bContinueToLoop
                ' Cleared once per reply; the packets of one WorldPay reply are decoded into the
                ' same record with no reset between them.
                m_objBRecord.Reset()
                Select Case m_eLodgeType
                    Case eType.eVerifone
                        objReply = GetReplyCRLFNoTimeOut(m_objiLinkSocket)
                    Case eType.eWorldPay
                        cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork Waiting For WorldPay Response")
                        ' WorldPay replies are read until the text ends with '99=0' and a line
                        ' feed.
                        objReply = GetReplyNoTimeOut(m_objiLinkSocket, "99=0" & vbLf)
                        cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge Got WordPay Response: " & " " & objReply.Data & " " & "Code: " & objReply.ErrorNumberCode & " " & "ErrTxt: " & objReply.ErrorText & " Abort: " & objReply.m_bThreadAbort)
                    Case eType.eVerifonePayMgr
                        objReply = GetReplyCRLFNoTimeOut(m_objiLinkSocket)
                End Select

                ' m_bThreadAbort means AbortThread was set during the read; Data is not processed
                ' in that case.
                If objReply.m_bThreadAbort = False Then
                    cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork Got: " & objReply.Data)
                    Dim arrLines As New ArrayList
                    Select Case m_eLodgeType
                        Case eType.eVerifone
                            arrLines.Add(objReply.Data)
                        Case eType.eVerifonePayMgr
                            arrLines.Add(objReply.Data)
                        Case eType.eWorldPay
                            Dim arrLinesOld As ArrayList
                            ' A WorldPay reply may hold several packets separated by '--'; empty
                            ' pieces are dropped.
                            arrLinesOld = cUtilities.SplitString(objReply.Data, "--")
                            For Each szLine As String In arrLinesOld
                                If szLine IsNot Nothing Then
                                    If szLine.Length > 0 Then
                                        arrLines.Add(szLine)
                                    End If
                                End If
                            Next
                        Case Else
                            arrLines.Add(objReply.Data)
                    End Select

                    For iIndex As Integer = 0 To arrLines.Count - 1
                        Dim szPkt As String = arrLines(iIndex)
                        cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork ProcessPkt: " & szPkt)
                        ' On a read error nothing is decoded and the loop is set to end, but the
                        ' packet still runs through the checks below against the record as it
                        ' stands.
                        If objReply.eErrorCode = eTCPErrorCodes.eNoError Then
                            Select Case m_eLodgeType
                                Case eType.eVerifone
                                    m_objBRecord.DecodeReply(szPkt)
                                Case eType.eVerifonePayMgr
                                    m_objBRecord.DecodeReply(szPkt)
                                Case eType.eWorldPay
                                    m_objBRecord.DecodeWorldPayReply(m_szAppPath, szPkt)
                            End Select
                        Else
                            bContinueToLoop = False
                        End If
                        If m_objBRecord.TransactionOK Then
                            'Find Media
                            Dim lSwapMedia As Long = 0
                            Dim szGuestName As String = String.Empty
                            cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork TransactionOK: " & m_objBRecord.CardType & " " & m_objBRecord.TotalValueReturned)

                            Dim objCardResult As cEFTCardMappings.CheckSwapMediaResult
                            ' A card type mapped to a swap media number above 0 posts to that
                            ' media, falling back to the session media when the lookup finds
                            ' nothing; the mapping can also supply the guest name stored on the
                            ' media item.
                            objCardResult = New cEFTCardMappings().CheckSwapMedia(m_szAppPath, m_objBRecord.CardType, cLog.eLogType.eILinkDataCollection)
                            lSwapMedia = objCardResult.m_lSwapMedia
                            szGuestName = objCardResult.m_szGuestName

                            Dim objMedia As cMediaRec
                            If lSwapMedia > 0 Then
                                objMedia = New cMedia().FindCache(lSwapMedia)
                                If objMedia Is Nothing Then
                                    objMedia = m_objMedia
                                End If
                            Else
                                objMedia = m_objMedia
                            End If


                            Dim lLastEcrLocUsed As Long = m_objTransaction.GetLastEcrLocationUsed(m_objThisEcr)

                            Dim objItem As EposDatabase.cTransItem
                            ' Cashback, charity and gratuity items are added only when their
                            ' amounts are non-zero, and before the media item itself.
                            If m_objBRecord.CashBackValue <> 0 Then
                                m_objTransaction.AddEFTCashBack(Nothing,
                                                                objGlobalSettings.CurrencySymbol,
                                                                m_objBRecord.CashBackValue,
                                                                m_objClerk,
                                                                gblOptions.cThisECR,
                                                                Nothing, Nothing, Nothing, Nothing,
                                                                cGlobalOptions.GetOption.CashBackMediaNo,
                                                                m_lMediaSeqNo,
                                                                String.Empty,
                                                                objMedia,
                                                                0, 0,
                                                                cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eCashBack),
                                                                0, String.Empty,
                                                                lLastEcrLocUsed,
                                                                cTransItem.eAddSource.eUnknown,
                                                                False,
                                                                objGlobalSettings.BaseCurrency
                                                               )
                            End If

                            If m_objBRecord.CharityDonation <> 0 Then
                                m_objTransaction.AddEFTCharityDonation(Nothing,
                                                                       objGlobalSettings.CurrencySymbolFormatted,
                                                                       m_objBRecord.CharityDonation,
                                                                       m_objClerk,
                                                                       gblOptions.cThisECR,
                                                                       Nothing, Nothing, Nothing, Nothing,
                                                                       0,
                                                                       cTransItem.eAddSource.eUnknown,
                                                                       False, 0)
                            End If

                            If m_objBRecord.GratuityValue <> 0 Then
                                m_objTransaction.AddEFTGratuity(Nothing,
                                                               objGlobalSettings.CurrencySymbol,
                                                               m_objBRecord.GratuityValue,
                                                               m_objClerk,
                                                               gblOptions.cThisECR,
                                                               Nothing, Nothing, Nothing, Nothing,
                                                               cTransItem.eAddSource.eUnknown,
                                                               m_objBRecord.SequenceNumber
                                                   )

                            End If

                            ' The media item carries TotalValueReturned, the session sequence
                            ' number, card token, card number hash and authorisation code from the
                            ' decoded record.
                            objItem = m_objTransaction.AddMedia(Nothing,
                                                                objGlobalSettings.CurrencySymbol,
                                                                objMedia,
                                                                m_objBRecord.TotalValueReturned,
                                                                m_objClerk,
                                                                gblOptions.cThisECR,
                                                                Nothing, Nothing, Nothing,
                                                                -1, String.Empty, 0, Nothing,
                                                                DateTime.MinValue, szGuestName,
                                                                m_lMediaSeqNo,
                                                                m_objBRecord.CardToken,
                                                                String.Empty, String.Empty, 0,
                                                                0,
                                                                0,
                                                                0,
                                                                m_objBRecord.SequenceNumber,
                                                                1,
                                                                False, lLastEcrLocUsed,
                                                                0, cTransItem.eAddSource.eUnknown, String.Empty,
                                                                String.Empty, 0,
                                                                m_objBRecord.CarNoHash, 0, 0,
                                                                cKeyboardWedge.ReaderTypes.eManual, m_objBRecord.m_AuthorisationCode, objGlobalSettings.BaseCurrency,
                                                                FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone,
                                                                String.Empty, String.Empty, String.Empty,
                                                                DateTime.MinValue,
                                                                String.Empty, String.Empty, String.Empty,
                                                                0, String.Empty)
                            ' The transaction's media sequence number is reset after use; the
                            ' session's own m_lMediaSeqNo is unchanged and reused for any later
                            ' packets.
                            If m_lMediaSeqNo > 0 Then
                                m_objTransaction.ResetMediaSeqNo()
                            End If

                            ' Running total across all packets and passes; with a 50.00 bill,
                            ' payments of 20.00 then 30.00 reach 50.00 on the second and end the
                            ' loop.
                            dTotalMoneyBackDue += m_objBRecord.TotalValueReturned
                            ' ProcessMediaFinal gets the item just added, the printer from
                            ' ReceiptPrinterNo and the session's receipt print choice.
                            m_objEngine.ProcessMediaFinal(m_objThisEcr,
                                                               m_szAppPath,
                                                               Nothing,
                                                               m_objTransaction,
                                                               objMedia,
                                                               False, -1,
                                                           objItem,
                                                               True,
                                                               m_objClerk,
                                                               0, m_iReceiptPrinterNo, Nothing,
                                                               False, False,
                                                               New PosLinkKeyEventArgs, Nothing, True, False,
                                                               Nothing, lLastEcrLocUsed, cTransItem.eAddSource.eUnknown, Nothing, Nothing, Nothing, False, False, m_bPrintReceipt, m_objEngine.TabNotifications,
                                                               True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eNoAutoSetting, cPepperRequests.ePrintOption.eNone)

                            If Not m_objTransaction Is Nothing Then
                                ' Pending sales and the track are written only after the last
                                ' packet of a reply, so a multi-packet WorldPay reply saves once.
                                If iIndex = arrLines.Count - 1 Then
                                    cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork Track Still Live Updating")
                                    m_objEngine.WritePendingSales(m_objTransaction,
                                                       m_szAppPath,
                                                       m_objThisEcr,
                                                       m_dtBusDate,
                                                       False,
                                                       m_iSendSalesToTerminal,
                                                       0,
                                                       m_objClerk,
                                                       False, True,
                                                       cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eBroadcastLiveSales)
                                                      )

                                    objTracking.UpdateTrackInfo(Nothing, m_objTransaction, m_objClerk, False, False, gblOptions.cThisECR, True, m_szAppPath, "cBillLodgeSession.DoWork", cLog.eLogType.eILinkDataCollection)
                                Else
                                    cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork Track Still Live but not last pkt")
                                End If
                            Else
                                cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge DoWork Track Complete")
                            End If
                        Else
                            cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge B Record Trans Not OK")
                        End If
                        ' Complete when the transaction is cashed off, or when the absolute total
                        ' returned reaches the absolute bill value; a Nothing transaction counts
                        ' as complete.
                        Dim bTransCompleted As Boolean = True
                        If m_objTransaction IsNot Nothing Then
                            bTransCompleted = m_objTransaction.SaleCashedOff
                            If bTransCompleted = False AndAlso Fabs(dTotalMoneyBackDue) >= Fabs(dBillValue) Then
                                bTransCompleted = True
                            End If
                        End If
                        cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge bTransCompleted " & " " & "= " & bTransCompleted)
                        If bTransCompleted Then  'New added condition if cashoff then stop
                            'Trans Closed
                            If m_objTransaction IsNot Nothing Then
                                ' The EFT lock is cleared both on the transaction object and
                                ' through tracking before the loop is told to stop.
                                m_objTransaction.EFTLockECR = 0
                                objTracking.EditEFTLock(m_szTransID, 0, m_objClerk, m_objThisEcr, Nothing, 0, True, m_szAppPath)
                            End If

                            bContinueToLoop = False
                        End If

                        ' Tracking is disconnected after every packet and once more after the
                        ' loop.
                        objTracking.Disconnect()
                        iLoopCount += 1
                    Next

                    ' WorldPay sessions handle exactly one reply: whatever it held, the EFT lock
                    ' is cleared and a cancel is posted, though CancelBill sends nothing for this
                    ' type.
                    If m_eLodgeType = eType.eWorldPay Then
                        If m_objTransaction IsNot Nothing Then
                            m_objTransaction.EFTLockECR = 0
                            objTracking.EditEFTLock(m_szTransID, 0, m_objClerk, m_objThisEcr, Nothing, 0, True, m_szAppPath)
                        End If
                        bPostCancel = True
                        Exit While
                    End If
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.eILinkDataCollection, "BillLodge ThreadAbort")
                    ' An abort from AbortEFT or Close ends the loop with a cancel posted.
                    bPostCancel = True
                    Exit While
                End If
            End While

            objTracking.Disconnect()
            If bPostCancel = True Then
                ' Sent before Close because CancelBill needs the socket; if it was already closed
                ' elsewhere, CancelBill only reports an error.
                CancelBill()
            End If

            Close()

            ' Raised last, after the socket is closed, so the map entry is removed only once the
            ' session has fully stopped.
            RaiseEvent OnThreadComplete(Me, m_szTransID, True)
        End Sub
#End Region

    End Class

#End Region


End Class
