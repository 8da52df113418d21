' Runs a TCP server for EFT terminals, wrapping each accepted connection in a cSession whose
' events are routed back into this class. Start first sends Cancel to every configured terminal
' IP, then opens the listener and a background thread running DoListen. Close stops that loop,
' aborts each active session and releases the listener. Active sessions live in a hashtable keyed
' by session Key and guarded by m_objSessionLock, and a new connection from an IP that already has
' a session aborts the older one. The subtotal handlers recalculate a bill through the EPOS
' engine, and OnTransactionLock writes the recalculated bill back to its file under a lock shared
' by all instances.
Option Explicit On
Imports System.Windows.Forms
Imports EposWebComms
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net
Imports System.ComponentModel
Imports System.Math
Imports EposDatabase
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class cVerifoneEngageHosp

    Private m_szAppPath As String
    Private m_objThisEcr As cECRRec
    Private m_eBillManagerClerkType As cECRRec.eBillMgrClerkType
    Private m_bSendTransactions As Boolean
    Private m_iSendSalesToTerminal As Integer
    Private m_iPortNo As Integer
    Private m_bShowClerks As Boolean
    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean
    Private m_szLocation As String = String.Empty
    Private m_bOnlyShowBillPrinted As Boolean
    Private m_bSalesByTransaction As Boolean
    Private m_szCurrencyCode As String = "GBP"
    Private m_iCashMediaNo As Integer
    Private m_iEFTMediaNo As Integer

    Private m_bReceiptOn As Boolean
    Private m_iBillManagerPrinterNo As Integer
    Private m_bReceiptAlwaysOn As Boolean
    Private m_objEngine As cEposEngine = Nothing
    Private m_objListener As TcpListener = Nothing
    ''' <summary>
    ''' Set True only after the listener has started. DoListen loops while it is True, and Close
    ''' clears it first so that a failing accept ends the loop instead of retrying.
    ''' </summary>
    Private m_bServerRunning As Boolean
    Private m_eLogID As cLog.eLogType = 122
    ''' <summary>
    ''' Maps each session's Key to its cSession. It is read and changed only inside SyncLock
    ''' m_objSessionLock, because DoListen adds to it on the listen thread while Close walks it from
    ''' the caller's thread.
    ''' </summary>
    Private ReadOnly m_arrActiveSessions As New Hashtable
    Private ReadOnly m_arrFailedIPs As New Hashtable
    Private ReadOnly m_objSessionLock As Object = New Object
    Private ReadOnly m_objFailedIPLock As Object = New Object
    Private m_objListenThread As Thread = Nothing
    ''' <summary>
    ''' Shared, so OnTransactionLock calls from every instance of this class run one at a time, not
    ''' just those from this instance.
    ''' </summary>
    Private Shared ReadOnly m_TrackUpdateLock As Object = New Object

    ''' <summary>
    ''' Must run before Start. The ECR flags and location are read once here and handed to each new
    ''' cSession, so later changes to those flags reach sessions only after InIt runs again.
    ''' </summary>
    Public Sub InIt(ByVal szAppPath As String, ByVal objEngine As cEposEngine, ByVal objThisECR As cECRRec, ByVal szCurrencyCode As String, ByVal iPortNo As Integer, ByVal iCashMediaNo As Integer, ByVal iEFTMediaNo As Integer, ByVal bReceiptAlwaysOn As Boolean, ByVal bReceiptOn As Boolean, ByVal iBillManagerPrinterNo As Integer)
        m_szAppPath = szAppPath
        m_objEngine = objEngine
        m_objThisEcr = objThisECR
        m_eBillManagerClerkType = objThisECR.BillManagerClerkType
        m_bSendTransactions = True
        m_iSendSalesToTerminal = objThisECR.SendSalesToTerminal
        m_bSalesByTransaction = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.NewPayments_SendTransactionSales)
        m_iPortNo = iPortNo
        m_szCurrencyCode = szCurrencyCode
        m_iCashMediaNo = iCashMediaNo
        m_iEFTMediaNo = iEFTMediaNo


        m_bReceiptOn = bReceiptOn
        m_iBillManagerPrinterNo = iBillManagerPrinterNo
        m_bReceiptAlwaysOn = bReceiptAlwaysOn

        m_bShowClerks = m_objThisEcr.GetFlag2(cECRRec.eFlags2.VerifoneSendClerk)
        m_bShowTables = m_objThisEcr.GetFlag2(cECRRec.eFlags2.VerifoneSendSessionDescriptor)
        m_bShowTabs = m_objThisEcr.GetFlag2(cECRRec.eFlags2.VerifoneSendTabs)
        m_szLocation = cGlobalOptions.GetOption.LocationCode
        m_bOnlyShowBillPrinted = m_objThisEcr.GetFlag2(cECRRec.eFlags2.VerifoneOnlyShowBillPrinted)
    End Sub

    ''' <summary>
    ''' Runs on the listen thread. It blocks for each connection, builds a cSession from the cached
    ''' settings, wires its events to this class, aborts any older session from the same IP,
    ''' registers the new one and starts it.
    ''' </summary>
    Private Sub DoListen()
        Dim objClient As TcpClient = Nothing
        Try
            While m_bServerRunning
                Try
                    ' An accept failure while the server is still running is logged and the loop
                    ' waits again. After Close has cleared m_bServerRunning, the failure ends the
                    ' loop.
                    objClient = m_objListener.AcceptTcpClient()
                Catch ex As Exception
                    cLog.Log(m_szAppPath, m_eLogID, "Communication AcceptTcpClient EX: " + ex.Message)
                    If m_bServerRunning = False Then
                        objClient = Nothing
                        Exit While
                    End If
                    objClient = Nothing
                End Try
                If objClient IsNot Nothing Then
                    If objClient.Client IsNot Nothing Then
                        cLog.Log(m_szAppPath, m_eLogID, "Communication Started On Port: " + m_iPortNo.ToString + " Device: " + objClient.Client.RemoteEndPoint.ToString)
                        ' The business date and ECR number are read from the ECR record at connect
                        ' time, so each session keeps the values current when it connected.
                        Dim objSession As New cSession(m_szAppPath, objClient, m_bOnlyShowBillPrinted, m_bShowClerks, m_bShowTables, m_bShowTabs, m_objThisEcr.BusinessDate, m_szLocation, m_objThisEcr.EcrNo, m_szCurrencyCode, m_iCashMediaNo)
                        AddHandler objSession.OnPacketRecieved, AddressOf OnPacketRecieved
                        AddHandler objSession.OnTransactionResult, AddressOf OnTransactionResult
                        AddHandler objSession.OnSessionEnd, AddressOf OnSessionEnd
                        AddHandler objSession.OnTransactionLock, AddressOf OnTransactionLock
                        AddHandler objSession.OnSessionStart, AddressOf OnSessionStart
                        AddHandler objSession.OnDisconnectError, AddressOf OnDisconnectError

                        AddHandler objSession.OnPrepareSubTotal, AddressOf OnPrepareSubTotal
                        ' Older sessions from the same IP are collected and aborted under the
                        ' lock. Any exception while walking the table is swallowed so the new
                        ' connection is still served.
                        Dim arrSessions As New ArrayList()
                        SyncLock (m_objSessionLock)
                            Try
                                For Each objTmp As cSession In m_arrActiveSessions.Values
                                    If objTmp.ClientIP = objSession.ClientIP Then
                                        ' Located duplicate
                                        arrSessions.Add(objTmp)
                                        objTmp.Abort()
                                    End If
                                Next
                            Catch ex1 As Exception
                            End Try
                        End SyncLock
                        ' The collected sessions are aborted a second time outside the lock.
                        If arrSessions.Count > 0 Then
                            Try
                                For Each objTmp As cSession In arrSessions
                                    objTmp.Abort()
                                Next
                            Catch ex As Exception
                            End Try
                        End If
                        SyncLock (m_objSessionLock)
                            ' If the Key is already present, the existing entry is kept, but the
                            ' new session is still started below.
                            If m_arrActiveSessions.ContainsKey(objSession.Key) = False Then
                                m_arrActiveSessions.Add(objSession.Key, objSession)
                            End If
                        End SyncLock
                        Try
                            ' A start failure is only logged, and the session stays registered in
                            ' the table.
                            objSession.Start()
                        Catch ex As Exception
                            cLog.Log(m_szAppPath, m_eLogID, "Communication TcpSession EX: " + ex.Message)
                        End Try
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, "Communication Client.Client NULL")
                    End If
                Else
                    cLog.Log(m_szAppPath, m_eLogID, "Communication Client NULL")
                End If
            End While
        Catch objThreadAbort As ThreadAbortException
            ' Close stops this thread through cUtilities.ThreadAbort, which lands here, and only a
            ' log entry is written.
            cLog.Log(m_szAppPath, m_eLogID, "Communication ThreadAbort EX: " + objThreadAbort.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a Cancel message to each configured terminal that has an IP, before the listener
    ''' opens. Entries with an empty IP are skipped, and a null or empty device list does nothing.
    ''' </summary>
    Private Sub ResetDevices()
        Dim objEFTDevices As New cEFTDevices
        Dim arrDevices As ArrayList = objEFTDevices.FindDevices(cEFTDevices.eEFTSystem.Verifone_Engage5_Taste_Hosp)
        If arrDevices IsNot Nothing Then
            If arrDevices.Count > 0 Then
                For Each objRec As cEFTDeviceRec In arrDevices
                    If objRec.IP.Length > 0 Then
                        ' This session has no TcpClient and blank settings. It exists only so
                        ' SendNpasMessage can reach the IP set on the next line.
                        Dim objSess As New cSession(m_szAppPath, Nothing, False, False, False, False, DateTime.Now, m_szLocation, 0, "", 0)
                        objSess.ClientIP = objRec.IP
                        objSess.SendNpasMessage("Cancel", "", 5)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when a listener already exists, returning a result with no error. A constructor
    ''' or Listen failure is reported in m_bError and m_szError.
    ''' </summary>
    Public Function Start() As cStartServerResult
        Dim objResult As New cStartServerResult
        ResetDevices()

        If m_objListener Is Nothing Then
            ' A port below 1 is replaced by 20007 and stored back, so later calls use the same
            ' port.
            If m_iPortNo < 1 Then m_iPortNo = 20007
            Try
                m_objListener = New TcpListener(IPAddress.Any, m_iPortNo)
            Catch ex As Exception
                m_objListener = Nothing
                objResult.m_bError = True
                objResult.m_szError = ex.Message
            End Try
            If m_objListener IsNot Nothing Then
                m_objListener.Server.ReceiveBufferSize = 65530
                m_objListener.Server.SendBufferSize = 65530
                Try
                    m_objListener.Start()
                    m_bServerRunning = True
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = ex.Message
                    m_bServerRunning = False
                End Try
                If m_bServerRunning Then
                    m_objListenThread = New Thread(AddressOf DoListen)
                    m_objListenThread.Name = "VerifoneEngage TCP Listen Thread"
                    m_objListenThread.Priority = ThreadPriority.AboveNormal
                    Try
                        m_objListenThread.Start()
                    Catch ex As Exception
                        m_objListenThread = Nothing
                    End Try
                    ' If the thread could not start, Close releases the listener so that a later
                    ' Start can create a new one.
                    If m_objListenThread Is Nothing Then Close()
                Else
                    Close()
                End If
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Safe to call when nothing was started, because each part is checked for Nothing. The flag is
    ''' cleared before the thread is aborted and the listener stopped, so DoListen cannot pick up
    ''' another client in between.
    ''' </summary>
    Public Sub Close()
        m_bServerRunning = False
        SyncLock m_objSessionLock
            For Each objKeyPair As DictionaryEntry In m_arrActiveSessions
                Dim objTmp As cSession = objKeyPair.Value
                objTmp.Abort()
                objTmp.Close()
            Next
        End SyncLock

        If m_objListenThread IsNot Nothing Then
            cUtilities.ThreadAbort(m_objListenThread)
            m_objListenThread = Nothing
        End If

        If m_objListener IsNot Nothing Then
            Try
                m_objListener.Stop()
            Catch ex As Exception
            End Try
            m_objListener = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes the transaction to szFileNameForTrack and reads it back, trying up to five times. It
    ''' returns True as soon as a read succeeds. For example, if the first Serialize returns length
    ''' 0 and the second writes a file that deserializes, it returns True after two tries. A null
    ''' transaction returns False without trying. szModule is not used here.
    ''' </summary>
    Private Function SerializeWithVerify(ByVal szModule As String, ByVal objTrans As cTransaction, ByVal szFileNameForTrack As String, ByVal ClientIP As String) As Boolean
        Dim lLen As Long
        Dim szReason As String = String.Empty
        Dim bFailed As Boolean = False
        If objTrans IsNot Nothing Then
            Dim iTry As Integer = 1
            While iTry <= 5
                szReason = String.Empty
                lLen = objTrans.Serialize(szFileNameForTrack, szReason)
                If lLen >= 1 Then
                    Dim objTrack As cTransaction = cTransaction.Deserialize(szFileNameForTrack)
                    If objTrack IsNot Nothing Then
                        ' bFailed becomes True only when the file reads back, so the function
                        ' returns True on success.
                        bFailed = True
                        Exit While
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, ClientIP + " Deserialize Error On Verification Try = " + iTry.ToString)
                    End If
                Else
                    cLog.Log(m_szAppPath, m_eLogID, ClientIP + " Serialize Error " + szReason + " Len: " + lLen.ToString + " Try = " + iTry.ToString)
                End If
                iTry += 1
            End While
        Else
            cLog.Log(m_szAppPath, m_eLogID, ClientIP + " SerializeWithVerify NO TRANSACTION")
        End If
        If bFailed = False Then
            cLog.Log(m_szAppPath, m_eLogID, ClientIP + " SerializeWithVerify Returns FALSE")
        End If
        Return bFailed
    End Function

    ''' <summary>
    ''' Picks the clerk for subtotal work according to the ECR's bill manager setting. TrackOwner
    ''' uses the first clerk who sold an item on the tracking record. If that number is 0, the clerk
    ''' is not cached, or no record is given (as from OnPrepareSubTotal), it falls back to the
    ''' transaction's last active clerk, as every other setting does.
    ''' </summary>
    Private Function GetClerkForTrans(ByVal objTrans As cTransaction, ByVal objTrackRec As cTrackMasterRec, eLogID As cLog.eLogType) As cClerkRec
        Dim objClerk As cClerkRec = Nothing
        Dim objClerkFile As New cClerk
        Select Case m_eBillManagerClerkType
            Case cECRRec.eBillMgrClerkType.Last_Clerk
                cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objClerk = objTrans.LastActiveClerk
            Case cECRRec.eBillMgrClerkType.TrackOwner
                If objTrackRec IsNot Nothing Then
                    cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " + objTrackRec.m_lFirstClerkSoldItem.ToString)
                    If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                        objClerk = objClerkFile.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If objClerk Is Nothing Then
                            cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " + objTrackRec.m_lFirstClerkSoldItem.ToString)
                        End If
                    End If
                End If
            Case Else
        End Select
        If objClerk Is Nothing Then
            cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objClerk = objTrans.LastActiveClerk
        End If
        If objClerk IsNot Nothing Then
            cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " + objClerk.ClerkNumberAndName)
        Else
            cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        End If
        Return objClerk
    End Function


    ''' <summary>
    ''' Runs only while the transaction has no subtotal yet. It loads the tracking row whose ID
    ''' matches the bill, copies the bill's transaction position, applies subtotal adjustments and
    ''' keeps them, then writes the transaction back to the bill's file.
    ''' </summary>
    Public Sub OnTransactionLock(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        SyncLock (m_TrackUpdateLock)
            If args.m_objTransaction.DoneSubTotal = False Then
                Dim objTrack As New cTrackingMaster
                If objTrack.Open("Select * From " + objTrack.TableName + " Where ID=" + args.m_objBillRec.m_lID.ToString, False) = True Then
                    If objTrack.EOF = False Then
                        args.m_objTransaction.TransactionPos = args.m_objBillRec.m_iTransPos
                        Dim objTrackRec As New cTrackMasterRec()
                        objTrackRec.InitFromDatabase(objTrack)
                        PrepSubTotal(args.m_objTransaction, objTrackRec, False)
                        SerializeWithVerify("OnTrnsactionLock", args.m_objTransaction, args.m_objBillRec.m_szFileName, args.m_szClientIP)
                    End If
                End If
                ' Closed whether or not Open succeeded or found a row.
                objTrack.Close()
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Returns TotalToPay after the engine has applied the subtotal adjustments. Existing
    ''' adjustment lines are stripped first, so calling it again on the same transaction replaces
    ''' the adjustments instead of stacking them. With bRemoveAjustmentsAfterApply True, the
    ''' returned total includes the adjustments but the transaction is left without them.
    ''' </summary>
    Public Function PrepSubTotal(ByRef objTrans As cTransaction, objTrackRec As cTrackMasterRec, bRemoveAjustmentsAfterApply As Boolean) As Decimal
        Dim objKeyArgs As New PosLinkKeyEventArgs
        Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrackRec, m_eLogID)
        Dim objDefualtCurrency As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency)

        objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogID, Nothing, objDefualtCurrency.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
        m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objKeyArgs, True, False, True, True, m_eLogID)
        Dim dSubtotal As Decimal = objTrans.TotalToPay
        ' OnTransactionLock passes False so the adjusted transaction is what gets serialized.
        ' OnPrepareSubTotal passes True, so it only needs the figure.
        If bRemoveAjustmentsAfterApply Then
            objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogID, Nothing, objDefualtCurrency.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
        End If
        Return dSubtotal
    End Function


    ''' <summary>
    ''' With m_bAfterContinue set, the engine is run directly on the transaction. Earlier adjustment
    ''' lines are not stripped, the last two engine flags are False instead of True, and
    ''' args.m_dSubTotal is left unchanged. Otherwise the subtotal is computed through PrepSubTotal
    ''' and returned in args.m_dSubTotal, with the adjustments removed again.
    ''' </summary>
    Private Sub OnPrepareSubTotal(ByVal sender As Object, ByVal args As cSession.PacketArgs)
        If args.m_bAfterContinue = True Then
            Dim objKeyArgs As New PosLinkKeyEventArgs
            Dim objClerk As cClerkRec = GetClerkForTrans(args.m_objTransaction, Nothing, m_eLogID)
            m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, args.m_objTransaction, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objKeyArgs, True, False, False, False, m_eLogID)
        Else
            args.m_dSubTotal = PrepSubTotal(args.m_objTransaction, args.m_objTrackRec, True)
        End If
    End Sub

End Class
