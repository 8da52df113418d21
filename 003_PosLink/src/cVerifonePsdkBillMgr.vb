' Keeps pay-at-table card devices linked to a local client process and answers the messages that
' process sends back. Start opens a TCP listener on LISTEN_PORT_NO and a timer that every five
' seconds reloads the configured devices and adds or drops entries in m_arrPatDevices. For each
' unconnected entry the timer connects to port 29000 on the local machine, sends a status request
' and then a start request. Messages arriving on the listener are decoded as JSON in
' OnPacketsRecieved, turned into PatTransactionResult or subtotal events for the host, and
' answered with a JSON reply framed by STX and EOT. InIt must run before Start, because the timer
' and the replies use the app path, ECR record and currency it stores; StopServer ends the timer,
' sends an end request to each device and stops the listener.
Imports EposDatabase.cTransaction
Imports EposComms.cSimpleTCPClient
Imports System.Threading

''' <summary>
''' One instance owns the listener, the timer and the device table; the timer thread and StopServer
''' both touch the device table, so both hold SyncLock on m_arrPatDevices while doing so.
''' </summary>
Public Class cVerifonePsdkBillMgr

    Private WithEvents m_objProcess As frmChipAndPinProcess


    ''' <summary>
    ''' Folder passed to every log call and to the listener when it starts; set only by InIt.
    ''' </summary>
    Private m_szAppPath As String

    ''' <summary>
    ''' ECR record from InIt; its number and bill-manager cash media number go into each start
    ''' request, and it is handed to every cPsdkSession created for an enquiry.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec

    ''' <summary>
    ''' Copied from the ECR record's bill-manager display flags when InIt runs.
    ''' </summary>
    Private m_bShowClerks As Boolean
    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean

    ''' <summary>
    ''' Base currency code from InIt, sent as CurrencyCode in status, start and end requests.
    ''' </summary>
    Private m_szCurrencyCode As String = ""

    ''' <summary>
    ''' Listener for messages coming back from the local client; it is Nothing before Start and
    ''' after StopServer, and while it is Nothing the timer neither adds nor drops devices.
    ''' </summary>
    Private WithEvents m_objEFTConnectv3TransactionStatus As EposComms.cSimpleTCPServer
    ''' <summary>
    ''' Port the listener binds to; it is also sent as ListenPortNo in every outgoing request.
    ''' </summary>
    Private Const LISTEN_PORT_NO As Integer = 29002

    ''' <summary>The session type the SPI client is told to run (see cPsdkSession).</summary>
    Private Enum eMainMode
        ''' <summary>
        ''' Every request this class builds sends PayAtTable as MainMode.
        ''' </summary>
        PayAtTable = 0
        InStoreEnquiry = 1
        InStoreSaleRefund = 2
    End Enum

    ''' <summary>
    ''' Runs TimerCallbackProc on a pool thread, first after 10 ms and then every 5000 ms; created
    ''' by Start only when none exists and disposed by StopServer.
    ''' </summary>
    Private m_objDeviceTimer As System.Threading.Timer
    ''' <summary>
    ''' True between a successful Start and StopServer; a tick that finds it False leaves every
    ''' connection as it is.
    ''' </summary>
    Private m_bRunning As Boolean = False
    ''' <summary>
    ''' Set while a tick is running, so a tick that fires before the previous one ends returns at
    ''' once instead of working on the devices twice.
    ''' </summary>
    Private m_bInTimer As Boolean

    ''' <summary>
    ''' One configured device with its own TCP client to the local process; the timer replaces the
    ''' initial client with a framed one when it creates the entry.
    ''' </summary>
    Private Class PsdkDevice
        Public m_objDeviceRec As EposDatabase.cEFTDeviceRec

        Public m_objTransPort As New EposComms.cSimpleTCPClient

        ''' <summary>
        ''' Set by StopServer so that the first tick after a restart closes the port before
        ''' reconnecting; the tick clears it again.
        ''' </summary>
        Public m_bNeedReconnect As Boolean

    End Class

    ''' <summary>
    ''' Pay-at-table devices keyed by IP joined to the numeric comms type, so one IP with two comms
    ''' types gives two separate entries.
    ''' </summary>
    Private m_arrPatDevices As New Dictionary(Of String, PsdkDevice)

    ''' <summary>
    ''' Log channel for messages written by the packet handler, also passed inside each
    ''' PatTransactionResult.
    ''' </summary>
    Private m_eLogID As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.VerifonePsdkBillManager

    Private m_TrackUpdateLock As New Object

    ''' <summary>
    ''' Taken from the ECR record in InIt; decides how GetClerkForTrans picks a clerk.
    ''' </summary>
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType

    ''' <summary>
    ''' Result of Start: m_bError stays False and m_szError stays empty when the listener starts.
    ''' </summary>
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Raised on the listener's thread for each TransactionResult message; the reply then reads
    ''' TransactionComplete and ReceiptText from the same argument object, so values handlers leave
    ''' there reach the client.
    ''' </summary>
    Public Event OnTransactionResult(sender As Object, e As PosLink.PatTransactionResult)
    ''' <summary>
    ''' Raised from PrepareSubTotal while a cPsdkSession handles a pay-at-table enquiry.
    ''' </summary>
    Public Event OnPrepareSubtotal(sender As Object, ByRef e As PosLink.PatSubTotalArgs)

    ' from PsdkCommons.h
    Const ENQ As Integer = &H5
    Const ACK As Integer = &H6
    Const NAK As Integer = &H15
    ''' <summary>
    ''' STX opens and EOT closes every frame: in requests to the local client, in the listener's
    ''' setup and in each reply.
    ''' </summary>
    Const STX As Integer = &H2
    Const ETX As Integer = &H3
    Const EOT As Integer = &H4

    ''' <summary>
    ''' Passed to the timer as its state object and set at the end of each completed tick.
    ''' </summary>
    Dim autoEvent As New AutoResetEvent(False)

    ''' <summary>
    ''' Stores what later calls need: app path, ECR record, the three display flags, the clerk
    ''' choice and the base currency; call it before Start.
    ''' </summary>
    Public Sub InIt(ByVal szAppPath As String, ByVal objThisECR As EposDatabase.cECRRec, ByVal szBaseCurrency As String, ByVal iCashMediaNo As Integer,
                    ByVal iEFTMediaNo As Integer, ByVal bReceiptAlwaysOn As Boolean, ByVal bRecieptOn As Boolean, ByVal iBillManagerPrinterNo As Integer)

        m_szAppPath = szAppPath

        m_objThisEcr = objThisECR

        m_bShowClerks = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.BillManagerDisplayClerks)
        m_bShowTables = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.BillManagerDsiplayTables)
        m_bShowTabs = m_objThisEcr.GetFlag2(EposDatabase.cECRRec.eFlags2.BillManagerDisplayTabs)
        m_eBillManagerClerkType = m_objThisEcr.BillManagerClerkType

        m_szCurrencyCode = szBaseCurrency

    End Sub

    ''' <summary>
    ''' Shuts down in order: clearing m_bRunning and disposing the timer stops new ticks, then each
    ''' device is sent an end request with a 20 ms reply wait and closed, then the listener is
    ''' stopped.
    ''' </summary>
    Public Sub StopServer()

        m_bRunning = False

        If m_objDeviceTimer IsNot Nothing Then
            m_objDeviceTimer.Dispose()
            m_objDeviceTimer = Nothing
        End If

        ' Holding the device lock keeps this loop from running at the same time as a tick already
        ' in progress, since Dispose does not wait for a running callback to finish.
        SyncLock m_arrPatDevices
        For Each objPsdkDevice As PsdkDevice In m_arrPatDevices.Values
            SendDisconnect(objPsdkDevice, 20)
            objPsdkDevice.m_objTransPort.Close()
            ' Entries stay in the table marked for reconnect, so a later Start reuses them and its
            ' first tick closes each port before connecting afresh.
            objPsdkDevice.m_bNeedReconnect = True

        Next
        End SyncLock


        ' does the main server need to be stopped at the same time as the bill mgr?   I think not as once a moblile is connectwd then it stays connrcted for the life of the ePOS app.
        If m_objEFTConnectv3TransactionStatus IsNot Nothing Then
            m_objEFTConnectv3TransactionStatus.StopServer()
            m_objEFTConnectv3TransactionStatus = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Starts the listener and, only if that succeeds, sets m_bRunning and creates the device
    ''' timer; a failure returns m_bError True with the port number in the message and leaves no
    ''' timer started.
    ''' </summary>
    Public Function Start() As cStartServerResult


        Dim objResult As New cStartServerResult

        m_objEFTConnectv3TransactionStatus = New EposComms.cSimpleTCPServer

        If m_objEFTConnectv3TransactionStatus.StartServer(LISTEN_PORT_NO, m_szAppPath, True, EOT, STX, EposComms.cSimpleTCPServer.eEncodingMethod.eClearText) Then

            m_bRunning = True

            ' Calling Start again while a timer exists keeps that timer rather than adding a
            ' second one.
            If m_objDeviceTimer Is Nothing Then
                m_objDeviceTimer = New System.Threading.Timer(AddressOf Me.TimerCallbackProc,
                                                              autoEvent,
                                                              10,
                                                              5000)

            End If
        Else

            objResult.m_bError = True
            objResult.m_szError = "Failed To Start Server On Port " & LISTEN_PORT_NO.ToString()

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Each tick first reconciles the device table with the configured devices and then reconnects
    ''' any entry that is down, all under the device lock.
    ''' </summary>
    Private Sub TimerCallbackProc(ByVal stateInfo As Object)

        If Not m_bInTimer Then

            m_bInTimer = True

            If m_objEFTConnectv3TransactionStatus IsNot Nothing Then
                Dim bListening As Boolean = m_objEFTConnectv3TransactionStatus.IsListening
            End If

            Dim autoEvent As AutoResetEvent = DirectCast(stateInfo, AutoResetEvent)

            Dim objList As ArrayList

            ' Devices are read again on every tick, so a configuration change takes effect within
            ' about five seconds.
            objList = (New EposDatabase.cEFTDevices).FindDevices(EposDatabase.cEFTDevices.eEFTSystem.VeriFoneCtlsPsdk)

            SyncLock m_arrPatDevices
            Dim arrSeenKeys As New List(Of String)
            If objList.Count > 0 Then

                For Each objEFTRec As EposDatabase.cEFTDeviceRec In objList

                    If m_objEFTConnectv3TransactionStatus IsNot Nothing Then

                        ' Same key format as m_arrPatDevices; every listed device's key is
                        ' recorded whatever its mode, so the cleanup loop below drops only devices
                        ' that are no longer listed.
                        Dim szKey As String = objEFTRec.IP & ":" & CInt(objEFTRec.CommsType)
                        arrSeenKeys.Add(szKey)


                        ' A device in pay-at-table mode is added if its key is new; an entry that
                        ' already exists keeps the device record it was first created with.
                        If objEFTRec.EftMode = EposDatabase.cEFTDevices.eEftMode.PayAtTableMode Then

                            If Not m_arrPatDevices.ContainsKey(szKey) Then

                                Dim objPsdkDevice As New PsdkDevice

                                objPsdkDevice.m_objDeviceRec = objEFTRec

                                ' Uses the same STX and EOT frame markers and clear-text encoding
                                ' as the listener.
                                objPsdkDevice.m_objTransPort = New EposComms.cSimpleTCPClient

                                objPsdkDevice.m_objTransPort.StartMarker = STX
                                objPsdkDevice.m_objTransPort.EndMarker = EOT
                                objPsdkDevice.m_objTransPort.Encoding = EposComms.cSimpleTCPServer.eEncodingMethod.eClearText

                                m_arrPatDevices.Add(szKey, objPsdkDevice)

                            End If


                        Else

                            ' A listed device switched out of pay-at-table mode is sent an end
                            ' request with a 100 ms reply wait, closed and removed.
                            If m_arrPatDevices.ContainsKey(szKey) Then

                                Dim objPsdkDevice As PsdkDevice = m_arrPatDevices(szKey)

                                SendDisconnect(objPsdkDevice, 100)

                                objPsdkDevice.m_objTransPort.Close()

                                m_arrPatDevices.Remove(szKey)

                            End If

                        End If


                    End If

                Next

            End If

            ' Devices no longer configured are dropped
            If m_objEFTConnectv3TransactionStatus IsNot Nothing Then
                ' Iterates a copy of the keys because entries are removed inside the loop, and
                ' removing from a Dictionary while enumerating its live Keys collection throws.
                For Each szOldKey As String In New List(Of String)(m_arrPatDevices.Keys)
                    If Not arrSeenKeys.Contains(szOldKey) Then
                        SendDisconnect(m_arrPatDevices(szOldKey), 100)
                        m_arrPatDevices(szOldKey).m_objTransPort.Close()
                        m_arrPatDevices.Remove(szOldKey)
                    End If
                Next
            End If

            ' Handle my devices
            For Each objPsdkDevice As PsdkDevice In m_arrPatDevices.Values

                If m_bRunning Then

                    ' Forces a fresh connection for an entry that StopServer marked.
                    If objPsdkDevice.m_bNeedReconnect Then
                        objPsdkDevice.m_objTransPort.Close()
                        objPsdkDevice.m_bNeedReconnect = False
                    End If

                    ' Only unconnected entries are touched; a connected one is left alone until
                    ' its client no longer reports Connected.
                    If Not objPsdkDevice.m_objTransPort.Connected Then

                        objPsdkDevice.m_objTransPort.Close()

                        ' Every device connects to the same local process on port 29000; the
                        ' fields in each request, not the socket, say which terminal is meant.
                        If Not objPsdkDevice.m_objTransPort.Connect("127.0.0.1", 29000).m_bError Then

                            ' Do a get Status to test the connection
                            ' this will tell the app on start up if its running or not
                            ' so the app needs to call the given WorldPay device instance handle to connect to the Ngenico device


                            If SendStatus(objPsdkDevice, 100) Then

                                ' The start request goes out only after the status reply says
                                ' connected; if either step fails the port is closed, so the next
                                ' tick five seconds later repeats the whole sequence.
                                If Not StartPayAtTable(objPsdkDevice, 100) Then
                                    objPsdkDevice.m_objTransPort.Close()
                                End If

                            Else
                                objPsdkDevice.m_objTransPort.Close()
                            End If

                        End If

                    End If

                End If

            Next
            End SyncLock

            autoEvent.Set()

            ' Cleared only after the device lock is released, so the next tick can proceed.
            m_bInTimer = False

        End If


    End Sub

    ''' <summary>
    ''' Picks the clerk for a transaction: LastClerk uses the transaction's last active clerk,
    ''' TrackOwnerClerk looks up the track's first clerk in the cache, and any other setting, a zero
    ''' id or a cache miss falls back to the last active clerk. For example, TrackOwnerClerk with
    ''' m_lFirstClerkSoldItem 0 makes no lookup and returns the last active clerk. The result can
    ''' still be Nothing, which is logged.
    ''' </summary>
    Public Function GetClerkForTrans(ByVal objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal eLogID As EposDatabase.cLog.eLogType) As EposDatabase.cClerkRec


        Dim objClerk As EposDatabase.cClerkRec = Nothing


        Dim objClerkClass As New EposDatabase.cClerk()


        ' 0=use last clerk, 1= Use First Clerk

        Select Case m_eBillManagerClerkType

            Case EposDatabase.cECRRec.eBillMgrClerkType.LastClerk

                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")


                objClerk = objTrans.LastActiveClerk

            Case EposDatabase.cECRRec.eBillMgrClerkType.TrackOwnerClerk

                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & objTrackRec.m_lFirstClerkSoldItem)


                ' Ids of zero or less skip the cache lookup entirely.
                If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                    objClerk = objClerkClass.FindCache(objTrackRec.m_lFirstClerkSoldItem)

                    If objClerk Is Nothing Then

                        EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem)


                    End If

                End If

        End Select

        ' Shared fallback for every path that left objClerk empty.
        If objClerk Is Nothing Then

            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")


            objClerk = objTrans.LastActiveClerk

        End If

        If objClerk IsNot Nothing Then

            EposDatabase.cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " & objClerk.ClerkNumberAndName)


        Else

            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")


        End If

        Return objClerk

    End Function

    ''' <summary>
    ''' Handles one framed JSON message from the local client: every field is read up front, the
    ''' message type picks the reply fields, and the reply object is assigned to e.ReplyData framed
    ''' with STX and EOT.
    ''' </summary>
    Private Sub m_objEFTConnectv3TransactionStatus_OnPacketsRecieved(ByVal sender As Object, ByVal e As EposComms.cSimpleTCPServer.TCPServerEventArgs) Handles m_objEFTConnectv3TransactionStatus.OnPacketsRecieved

        Thread.Sleep(0)

        Dim objDecoder As New EposDatabase.cSimpleJSONRead(e.Message)

        ' The Message value is read as an instruction type; types without a case below are passed
        ' to SafeHandleSage.
        Dim iMessage As frmChipAndPinProcess.eInstructionType = objDecoder.GetInteger("Message")


        Dim szResult As String = String.Empty

        Dim szResponseMsg As String = objDecoder.GetString("ResponseMessage")

        Dim szItemData As String = objDecoder.GetString("ItemData")


        Dim szMessage1 As String = objDecoder.GetString("Message1")

        Dim szMessage2 As String = objDecoder.GetString("Message2")

        Dim szMessage3 As String = objDecoder.GetString("Message3")


        Dim szMessage4 As String = objDecoder.GetString("Message4")


        Dim eValueType As frmChipAndPinProcess.eSagePayGetValueType = objDecoder.GetInteger("ValueType")


        Dim iMaxValueLength As Integer = objDecoder.GetInteger("MaxValueLength")

        Dim iMinValueLength As Integer = objDecoder.GetInteger("MinValueLength")


        Dim szTerminalIP As String = objDecoder.GetString("TerminalIp")
        Dim iEftNo As Integer = objDecoder.GetInteger("EftNo")


        szResult &= "{"

        Select Case iMessage

            ' Progress notices only need an OK status in reply.
            Case frmChipAndPinProcess.eInstructionType.TransactionSent

                szResult &= EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.CardPresented

                szResult &= EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.PrintData

                szResult &= EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.DisplayMessage


                ' Joins the non-empty lines with CRLF; the reply is the same OK status as the
                ' other notices.
                Dim szDisplayMessage As String = String.Empty

                If szMessage1.Length > 0 Then
                    If szDisplayMessage.Length > 0 Then
                        szDisplayMessage &= vbCrLf
                    End If
                    szDisplayMessage &= szMessage1
                End If

                If szMessage2.Length > 0 Then
                    If szDisplayMessage.Length > 0 Then
                        szDisplayMessage &= vbCrLf
                    End If
                    szDisplayMessage &= szMessage2
                End If

                If szMessage3.Length > 0 Then
                    If szDisplayMessage.Length > 0 Then
                        szDisplayMessage &= vbCrLf
                    End If
                    szDisplayMessage &= szMessage3
                End If

                If szMessage4.Length > 0 Then
                    If szDisplayMessage.Length > 0 Then
                        szDisplayMessage &= vbCrLf
                    End If
                    szDisplayMessage &= szMessage4
                End If

                szResult &= EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.TransactionResult

                ' Masked card number: the first-six field is padded with asterisks to PanLength
                ' minus 4 and the last four are appended, so PanLength 16 and first six 123456
                ' give 123456****** plus the last four, 16 characters in all; with no length or no
                ' first digits the field stays as received.
                Dim szPanLast4Digits As String = objDecoder.GetString("PanFirst6Digits")

                If objDecoder.GetInteger("PanLength") > 0 AndAlso szPanLast4Digits.Length > 0 Then

                    szPanLast4Digits = szPanLast4Digits.PadRight((objDecoder.GetInteger("PanLength") - 4), "*"c)

                    szPanLast4Digits &= objDecoder.GetString("PanLast4Digits")

                End If

                ' Amounts arrive in minor units and are divided by 100, so a TransactionAmount of
                ' 1250 becomes 12.5; the scheme name is upper-cased, so debit becomes DEBIT.
                Dim objTransResult As New PatTransactionResult With {
                  .AppPath = m_szAppPath,
                  .LogId = m_eLogID,
                  .ReturnValue = objDecoder.GetBool("ReturnValue"),
                  .ResponseCode = objDecoder.GetLong("ResponseCode"),
                  .TotalAmount = objDecoder.GetInteger("TransactionAmount") / 100,
                  .CashBack = objDecoder.GetInteger("CashbackAmount") / 100,
                  .Gratuity = objDecoder.GetInteger("GratuityAmount") / 100,
                  .GUIShown = objDecoder.GetBool("guishown"),
                  .ResponseMsg = MakeResponseMsg(objDecoder),
                  .AuthCode = objDecoder.GetString("AuthorisationCode"),
                  .Token = objDecoder.GetString("Token"),
                  .TransRef = objDecoder.GetString("TransactionRefNo"),
                  .MaskedCardNo = szPanLast4Digits,
                  .CardType = objDecoder.GetString("SchemeName").ToUpper,
                  .MerchantId = objDecoder.GetString("MerchantId"),
                  .TerminalId = objDecoder.GetString("TerminalId"),
                  .TrackType = objDecoder.GetInteger("TrackType"),
                  .TrackOffset = objDecoder.GetLong("TrackOffset"),
                  .TransPos = objDecoder.GetInteger("TransPos"),
                  .IsCash = objDecoder.GetBool("IsCash"),
                  .PrinterType = EposDatabase.cPrinters.eNumPrinterModels.Vx520BT}

                ' Handlers run before the reply is built, so TransactionComplete and ReceiptText
                ' below hold whatever they left on objTransResult.
                RaiseEvent OnTransactionResult(Me, objTransResult)

                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "EFTConnectV3 Transaction OK: " & objTransResult.CardType & " Val: " & objTransResult.TotalAmount)

                szResult &= EposDatabase.cUtilities.AddJSONField("transactionComplete", objTransResult.TransactionComplete)
                ' Receipt text is sent Base64-encoded inside the JSON reply.
                szResult &= EposDatabase.cUtilities.AddJSONField("receiptText", EposDatabase.cUtilities.ToBase64String(objTransResult.ReceiptText), True, False)

            ' ReceiptData adds no field, so its reply is an empty object between the frame
            ' markers.
            Case frmChipAndPinProcess.eInstructionType.ReceiptData

            Case Else
                ' Fields for every other instruction type are appended inside the same braces.
                szResult &= SafeHandleSage(iMessage, eValueType, iMaxValueLength, iMinValueLength, szMessage1, szMessage2, szMessage3, szMessage4, szResponseMsg, szItemData, szTerminalIP, iEftNo)


        End Select

        szResult &= "}"

        ' Frames the reply with the same STX and EOT markers the listener was started with.
        e.ReplyData = Chr(STX) & szResult & Chr(EOT)

    End Sub

    ''' <summary>
    ''' Copies the session's subtotal arguments into a PatSubTotalArgs and raises OnPrepareSubtotal
    ''' with them.
    ''' </summary>
    Private Sub PrepareSubTotal(sender As Object, ByRef e As cPsdkSession.SubTotalEventArgs)

        Dim objSubtotalArgs As New PosLink.PatSubTotalArgs

        objSubtotalArgs.CurrentClerk = e.CurrentClerk
        objSubtotalArgs.Transaction = e.Transaction
        objSubtotalArgs.CurrentClerk = e.CurrentClerk
        objSubtotalArgs.CurrentEcr = e.CurrentEcr
        objSubtotalArgs.LogId = e.LogId
        objSubtotalArgs.objKeyEventArgs = e.objKeyEventArgs
        objSubtotalArgs.AppPath = e.AppPath

        RaiseEvent OnPrepareSubtotal(Me, objSubtotalArgs)


    End Sub

    ''' <summary>
    ''' Builds reply fields for instructions the packet handler does not handle itself: Message,
    ''' ItemData, ValueType, TerminalIP and EftNo are always echoed back, then each case adds its
    ''' own field. Types with no case here return only the echoed fields.
    ''' </summary>
    Private Function SafeHandleSage(ByVal iMessage As frmChipAndPinProcess.eInstructionType, ByVal eValueType As frmChipAndPinProcess.eSagePayGetValueType,
                                    ByVal iMaxValueLength As Integer, ByVal iMinValueLength As Integer, ByVal szMessage1 As String, ByVal szMessage2 As String,
                                    ByVal szMessage3 As String, ByVal szMessage4 As String, ByVal szRespomseMessage As String, ByVal szItemData As String,
                                    ByVal szTerminalIP As String, ByVal iEftNo As Integer) As String

        Dim szResponseVals As String = String.Empty

        szResponseVals &= EposDatabase.cUtilities.AddJSONField("Message", CInt(iMessage))
        szResponseVals &= EposDatabase.cUtilities.AddJSONField("ItemData", szItemData, True)
        szResponseVals &= EposDatabase.cUtilities.AddJSONField("ValueType", CInt(eValueType))
        szResponseVals &= EposDatabase.cUtilities.AddJSONField("TerminalIP", szTerminalIP, True)
        szResponseVals &= EposDatabase.cUtilities.AddJSONField("EftNo", iEftNo)


        Select Case iMessage


            Case frmChipAndPinProcess.eInstructionType.PATEnquiry

                ' A new session per enquiry, given this class's app path and ECR record; its
                ' PrepareSubTotal event is routed here only for the duration of
                ' HandlePayAtTableEnquiry and removed afterwards, so the session keeps no handler
                ' pointing at this instance.
                Dim objPsdkSession As New cPsdkSession(m_szAppPath, m_objThisEcr)

                AddHandler objPsdkSession.PrepareSubTotal, AddressOf PrepareSubTotal

                objPsdkSession.HandlePayAtTableEnquiry(szItemData, szRespomseMessage, szResponseVals)


                RemoveHandler objPsdkSession.PrepareSubTotal, AddressOf PrepareSubTotal

            Case frmChipAndPinProcess.eInstructionType.ShowButtonPrompt

                ' No prompt is shown; the reply always reports the first button.
                Dim eButtonSelected As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                szResponseVals &= EposDatabase.cUtilities.AddJSONField("ButtonResponse", CInt(eButtonSelected), False, False)

            Case frmChipAndPinProcess.eInstructionType.AskQuestion

                ' Concatenate the various messages if they have been set but they all don't have to be set

                Dim szQuestion As String = String.Empty

                If szMessage1.Length > 0 Then
                    If szQuestion.Length > 0 Then
                        szQuestion &= vbNewLine
                    End If
                    szQuestion &= szMessage1
                End If

                If szMessage2.Length > 0 Then
                    If szQuestion.Length > 0 Then
                        szQuestion &= vbNewLine
                    End If
                    szQuestion &= szMessage2
                End If

                If szMessage3.Length > 0 Then
                    If szQuestion.Length > 0 Then
                        szQuestion &= vbNewLine
                    End If
                    szQuestion &= szMessage3
                End If

                If szMessage4.Length > 0 Then
                    If szQuestion.Length > 0 Then
                        szQuestion &= vbNewLine
                    End If
                    szQuestion &= szMessage4
                End If

                ' The reply always answers yes, sent as the string form of True.
                Dim bYes As Boolean = True
                szResponseVals &= EposDatabase.cUtilities.AddJSONField("QuestionResponse", CStr(bYes), False, False)

            Case frmChipAndPinProcess.eInstructionType.GetValue


                Dim szMessage As String = String.Empty

                If szMessage1.Length > 0 Then
                    If szMessage.Length > 0 Then
                        szMessage &= ", "
                    End If
                    szMessage &= szMessage1
                End If

                If szMessage2.Length > 0 Then
                    If szMessage.Length > 0 Then
                        szMessage &= ", "
                    End If
                    szMessage &= szMessage2
                End If

                If szMessage3.Length > 0 Then
                    If szMessage.Length > 0 Then
                        szMessage &= ", "
                    End If
                    szMessage &= szMessage3
                End If

                If szMessage4.Length > 0 Then
                    If szMessage.Length > 0 Then
                        szMessage &= ", "
                    End If
                    szMessage &= szMessage4
                End If

                ' The entered value is sent empty for every value type.
                Dim szEnteredValue As String = String.Empty

                Select Case eValueType

                    Case frmChipAndPinProcess.eSagePayGetValueType.Numeric

                    Case frmChipAndPinProcess.eSagePayGetValueType.AlphaNumeric

                    Case frmChipAndPinProcess.eSagePayGetValueType.Currency

                End Select

                szResponseVals &= EposDatabase.cUtilities.AddJSONField("EnterdValue", szEnteredValue, True, False)

        End Select

        Return szResponseVals


    End Function

    ''' <summary>
    ''' Joins ResponseMessage1 to 4 with CRLF. The first is always used even when empty, and later
    ''' ones only when non-empty, so A, empty, C, empty gives A CRLF C, while empty, B gives a
    ''' leading CRLF before B.
    ''' </summary>
    Private Function MakeResponseMsg(ByVal objDecoder As EposDatabase.cSimpleJSONRead) As String

        ' Concatenate the various messages if they have been set but they all don't have to be set

        Dim szMessage1 As String = objDecoder.GetString("ResponseMessage1")

        Dim szMessage2 As String = objDecoder.GetString("ResponseMessage2")

        Dim szMessage3 As String = objDecoder.GetString("ResponseMessage3")


        Dim szMessage4 As String = objDecoder.GetString("ResponseMessage4")


        Dim szResponseMsg As String = szMessage1

        If szMessage2.Length > 0 Then
            szResponseMsg &= vbCrLf & szMessage2
        End If

        If szMessage3.Length > 0 Then
            szResponseMsg &= vbCrLf & szMessage3
        End If

        If szMessage4.Length > 0 Then
            szResponseMsg &= vbCrLf & szMessage4
        End If

        Return szResponseMsg

    End Function

    ' just update the MainMode bfor eevery PAT transaction
    Private Function StartPayAtTable(ByVal objPsdkDevice As PsdkDevice, ByVal iReplyTimeout As Integer) As Boolean

        ' Sends the startpayattable request for one device over its connected client and returns
        ' the isrunning flag from the reply; any reply error code other than NoError returns
        ' False.
        Dim szSendString As String = String.Empty

        szSendString &= Chr(STX)

        szSendString &= "{"

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftType", objPsdkDevice.m_objDeviceRec.m_eEftSystem)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalIP", objPsdkDevice.m_objDeviceRec.IP, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("EftNo", objPsdkDevice.m_objDeviceRec.m_EFTNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("InstanceId", objPsdkDevice.m_objDeviceRec.WorldPayInstanceNo)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalPort", objPsdkDevice.m_objDeviceRec.PortNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("ClientID", objPsdkDevice.m_objDeviceRec.UserID, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("Password", objPsdkDevice.m_objDeviceRec.PIN, True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("messagetype", "startpayattable", True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CashMediaNo", m_objThisEcr.BillManagerCashMediaNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPsdkDevice.m_objDeviceRec.m_bPromptForGratuityOnPED)

        szSendString &= EposDatabase.cUtilities.AddJSONField("TillNumber", m_objThisEcr.EcrNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPsdkDevice.m_objDeviceRec.EftMode))

        szSendString &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO)


        szSendString &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPsdkDevice.m_objDeviceRec.m_eEftPrinting))

        ' This is used to tell the SPI client the session type to use
        ' see cPsdkSession
        ' 0 = pay at table from billManagerapp
        ' 1 = enquiry from in storer from POS
        ' 2  = EFTPOs sale/refund from in store pos
        szSendString &= EposDatabase.cUtilities.AddJSONField("MainMode", eMainMode.PayAtTable, , True)
        ' Next 2 lines not used, but needeed for param count to be correct on app sice
        szSendString &= EposDatabase.cUtilities.AddJSONField("ReferenceText", "", True, False)

        szSendString &= "}"

        szSendString &= Chr(EOT)

        Dim bPayAtTableMode As Boolean

        ' Always do Pay at table mode first as Verifone treats a see only screeen as a normal screen
        Dim objConnectResult As cGetPacketResult

        ' This will connect to the java application
        objConnectResult = objPsdkDevice.m_objTransPort.SendAndGetReply(szSendString, iReplyTimeout)

        If objConnectResult.m_eErrorCode = eErrorCode.NoError Then

            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objConnectResult.DataNoCR)

            bPayAtTableMode = objDecoder.GetBool("isrunning")

        End If

        Return bPayAtTableMode

    End Function

    ''' <summary>
    ''' Sends a status request carrying the device's comms, receipt and prompt settings and returns
    ''' the connected flag from the reply; any error code other than NoError returns False. The
    ''' timer sends the start request only when this returns True.
    ''' </summary>
    Private Function SendStatus(ByVal objPsdkDevice As PsdkDevice, ByVal iReplyTimeout As Integer) As Boolean

        Dim szSendString As String = String.Empty

        szSendString &= Chr(STX)

        szSendString &= "{"

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftType", objPsdkDevice.m_objDeviceRec.m_eEftSystem)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalIP", objPsdkDevice.m_objDeviceRec.IP, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("EftNo", objPsdkDevice.m_objDeviceRec.m_EFTNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("InstanceId", objPsdkDevice.m_objDeviceRec.WorldPayInstanceNo)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalPort", objPsdkDevice.m_objDeviceRec.PortNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CommsType", CInt(objPsdkDevice.m_objDeviceRec.CommsType))
        szSendString &= EposDatabase.cUtilities.AddJSONField("ComPort", objPsdkDevice.m_objDeviceRec.m_iComPort)
        szSendString &= EposDatabase.cUtilities.AddJSONField("BaudRate", objPsdkDevice.m_objDeviceRec.m_iBaudRate)


        ' MerchantID is always sent empty.
        szSendString &= EposDatabase.cUtilities.AddJSONField("MerchantID", "", True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("ClientID", objPsdkDevice.m_objDeviceRec.UserID, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("Password", objPsdkDevice.m_objDeviceRec.PIN, True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CustomerReceipt", objPsdkDevice.m_objDeviceRec.PromptForEFTCustomerReceipt)
        szSendString &= EposDatabase.cUtilities.AddJSONField("MerchantReceipt", objPsdkDevice.m_objDeviceRec.PromptForEFTMerchantReceipt)
        szSendString &= EposDatabase.cUtilities.AddJSONField("PromptForCashBack", objPsdkDevice.m_objDeviceRec.PromptForCashBack)
        szSendString &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPsdkDevice.m_objDeviceRec.m_bPromptForGratuityOnPED)

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPsdkDevice.m_objDeviceRec.EftMode))
        szSendString &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO)

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPsdkDevice.m_objDeviceRec.m_eEftPrinting))


        ' This is used to tell the SPI client the session type to use
        ' see cPsdkSession
        ' 0 = pay at table from billManagerapp
        ' 1 = enquiry from in storer from POS
        ' 2  = EFTPOs sale/refund from in store pos
        szSendString &= EposDatabase.cUtilities.AddJSONField("MainMode", eMainMode.PayAtTable, , True)


        szSendString &= EposDatabase.cUtilities.AddJSONField("messagetype", "status", True, False)


        szSendString &= "}"

        szSendString &= Chr(EOT)

        Dim bConnected As Boolean


        ' Always do Pay at table mode first as Verifone treats a see only screeen as a normal screen
        Dim objConnectResult As cGetPacketResult

        objConnectResult = objPsdkDevice.m_objTransPort.SendAndGetReply(szSendString, iReplyTimeout)

        If objConnectResult.m_eErrorCode = eErrorCode.NoError Then

            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objConnectResult.DataNoCR)

            bConnected = objDecoder.GetBool("connected")

        End If

        Return bConnected


    End Function

    ''' <summary>
    ''' Sends endpayattable for one device with the same fields as a status request and returns
    ''' False whatever the reply; callers use it only to tell the local client the device is ending.
    ''' </summary>
    Private Function SendDisconnect(ByVal objPsdkDevice As PsdkDevice, ByVal iReplyTimeout As Integer) As Boolean

        Dim szSendString As String = String.Empty

        szSendString &= Chr(STX)

        szSendString &= "{"

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftType", objPsdkDevice.m_objDeviceRec.m_eEftSystem)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalIP", objPsdkDevice.m_objDeviceRec.IP, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("EftNo", objPsdkDevice.m_objDeviceRec.m_EFTNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("InstanceId", objPsdkDevice.m_objDeviceRec.WorldPayInstanceNo)
        szSendString &= EposDatabase.cUtilities.AddJSONField("TerminalPort", objPsdkDevice.m_objDeviceRec.PortNo)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CommsType", CInt(objPsdkDevice.m_objDeviceRec.CommsType))
        szSendString &= EposDatabase.cUtilities.AddJSONField("ComPort", objPsdkDevice.m_objDeviceRec.m_iComPort)
        szSendString &= EposDatabase.cUtilities.AddJSONField("BaudRate", objPsdkDevice.m_objDeviceRec.m_iBaudRate)

        szSendString &= EposDatabase.cUtilities.AddJSONField("MerchantID", "", True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("ClientID", objPsdkDevice.m_objDeviceRec.UserID, True)
        szSendString &= EposDatabase.cUtilities.AddJSONField("Password", objPsdkDevice.m_objDeviceRec.PIN, True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("CustomerReceipt", objPsdkDevice.m_objDeviceRec.PromptForEFTCustomerReceipt)
        szSendString &= EposDatabase.cUtilities.AddJSONField("MerchantReceipt", objPsdkDevice.m_objDeviceRec.PromptForEFTMerchantReceipt)
        szSendString &= EposDatabase.cUtilities.AddJSONField("PromptForCashBack", objPsdkDevice.m_objDeviceRec.PromptForCashBack)
        szSendString &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPsdkDevice.m_objDeviceRec.m_bPromptForGratuityOnPED)

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPsdkDevice.m_objDeviceRec.EftMode))
        szSendString &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO)

        szSendString &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPsdkDevice.m_objDeviceRec.m_eEftPrinting))

        szSendString &= EposDatabase.cUtilities.AddJSONField("MainMode", eMainMode.PayAtTable, , True)

        szSendString &= EposDatabase.cUtilities.AddJSONField("messagetype", "endpayattable", True, False)


        szSendString &= "}"

        szSendString &= Chr(EOT)


        ' Always do Pay at table mode first as Verifone treats a see only screeen as a normal screen
        Dim objConnectResult As cGetPacketResult

        ' Waits up to iReplyTimeout for a reply: 20 ms from StopServer, 100 ms from the timer.
        objConnectResult = objPsdkDevice.m_objTransPort.SendAndGetReply(szSendString, iReplyTimeout)

        If objConnectResult.m_eErrorCode = eErrorCode.NoError Then

            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objConnectResult.DataNoCR)

        End If

        Return False


    End Function

End Class
