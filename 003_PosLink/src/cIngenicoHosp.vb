' Connects card terminals over TCP to the till's bills. A shared listener accepts each terminal
' and keeps one cSession per terminal IP, whose events drive the work here. InIt must run before
' Start, because Start uses its port and DoListen reads the till record and the other settings
' each time a terminal connects. When a terminal locks a bill, OnTransactionLock subtotals it and
' writes it back to its track file. When a result arrives, OnTransactionResult reloads the bill,
' adds cash back, donation, gratuity and one media line per payment, then either saves the bill
' back or marks the sale complete. Both handlers hold one shared lock, so track file updates from
' different terminals run one at a time.
Imports System.Windows.Forms
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports EposWebComms
Imports System.Threading
Imports System.Net.Sockets
Imports SoapApis.cSoapEnums

Partial Public Class cIngenicoHosp

    ''' <summary>
    ''' Application path used for logging, for session set-up and to resolve a bill's track file
    ''' path.
    ''' </summary>
    Private m_szAppPath As String
    ''' <summary>
    ''' The till record. DoListen reads its bill manager flags without a null check, so InIt must
    ''' supply it before any terminal connects.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec
    ''' <summary>
    ''' Taken from the till record in InIt and passed to WritePendingSales. It stays 0 when InIt
    ''' gets no till record.
    ''' </summary>
    Private m_iSendSalesToTerminal As Integer
    ''' <summary>
    ''' Preferred cash media. If it is not in the media cache, OnTransactionResult uses the first
    ''' cash-type media found while enumerating the cache.
    ''' </summary>
    Private m_iCashMediaNo As Integer
    ''' <summary>
    ''' Preferred card media, with the same cache fallback as the cash media but for card-type
    ''' media. A result is only processed when some card media is found.
    ''' </summary>
    Private m_iEFTMediaNo As Integer
    ''' <summary>
    ''' Passed with m_bReceiptAlwaysOn and the printer number to cBillManager.GetReceiptStatus. That
    ''' gives the receipt number and on/off state used when each payment is finalised.
    ''' </summary>
    Private m_bReceiptOn As Boolean
    Private m_iBillManagerPrinterNo As Integer
    Private m_bReceiptAlwaysOn As Boolean
    ''' <summary>
    ''' Engine that prepares subtotals and finalises media. Each use is skipped when it is Nothing,
    ''' so without an engine no media lines are added to a paid bill.
    ''' </summary>
    Private m_objEngine As cEposEngine
    ''' <summary>
    ''' Log type for logging done outside a session. Handlers mostly log with the log type carried
    ''' in the session's args instead.
    ''' </summary>
    Private m_eLogID As cLog.eLogType
    ''' <summary>
    ''' Shared, so it orders track updates across every instance of this class, not just within one.
    ''' </summary>
    Private Shared m_TrackUpdateLock As New Object
    Private m_szCurrencyCode As String = String.Empty
    Private m_iPortNo As Integer
    Private m_bInternetOK As Boolean
    Private m_bBillManagerReceiptOnPED As Boolean
    Private m_bSendLogo As Boolean
    ''' <summary>
    ''' One listener serves the till: the bill manager and the card payment form share it and its
    ''' sessions, one session a terminal IP, so a terminal that reconnects keeps its session.
    ''' </summary>
    Private Shared m_objListener As TcpListener
    ''' <summary>
    ''' Runs DoListen. Background, so it does not keep the process alive on exit.
    ''' </summary>
    Private Shared m_objListenThread As Thread
    ''' <summary>
    ''' Shared loop flag for DoListen. Close clears it before stopping the listener, so the failed
    ''' accept that follows ends the loop without being logged as an error.
    ''' </summary>
    Private Shared m_bServerRunning As Boolean
    ''' <summary>
    ''' Every access locks the list itself, because the listen thread adds to it while FindSession
    ''' and Close run on other threads.
    ''' </summary>
    Private Shared ReadOnly m_arrSessions As New ArrayList

    ''' <summary>
    ''' Raised only for pay-at-counter results. The session's args are passed on unchanged, and the
    ''' handler marks the sale complete afterwards.
    ''' </summary>
    Public Event OnTransactionResultEvent As OnTransactionResultEventEventHandler

    ''' <summary>
    ''' Keeps the settings that Start and each terminal's session use; must run before Start.
    ''' </summary>
    Public Sub InIt(ByVal szAppPath As String, ByVal objEngine As cEposEngine, ByVal objThisEcr As cECRRec, ByVal szCurrencyCode As String, ByVal iPortNo As Integer, ByVal iCashMediaNo As Integer, ByVal iEFTMediaNo As Integer, ByVal bReceiptAlwaysOn As Boolean, ByVal bReceiptOn As Boolean, ByVal iBillManagerPrinterNo As Integer, ByVal bInternetOK As Boolean, ByVal bBillManagerReceiptOnPED As Boolean, ByVal bSendLogo As Boolean)
        m_szAppPath = szAppPath
        m_objEngine = objEngine
        m_objThisEcr = objThisEcr
        m_szCurrencyCode = szCurrencyCode
        m_iPortNo = iPortNo
        m_iCashMediaNo = iCashMediaNo
        m_iEFTMediaNo = iEFTMediaNo
        m_bReceiptAlwaysOn = bReceiptAlwaysOn
        m_bReceiptOn = bReceiptOn
        m_iBillManagerPrinterNo = iBillManagerPrinterNo
        m_bInternetOK = bInternetOK
        m_bBillManagerReceiptOnPED = bBillManagerReceiptOnPED
        m_bSendLogo = bSendLogo
        ' The log type is fixed here, whatever the arguments.
        m_eLogID = cLog.eLogType.EFTIngenico
        ' Read once, so later changes to the till record's setting are not seen by
        ' WritePendingSales until InIt runs again.
        If objThisEcr IsNot Nothing Then m_iSendSalesToTerminal = objThisEcr.SendSalesToTerminal
    End Sub

    ''' <summary>True while the listener is accepting terminals.</summary>
    Public Shared ReadOnly Property ServerRunning As Boolean
        Get
            Return m_bServerRunning
        End Get
    End Property

    ''' <summary>
    ''' Opens the listener on the port InIt gave and accepts terminals on a thread of its own. A
    ''' listener already running is left as it is.
    ''' </summary>
    Public Function Start() As cStartServerResult
        ' A fresh result has m_bError False, so the early return below reports success.
        Dim objResult As New cStartServerResult
        ' Because the flag is shared, a second Start from any instance leaves the running listener
        ' alone and reports success.
        If m_bServerRunning Then Return objResult
        Try
            ' Binds every local address on the configured port. A port already in use throws here
            ' and lands in the Catch.
            m_objListener = New TcpListener(Net.IPAddress.Any, m_iPortNo)
            m_objListener.Start()
            ' Set before the thread starts; otherwise DoListen's loop would test False and exit at
            ' once.
            m_bServerRunning = True
            m_objListenThread = New Thread(AddressOf DoListen)
            m_objListenThread.Name = "Ingenico TCP Listen Thread"
            m_objListenThread.IsBackground = True
            m_objListenThread.Start()
            ' The log line for listener events has no client, so the IP column is padded blank.
            LogData("Listening On Port: " & m_iPortNo, String.Empty, m_iPortNo, m_eLogID)
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
            LogData("Start Failed: " & ex.Message, String.Empty, m_iPortNo, m_eLogID)
            ' Close resets the flag and listener after the failure, so a later Start can try
            ' again. It also aborts any sessions still in the list.
            Close()
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Accepts terminals one at a time until Close. For each connection it reuses the session kept
    ''' for that IP, or creates and registers one, then starts it on the new socket. An accept that
    ''' throws ends the loop. That includes the throw caused by Close stopping the listener.
    ''' </summary>
    Private Sub DoListen()
        Do While m_bServerRunning
            Dim objClient As Socket
            Try
                ' Blocks until a terminal connects or the listener is stopped.
                objClient = m_objListener.AcceptSocket()
            Catch ex As Exception
                ' Logged only when the server was still meant to run, so shutdown is quiet.
                If m_bServerRunning Then LogData("AcceptSocket EX: " & ex.Message, String.Empty, m_iPortNo, m_eLogID)
                Exit Do
            End Try
            ' Only the address, not the port, keys the session. A terminal reconnecting from a new
            ' port still finds its old session.
            Dim objEndPoint As Net.IPEndPoint = CType(objClient.RemoteEndPoint, Net.IPEndPoint)
            Dim szIP As String = objEndPoint.Address.ToString
            ' Flags are read again on every connection, so a change to the till's bill manager
            ' settings reaches a terminal the next time it connects.
            Dim bShowClerks As Boolean = m_objThisEcr.GetFlag2(cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_CLERKS_IN_ROUNDS)
            Dim bShowTables As Boolean = m_objThisEcr.GetFlag2(cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_TABLES_IN_ROUNDS)
            Dim bShowTabs As Boolean = m_objThisEcr.GetFlag2(cECRRec.eFlags2.FLAG2_BILLMANAGER_SHOW_TABNUMS_IN_ROUNDS)
            Dim bBillPrinted As Boolean = m_objThisEcr.GetFlag2(cECRRec.eFlags2.FLAG2_ONLY_SHOW_TRACKS_IN_ROUNDS_WITH_BILL_PRINTED)
            ' Only this thread adds sessions, and only after this lookup misses, so each IP has at
            ' most one entry.
            Dim objSession As cSession = FindSession(szIP)
            If objSession Is Nothing Then
                ' Handlers are attached only on creation, so a session that is rejoined keeps its
                ' original subscriptions and never gets a second set.
                objSession = New cSession(m_szAppPath, bBillPrinted, bShowClerks, bShowTables, bShowTabs, m_objThisEcr.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objThisEcr.EcrNo, m_szCurrencyCode, m_iCashMediaNo, 2, 3, m_bInternetOK, m_iBillManagerPrinterNo, m_objThisEcr, m_bBillManagerReceiptOnPED, m_bSendLogo, m_eLogID)
                AddHandler objSession.OnPacketRecieved, AddressOf OnPacketRecieved
                AddHandler objSession.OnTransactionLock, AddressOf OnTransactionLock
                AddHandler objSession.OnTransactionResult, AddressOf OnTransactionResult
                AddHandler objSession.OnSessionEnd, AddressOf OnSessionEnd
                AddHandler objSession.OnSessionStart, AddressOf OnSessionStart
                AddHandler objSession.OnDisconnectError, AddressOf OnDisconnectError
                ' Locked because FindSession and Close may be walking the list from other threads.
                SyncLock m_arrSessions
                    m_arrSessions.Add(objSession)
                End SyncLock
            Else
                ' Refreshes the existing session with the current settings instead of adding a
                ' second entry for the same terminal.
                objSession.Join(False, m_szAppPath, bBillPrinted, bShowClerks, bShowTables, bShowTabs, m_objThisEcr.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objThisEcr.EcrNo, m_szCurrencyCode, m_iCashMediaNo, 2, 3, m_bInternetOK, m_iBillManagerPrinterNo, m_objThisEcr, m_bBillManagerReceiptOnPED, m_bSendLogo, m_eLogID)
            End If
            ' Both paths hand the new socket to the session, so a rejoined session talks on the
            ' fresh connection.
            objSession.Start(objClient, szIP, objEndPoint.Port)
        Loop
    End Sub

    ''' <summary>The session of the terminal at szIP, or Nothing while that terminal has not connected.</summary>
    Public Function FindSession(ByVal szIP As String) As cSession
        SyncLock m_arrSessions
            For Each objSession As cSession In m_arrSessions
                ' Exact string match on the address text, returning the first match while the lock
                ' is held.
                If objSession.ClientIP = szIP Then Return objSession
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>Stops the listener and ends every terminal's session.</summary>
    Public Sub Close()
        ' Cleared first so DoListen treats the accept failure from Stop as a shutdown.
        m_bServerRunning = False
        If m_objListener IsNot Nothing Then
            ' A failure while stopping is ignored, so the sessions below are still aborted.
            Try
                m_objListener.Stop()
            Catch ex As Exception
            End Try
            m_objListener = Nothing
        End If
        SyncLock m_arrSessions
            For Each objSession As cSession In m_arrSessions
                ' Each session is aborted under the list lock, then the list is emptied, so a
                ' later Start begins with no sessions.
                objSession.Abort()
            Next
            m_arrSessions.Clear()
        End SyncLock
        ' The thread is not waited for. It ends when its pending AcceptSocket fails.
        m_objListenThread = Nothing
    End Sub

    Private Sub LogData(ByVal szLogDta As String, ByVal szClientIP As String, ByVal iClientPort As Integer, ByVal eLogID As cLog.eLogType)
        cLog.Log(m_szAppPath, eLogID, szClientIP.PadLeft(15, " "c) & ":" & iClientPort.ToString.PadLeft(5, "0"c) & "|" & szLogDta)
    End Sub

    ''' <summary>
    ''' The clerk the bill manager's clerk setting picks: the track owner where it asks for one and
    ''' the owner is known, else the transaction's last active clerk (which may be Nothing).
    ''' </summary>
    Private Function GetClerkForTrans(ByVal objTrans As cTransaction, ByVal objTrackRec As cTrackMasterRec, ByVal eLogID As cLog.eLogType, ByVal szClientIP As String, ByVal iClientPort As Integer) As cClerkRec
        Dim objClerk As cClerkRec = Nothing
        ' The track owner is looked up only when the till is set to TRACK_OWNER and the bill
        ' records an owner above 0. For example, owner 0 goes straight to the last active clerk.
        If m_objThisEcr IsNot Nothing AndAlso m_objThisEcr.BillManagerClerkType = cECRRec.eBillMgrClerkType.TRACK_OWNER AndAlso objTrackRec IsNot Nothing AndAlso objTrackRec.m_lFirstClerkSoldItem > 0 Then
            ' A cache miss is logged and falls through to the last active clerk.
            objClerk = New cClerk().FindCache(objTrackRec.m_lFirstClerkSoldItem)
            If objClerk Is Nothing Then LogData("Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem, szClientIP, iClientPort, eLogID)
        End If
        If objClerk Is Nothing Then objClerk = objTrans.LastActiveClerk
        ' Callers treat a Nothing clerk differently. OnTransactionResult refuses to process the
        ' result, while PrepSubTotal passes it on.
        If objClerk Is Nothing Then
            LogData("Clerk NULL In GetClerkForTrans", szClientIP, iClientPort, eLogID)
        Else
            LogData("GetClerkForTrans = " & objClerk.ClerkNumberAndName, szClientIP, iClientPort, eLogID)
        End If
        Return objClerk
    End Function

    ''' <summary>
    ''' Saves the bill to its track file and reads it back; True once a read-back succeeds, after at
    ''' most five tries.
    ''' </summary>
    Private Function SerializeWithVerify(ByVal szModule As String, ByVal objTrans As cTransaction, ByVal szFileNameForTrack As String, ByVal szClientIP As String, ByVal iClientPort As Integer, ByVal eLogID As cLog.eLogType) As Boolean
        If objTrans Is Nothing Then
            LogData(szModule & " SerializeWithVerify NO TRANSACTION", szClientIP, iClientPort, eLogID)
            Return False
        End If
        For iTry As Integer = 1 To 5
            Dim szReason As String = String.Empty
            ' Serialize returns the written length and fills szReason when it fails.
            Dim lLen As Long = objTrans.Serialize(szFileNameForTrack, szReason)
            ' A try passes only if something was written and the file deserialises again. A
            ' zero-length write or an unreadable file triggers another try.
            If lLen >= 1 AndAlso cTransaction.Deserialize(szFileNameForTrack) IsNot Nothing Then Return True
            ' Each failed try logs its reason, length and try number, so five failures leave five
            ' log lines.
            LogData(szModule & " Serialize Error " & szReason & " Len: " & lLen & " Try = " & iTry, szClientIP, iClientPort, eLogID)
        Next
        LogData(szModule & " SerializeWithVerify Returns FALSE", szClientIP, iClientPort, eLogID)
        Return False
    End Function

    ''' <summary>
    ''' Handles a session's transaction lock. For a bill not yet subtotalled, it loads the track
    ''' record, sets the terminal's transaction position, subtotals the bill keeping its adjustment
    ''' lines, and saves it to the file named in the args.
    ''' </summary>
    Public Sub OnTransactionLock(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        SyncLock m_TrackUpdateLock
            ' A bill already subtotalled is left untouched, so locking it again does not redo the
            ' subtotal.
            If args.m_objTransaction IsNot Nothing AndAlso Not args.m_objTransaction.DoneSubTotal Then
                Dim objTrackMaster As New cTrackingMaster
                ' A failed query and a missing row both skip the update without logging.
                If objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where ID=" & args.m_lTrackMasterID, False) AndAlso Not objTrackMaster.EOF Then
                    args.m_objTransaction.TransactionPos = args.m_iTransPos
                    Dim objTrackRec As New cTrackMasterRec
                    objTrackRec.InitFromDatabase(objTrackMaster)
                    ' False keeps the adjustment lines in the bill, so the saved file holds the
                    ' subtotalled bill.
                    PrepSubTotal(args.m_objTransaction, objTrackRec, False, args.ClientIP, args.ClientPort, args.m_eLogid)
                    SerializeWithVerify("OnTransactionLock", args.m_objTransaction, args.m_szTrackMasterFileName, args.ClientIP, args.ClientPort, args.m_eLogid)
                End If
                ' Runs whether or not the row was found.
                objTrackMaster.Close()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Recomputes a bill's subtotal adjustments through the engine and returns the total to pay
    ''' including them. With bRemoveAjustmentsAfterApply True, the total is still returned with
    ''' adjustments but the lines are stripped again. Without an engine, the returned total has no
    ''' adjustments, because they were removed first.
    ''' </summary>
    Public Function PrepSubTotal(ByRef objTrans As cTransaction, ByVal objTrackRec As cTrackMasterRec, ByVal bRemoveAjustmentsAfterApply As Boolean, ByVal szClientIP As String, ByVal iClientPort As Integer, ByVal eLogID As cLog.eLogType) As Decimal
        Dim objKeyArgs As New PosLinkKeyEventArgs
        Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrackRec, eLogID, szClientIP, iClientPort)
        Dim objCurrency As cGlobalSettings.cCurrencySettings = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings)

        ' Existing adjustment lines are removed first, so the engine computes them from the bare
        ' bill rather than on top of an earlier pass.
        objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, eLogID, Nothing, objCurrency.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)

        If m_objEngine IsNot Nothing Then
            m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objKeyArgs, True, False, True, True, m_eLogID)
        End If

        ' Read between the engine pass and the optional removal, so the total includes the
        ' adjustments in both modes.
        Dim dTotal As Decimal = objTrans.TotalToPay(False)

        If bRemoveAjustmentsAfterApply Then
            objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, eLogID, Nothing, objCurrency.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
        End If

        Return dTotal
    End Function

    ''' <summary>
    ''' Applies a terminal's payment result to its bill under the shared track lock. Pay-at-counter
    ''' results are forwarded through OnTransactionResultEvent. Otherwise the bill is rebuilt from
    ''' its track file and each payment is added and finalised through the engine. A transaction
    ''' still present afterwards is saved back as an open bill.
    ''' </summary>
    Private Sub OnTransactionResult(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        SyncLock m_TrackUpdateLock
            Dim iTopUpRes1 As Integer
            Dim iTopUpRes2 As Integer
            Dim iTopUpRes3 As Integer

            LogData("OnTransactionResult Start" & m_iCashMediaNo, args.ClientIP, args.ClientPort, args.m_eLogid)

            ' Pay-at-counter results skip the track file completely and are marked complete after
            ' the event returns.
            If args.PayAtCounter Then
                RaiseEvent OnTransactionResultEvent(sender, args)
                args.m_bSaleComplete = True
            Else
                Dim objTrackMaster As New cTrackingMaster
                Dim objTrackRec As cTrackMasterRec = Nothing
                Dim objCurrency As cGlobalSettings.cCurrencySettings = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings)
                Dim objKeyArgs As New PosLinkKeyEventArgs

                ' The bill is loaded from the track record's own path, not from the file name in
                ' the args.
                If objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where ID=" & args.m_lTrackMasterID, False) Then
                    If Not objTrackMaster.EOF Then
                        objTrackRec = New cTrackMasterRec
                        objTrackRec.InitFromDatabase(objTrackMaster)

                        Dim szError As String = String.Empty
                        Dim objTrans As cTransaction = cTransaction.Deserialize(objTrackRec.GetTrackPath(m_szAppPath), False, szError)

                        If objTrans IsNot Nothing Then
                            ' Taken from the saved bill and passed to every media, cash back and
                            ' finalise call below.
                            Dim lLocation As Long = objTrans.GetLastEcrLocationUsed(m_objThisEcr)

                            ' Refund status is only logged here; no refund handling follows in
                            ' this method.
                            If objTrans.RefundFlags.IsRefund Then
                                LogData("BILLRESULT Set TransType To REFUND", args.ClientIP, args.ClientPort, args.m_eLogid)
                            End If

                            ' A position of 0 or less keeps the position already saved in the
                            ' bill.
                            If args.m_iTransPos > 0 Then
                                objTrans.TransactionPos = args.m_iTransPos
                            End If

                            Dim objCardMedia As cMediaRec = Nothing
                            Dim objCashMedia As cMediaRec = Nothing
                            Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrackRec, args.m_eLogid, args.ClientIP, args.ClientPort)
                            Dim objMedia As New cMedia
                            Dim objMediaRec As cMediaRec = Nothing

                            ' Covers a result that arrives for a bill the lock step did not
                            ' subtotal.
                            If Not objTrans.DoneSubTotal AndAlso m_objEngine IsNot Nothing Then
                                m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objKeyArgs, True, False, False, False, m_eLogID)
                            End If

                            objCashMedia = objMedia.FindCache(m_iCashMediaNo)
                            If objCashMedia Is Nothing Then
                                LogData("BILLRESULT CASH MEDIA NOT FOUND: " & m_iCashMediaNo, args.ClientIP, args.ClientPort, args.m_eLogid)
                                ' Cache fallback: the first cash-type entry in Hashtable
                                ' enumeration order. That order is not fixed, so with several cash
                                ' media the pick is arbitrary.
                                Dim htCashCache As Hashtable = objMedia.GetCache
                                If htCashCache IsNot Nothing Then
                                    For Each objEntry As DictionaryEntry In htCashCache
                                        objMediaRec = CType(objEntry.Value, cMediaRec)
                                        If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.eCash Then
                                            objCashMedia = objMediaRec
                                            LogData("BILLRESULT Got Cash Media From Array: " & objCashMedia.m_lMediaNo & " " & objCashMedia.Description, args.ClientIP, args.ClientPort, args.m_eLogid)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            objCardMedia = objMedia.FindCache(m_iEFTMediaNo)
                            If objCardMedia Is Nothing Then
                                ' Same fallback for card media, without a log line when the
                                ' preferred card media is missing.
                                Dim htCardCache As Hashtable = objMedia.GetCache
                                If htCardCache IsNot Nothing Then
                                    For Each objEntry As DictionaryEntry In htCardCache
                                        objMediaRec = CType(objEntry.Value, cMediaRec)
                                        If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.eCard Then
                                            objCardMedia = objMediaRec
                                            LogData("BILLRESULT Got CARD Media From Array: " & objCardMedia.m_lMediaNo & " " & objCardMedia.Description, args.ClientIP, args.ClientPort, args.m_eLogid)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            ' Both a clerk and a card media are required. Without either, nothing
                            ' is added, the bill is not saved and the sale is not marked complete.
                            ' A missing cash media only causes cash payments to be skipped.
                            If objClerk IsNot Nothing Then
                                If objCardMedia IsNot Nothing Then
                                    Dim szTransRef As String = args.m_szTransRef
                                    Dim lSwapMedia As Long = 0
                                    Dim szGuestName As String = String.Empty

                                    ' Cash back, donation and gratuity are added once per result,
                                    ' before the payments, and only when non-zero.
                                    If args.m_dCashBackTotal <> 0 Then
                                        objTrans.AddEFTCashBack(Nothing, objCurrency.CurrencySymbol, CDbl(args.m_dCashBackTotal), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, 0, String.Empty, objCardMedia, 0, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eEFTCashBackFlag), 0, String.Empty, lLocation, cTransItem.eAddSource.eEFT, False, objCurrency.BaseCurrency)
                                    End If

                                    If args.m_dCharityDonationValue <> 0 Then
                                        objTrans.AddEFTCharityDonation(Nothing, objCurrency.CurrencySymbolFormatted, CDbl(args.m_dCharityDonationValue), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, 0, cTransItem.eAddSource.eEFT, False, 0)
                                    End If

                                    If args.GratuityTotal <> 0 Then
                                        objTrans.AddEFTGratuity(Nothing, objCurrency.CurrencySymbol, CDbl(args.GratuityTotal), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.eEFT, szTransRef)
                                    End If

                                    ' Worked out once, so every payment below is finalised with
                                    ' the same receipt number and receipt on/off setting.
                                    Dim objReceiptOption As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(m_szAppPath, objTrans, m_bReceiptAlwaysOn, m_bReceiptOn, m_iBillManagerPrinterNo)

                                    Dim szDescription As String = String.Empty
                                    If objTrans IsNot Nothing Then
                                        szDescription = objTrans.TrackDescription
                                    End If

                                    If args.m_arrPayments IsNot Nothing Then
                                        For Each objPayment As cSession.PaymentResult In args.m_arrPayments
                                            If objTrans IsNot Nothing Then
                                                Dim objPayMedia As cMediaRec = Nothing

                                                ' Card payments use the card media and cash payments
                                                ' the cash media. Any other payment type gets no
                                                ' media and is skipped.
                                                Select Case objPayment.m_ePaymentType
                                                    Case cSession.ePaymentTypeOptions.eCard
                                                        objPayMedia = objCardMedia
                                                    Case cSession.ePaymentTypeOptions.eCash
                                                        objPayMedia = objCashMedia
                                                End Select

                                                If objPayMedia IsNot Nothing Then
                                                    ' Looked up per payment from that payment's card
                                                    ' type. The swap media number and guest name are
                                                    ' overwritten on each pass.
                                                    Dim objSwapResult As cEFTCardMappings.CheckSwapMediaResult = New cEFTCardMappings().CheckSwapMedia(m_szAppPath, objPayment.m_szCardType, args.m_eLogid)
                                                    lSwapMedia = objSwapResult.m_lSwapMedia
                                                    szGuestName = objSwapResult.m_szGuestName

                                                    Dim objSwapMedia As cMediaRec = Nothing
                                                    ' A swap number not found in the media cache leaves
                                                    ' objSwapMedia Nothing, so the payment media is used
                                                    ' instead.
                                                    If lSwapMedia > 0 Then
                                                        objSwapMedia = objMedia.FindCache(lSwapMedia)
                                                    End If

                                                    Dim objItem As cTransItem = Nothing
                                                    Dim objFinalRes As cProcessMediaFinalResult

                                                    If m_objEngine IsNot Nothing Then
                                                        If objSwapMedia Is Nothing Then
                                                            m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iTopUpRes1, iTopUpRes2, iTopUpRes3, True, objPayMedia, objClerk, objKeyArgs, Nothing, True, Nothing, Nothing, Nothing)
                                                            objItem = objTrans.AddMedia(Nothing, objCurrency.CurrencySymbol, objPayMedia, CDbl(objPayment.m_dAuthValue), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, objPayment.m_szMaskedCardNo, 0, Nothing, DateTime.MinValue, szGuestName, 0, objPayment.m_szToken, String.Empty, String.Empty, 0, 0, 0, 0, szTransRef, 1, False, lLocation, 0, cTransItem.eAddSource.eEFT, String.Empty, String.Empty, 0, objPayment.m_szCardNumberHash, 0, 0, cKeyboardWedge.ReaderTypes.eNone, objPayment.m_szAuthCode, objCurrency.BaseCurrency, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty, String.Empty, String.Empty, DateTime.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                                        Else
                                                            m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iTopUpRes1, iTopUpRes2, iTopUpRes3, True, objSwapMedia, objClerk, objKeyArgs, Nothing, True, Nothing, Nothing, Nothing)
                                                            ' With a swap, both the top-up handling and the
                                                            ' media line use the swap media instead of
                                                            ' objPayMedia.
                                                            objItem = objTrans.AddMedia(Nothing, objCurrency.CurrencySymbol, objSwapMedia, CDbl(objPayment.m_dAuthValue), objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, objPayment.m_szMaskedCardNo, 0, Nothing, DateTime.MinValue, szGuestName, 0, objPayment.m_szToken, String.Empty, String.Empty, 0, 0, 0, 0, szTransRef, 1, False, lLocation, 0, cTransItem.eAddSource.eEFT, String.Empty, String.Empty, 0, objPayment.m_szCardNumberHash, 0, 0, cKeyboardWedge.ReaderTypes.eNone, objPayment.m_szAuthCode, objCurrency.BaseCurrency, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty, String.Empty, String.Empty, DateTime.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                                        End If

                                                        m_objEngine.CheckTopupStage2(m_objThisEcr, Nothing, objTrans, objItem, objPayMedia, objClerk, objKeyArgs, objPayment.m_dAuthValue, Nothing, True, Nothing, Nothing, Nothing, Nothing)
                                                    End If

                                                    If objTrans IsNot Nothing Then
                                                        ' The bill's track description is appended on every
                                                        ' payment, so a two-payment result logs it three
                                                        ' times in total.
                                                        szDescription = szDescription & " " & objTrans.TrackDescription
                                                    End If

                                                    If objItem IsNot Nothing Then
                                                        szDescription = szDescription & " Media: " & objItem.Offset & " - " & objItem.Description & " Val: " & objItem.TotalValue
                                                    End If

                                                    If m_objEngine IsNot Nothing Then
                                                        If objSwapMedia IsNot Nothing Then
                                                            LogData("Using Swap Media: " & objSwapMedia.m_lMediaNo & " " & objSwapMedia.Description, args.ClientIP, args.ClientPort, args.m_eLogid)
                                                            objFinalRes = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objSwapMedia, False, -1, objItem, True, objClerk, 0, objReceiptOption.ReceiptNo, Nothing, False, False, objKeyArgs, Nothing, True, False, Nothing, lLocation, cTransItem.eAddSource.eEFT, Nothing, Nothing, Nothing, False, False, objReceiptOption.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eEFTTerminal, cPepperRequests.ePrintOption.eNone)
                                                        Else
                                                            LogData("Using Card Media: " & objPayMedia.m_lMediaNo & " " & objPayMedia.Description, args.ClientIP, args.ClientPort, args.m_eLogid)
                                                            objFinalRes = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objPayMedia, False, -1, objItem, True, objClerk, 0, objReceiptOption.ReceiptNo, Nothing, False, False, objKeyArgs, Nothing, True, False, Nothing, lLocation, cTransItem.eAddSource.eEFT, Nothing, Nothing, Nothing, False, False, objReceiptOption.ReceiptOn, m_objEngine.TabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, cPrinters.eNumPrinterModels.eEFTTerminal, cPepperRequests.ePrintOption.eNone)
                                                        End If

                                                        ' Overwritten on each payment, so the args carry the
                                                        ' last payment's receipt text.
                                                        args.m_szReceiptText = objFinalRes.m_szReceiptText

                                                        ' A non-OK return is only logged. Later payments are
                                                        ' still processed.
                                                        If objFinalRes.m_iRetCode <> eNumRetCode.ResultOK Then
                                                            LogData("**** WARNING  ProcessMediaFinal Returned: " & objFinalRes.m_iRetCode & " " & objFinalRes.m_szText & " ****", args.ClientIP, args.ClientPort, args.m_eLogid)
                                                        Else
                                                            LogData("ProcessMediaFinal Returned OK", args.ClientIP, args.ClientPort, args.m_eLogid)
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                LogData("ProcessMediaFinal Error Trans now null", args.ClientIP, args.ClientPort, args.m_eLogid)
                                            End If
                                        Next
                                    End If

                                    ' A transaction still set after the payments is treated as
                                    ' open and saved back. The sale is marked complete only when
                                    ' it has become Nothing.
                                    If objTrans IsNot Nothing Then
                                        LogData("**** TRANS NOT YET FINAL **** " & szDescription, args.ClientIP, args.ClientPort, args.m_eLogid)
                                        ' Subtotal lines are removed before saving, so the stored
                                        ' bill no longer carries a subtotal.
                                        objTrans.RemoveSubTotalLines(m_szAppPath, args.m_eLogid, Nothing, objCurrency.CurrencySymbol, Nothing, objClerk, m_objThisEcr, Nothing, False, Nothing, Nothing, Nothing)
                                        If m_objEngine IsNot Nothing Then m_objEngine.WritePendingSales(objTrans, m_szAppPath, m_objThisEcr, m_objThisEcr.BusinessDate, False, m_iSendSalesToTerminal, 0, objClerk, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePendingSalesFlag))
                                        ' Saved to the track record's path, the same file the bill
                                        ' was read from.
                                        SerializeWithVerify("BILLRESULT", objTrans, objTrackRec.GetTrackPath(m_szAppPath), args.ClientIP, args.ClientPort, args.m_eLogid)
                                    Else
                                        LogData("**** TRANS FINAL **** " & szDescription, args.ClientIP, args.ClientPort, args.m_eLogid)
                                        args.m_bSaleComplete = True
                                    End If
                                Else
                                    LogData("BILLRESULT ERROR NO CARD MEDIA - CANT PROCESS TRANSACTION", args.ClientIP, args.ClientPort, args.m_eLogid)
                                End If
                            Else
                                LogData("BILLRESULT ERROR NO CLERK - CANT PROCESS TRANSACTION", args.ClientIP, args.ClientPort, args.m_eLogid)
                            End If
                        Else
                            LogData("De-Serialize Failed For BILLRESULT Err: " & szError, args.ClientIP, args.ClientPort, args.m_eLogid)
                        End If
                    Else
                        LogData("ProcessBill Result Failed To Find TrackMaster Record ID: " & args.m_lTrackMasterID, args.ClientIP, args.ClientPort, args.m_eLogid)
                    End If
                Else
                    LogData("Query Failed: Select * From " & objTrackMaster.TableName & " Where ID=" & args.m_lTrackMasterID, args.ClientIP, args.ClientPort, args.m_eLogid)
                End If

                ' Runs on every outcome of the query, including the not-found and failed branches.
                objTrackMaster.Close()
            End If

            LogData("OnTransactionResult End Cash MediaNo: " & m_iCashMediaNo, args.ClientIP, args.ClientPort, args.m_eLogid)
        End SyncLock
    End Sub

    Private Sub OnPacketRecieved(ByVal sender As Object, ByVal args As cSimpleTCPServer.TCPServerEventArgs)
    End Sub

    Private Sub OnSessionStart(ByVal sender As Object, ByVal args As cSession.PacketArgs)
    End Sub

    Private Sub OnDisconnectError(ByVal sender As Object, ByVal args As cSession.PacketArgs)
    End Sub

    Private Sub OnSessionEnd(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        Dim objSession As cSession = CType(sender, cSession)
    End Sub

    ''' <summary>
    ''' Returned by Start. m_bError is set and m_szError holds the exception message when the
    ''' listener could not open.
    ''' </summary>
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Partial Public Class cSession

        Private Const DEFAULT_TIMEOUT_SECONDS As Integer = 60

        ''' <summary>
        ''' DoListen subscribes to OnPacketRecieved, OnTransactionResult, OnSessionEnd,
        ''' OnSessionStart, OnDisconnectError and OnTransactionLock. The other events shown have no
        ''' handler attached in this class.
        ''' </summary>
        Public Event OnPacketRecieved As OnPacketRecievedEventHandler
        Public Event OnTransactionResult As OnTransactionResultEventHandler
        Public Event OnBroadCastPacket As OnBroadCastPacketEventHandler
        Public Event OnQuestion As OnQuestionEventHandler
        Public Event OnPrint As OnPrintEventHandler
        Public Event OnTimeOut As OnTimeOutEventHandler
        Public Event OnSessionEnd As OnSessionEndEventHandler
        Public Event OnSessionStart(ByVal sender As Object, ByVal args As PacketArgs)
        Public Event OnDisconnectError(ByVal sender As Object, ByVal args As PacketArgs)
        Public Event OnTransactionLock As OnTransactionLockEventHandler
        Public Event Status As StatusEventHandler

        Private m_Client As Socket
        Private m_lThreadID As Long
        Private m_iStartMarker As Byte
        Private m_iEndMarker As Byte
        Private m_szClientIP As String
        Private m_iClientPort As Integer
        Private m_szAppPath As String
        Private m_bInternetOK As Boolean
        Private m_bBillManagerReceiptOnPED As Boolean
        Private m_szSessionGUID As String
        Private m_objDoWorkThread As System.Threading.Thread
        Private m_bOnlyShowTracksWithBillPrinted As Boolean
        Private m_bShowClerks As Boolean
        Private m_bShowTables As Boolean
        Private m_bShowTabs As Boolean
        Private m_iCashMediaNo As Integer
        Private m_szCurrencyNumberCode As String
        Private m_iThisEcrNo As Integer
        Private m_iReceiptPrinterNo As Integer
        Private m_objThisEcr As EposDatabase.cECRRec
        ''' <summary>
        ''' Shared across all sessions and separate from the outer class's field of the same name,
        ''' so holding one does not block the other.
        ''' </summary>
        Private Shared m_TrackUpdateLock As New Object
        Private Shared m_objGetTrackLock As New Object
        Private m_dSentCashBackVal As Decimal
        Private m_bIsRefund As Boolean
        Private m_objLockRes As LockTransactionResult
        Private m_objDevice As EposDatabase.cEFTDeviceRec
        Private m_lTrackMasterID As Long
        Private m_eTrackMasterType As cTransaction.eTrackType
        Private m_lTrackMasterOffset As Long

#Region "Multi Threaded Work Items"
        Private m_iThreadCount As Integer
#End Region

    End Class

End Class
