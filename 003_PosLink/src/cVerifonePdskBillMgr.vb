Imports System.Threading
Imports EposDatabase.cEFTDevices

Public Class cVerifonePdskBillMgr
    Private Class PdskDevice
        Public m_objDeviceRec As EposDatabase.cEFTDeviceRec
        Public m_objTransPort As EposComms.cSimpleTCPClient
        Public m_bNeedReconnect As Boolean

        Public Sub New()
            ' The timer does not rely on this client: before storing a new device it assigns a
            ' fresh client whose STX and EOT markers are set.
            m_objTransPort = New EposComms.cSimpleTCPClient
        End Sub
    End Class

    Private WithEvents m_objProcess As frmChipAndPinProcess
    Private m_szAppPath As String
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_bShowClerks As Boolean
    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean
    ''' <summary>
    ''' Sent as CurrencyCode in the status, startpayattable and endpayattable messages. It stays
    ''' empty until InIt sets it.
    ''' </summary>
    Private m_szCurrencyCode As String = ""
    ''' <summary>
    ''' Created anew by each Start and set to Nothing by StopServer. WithEvents wires its
    ''' OnPacketsRecieved to the parser below. While it is Nothing, the timer neither adds nor
    ''' removes devices, but it still reconnects the ones already held if m_bRunning is set.
    ''' </summary>
    Private WithEvents m_objEFTConnectv3TransactionStatus As EposComms.cSimpleTCPServer
    ''' <summary>
    ''' Created only when none exists, so repeated Start calls never stack timers. StopServer
    ''' disposes it and clears it.
    ''' </summary>
    Private m_objDeviceTimer As System.Threading.Timer
    ''' <summary>
    ''' Set only after the listener starts successfully. StopServer clears it first, so a tick that
    ''' is already looping stops reconnecting devices.
    ''' </summary>
    Private m_bRunning As Boolean = False
    ''' <summary>
    ''' Re-entry guard. A tick that finds the previous tick still working returns at once, without
    ''' signalling autoEvent.
    ''' </summary>
    Private m_bInTimer As Boolean
    ''' <summary>
    ''' Active devices keyed by IP and CommsType joined by a colon. Reads and writes happen inside
    ''' SyncLock on this dictionary, both in the timer and in StopServer.
    ''' </summary>
    Private m_arrPatDevices As New Dictionary(Of String, PdskDevice)
    ''' <summary>
    ''' Log channel for this class's own entries. It is also copied into every PatTransactionResult
    ''' as LogId.
    ''' </summary>
    Private m_eLogID As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.PoleDisplay_Bill_Manager
    Private m_TrackUpdateLock As Object = New Object()
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType
    ''' <summary>
    ''' Raised synchronously on the listener's packet-handling path for each TransactionResult
    ''' message. The reply is built after handlers return and reads TransactionComplete and
    ''' ReceiptText from the same object, so whatever handlers set there reaches the terminal.
    ''' </summary>
    Public Event OnTransactionResult(ByVal sender As Object, ByVal e As PatTransactionResult)
    Private Const ENQ As Integer = &H5
    Private Const ACK As Integer = &H6
    Private Const NAK As Integer = &H15
    ''' <summary>
    ''' STX opens and EOT closes every framed message, both for the listener and for each device's
    ''' client.
    ''' </summary>
    Private Const STX As Integer = &H2
    Private Const ETX As Integer = &H3
    Private Const EOT As Integer = &H4
    ''' <summary>
    ''' Passed to the timer as its state object and set at the end of each full tick.
    ''' </summary>
    Private autoEvent As New AutoResetEvent(False)
    ''' <summary>
    ''' The listener's port. It is also sent as ListenPortNo in every outgoing device message.
    ''' </summary>
    Private Const LISTEN_PORT_NO As Integer = 29002
    '-------------------------------------------------------------------------------
    Public Sub InIt(ByVal szAppPath As String, ByVal objThisECR As EposDatabase.cECRRec, ByVal szBaseCurrency As String, ByVal iCashMediaNo As Integer, ByVal iEFTMediaNo As Integer, ByVal bReceiptAlwaysOn As Boolean, ByVal bRecieptOn As Boolean, ByVal iBillManagerPrinterNo As Integer)
        ' Only stores settings and opens nothing. It must run before Start, because the timer's
        ' messages read m_objThisEcr and m_szCurrencyCode, and Start passes m_szAppPath to the
        ' listener.
        m_szAppPath = szAppPath
        m_objThisEcr = objThisECR
        m_bShowClerks = m_objThisEcr.Flag2(EposDatabase.cECRRec.eFlags2.BillMgrSeparateTranData)
        m_bShowTables = m_objThisEcr.Flag2(EposDatabase.cECRRec.eFlags2.BillMgrShowTillBillsAsTables)
        m_bShowTabs = m_objThisEcr.Flag2(EposDatabase.cECRRec.eFlags2.BillMgrShowTillBillsAsTabs)
        ' Chooses which branch GetClerkForTrans takes.
        m_eBillManagerClerkType = m_objThisEcr.BillManagerClerkType
        m_szCurrencyCode = szBaseCurrency
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub StopServer()
        ' Cleared before anything else so that a tick already inside its device loop skips
        ' reconnecting the devices it has not reached yet.
        m_bRunning = False
        If Not m_objDeviceTimer Is Nothing Then
            ' Disposing stops further callbacks. A callback that is already running can still
            ' finish, which the dictionary lock below waits for.
            m_objDeviceTimer.Dispose()
            m_objDeviceTimer = Nothing
        End If

        ' Taking the dictionary lock blocks until any running tick has finished with the devices.
        SyncLock m_arrPatDevices
            For Each objActiveDevice In m_arrPatDevices.Values
                ' Sends endpayattable with a 100 ms reply timeout. The port is closed whether or
                ' not a reply comes.
                SendDisconnect(objActiveDevice, 100)
                objActiveDevice.m_objTransPort.Close()
                ' Devices stay in the dictionary. If Start runs again, the first tick closes each
                ' flagged client and reconnects it.
                objActiveDevice.m_bNeedReconnect = True
            Next
        End SyncLock

        ' The listener is stopped only after every device has been told to end pay-at-table.
        If Not m_objEFTConnectv3TransactionStatus Is Nothing Then
            m_objEFTConnectv3TransactionStatus.StopServer()
            m_objEFTConnectv3TransactionStatus = Nothing
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Public Function Start() As cStartServerResult
        ' A result with m_bError False and an empty m_szError means the listener started.
        Dim objResult As New cStartServerResult
        m_objEFTConnectv3TransactionStatus = New EposComms.cSimpleTCPServer()
        ' The listener is given the same EOT and STX framing bytes the device clients use.
        If m_objEFTConnectv3TransactionStatus.StartServer(LISTEN_PORT_NO, m_szAppPath, True, EOT, STX) = True Then
            m_bRunning = True
            If m_objDeviceTimer Is Nothing Then
                ' First tick after 10 ms, then one every 5000 ms. autoEvent travels as the
                ' callback state.
                m_objDeviceTimer = New Threading.Timer(New TimerCallback(AddressOf TimerCallbackProc), autoEvent, 10, 5000)
            End If
        Else
            ' On failure the timer is not created and m_bRunning is not set, so no devices are
            ' connected.
            objResult.m_bError = True
            objResult.m_szError = "Failed To Start Server On Port " + LISTEN_PORT_NO.ToString
        End If
        Return objResult
    End Function
    '-------------------------------------------------------------------------------
    Private Sub TimerCallbackProc(ByVal stateInfo As Object)
        If m_bInTimer Then Return

        m_bInTimer = True
        If Not m_objEFTConnectv3TransactionStatus Is Nothing Then
            Dim bListening As Boolean = m_objEFTConnectv3TransactionStatus.IsListening
        End If

        ' The state is the autoEvent that Start passed to the timer.
        Dim signal As AutoResetEvent = CType(stateInfo, AutoResetEvent)
        ' The whole reconciliation and reconnection runs under this lock. Slow connects or replies
        ' therefore delay StopServer until the tick ends.
        SyncLock m_arrPatDevices
        ' Keys seen in this pass. Any dictionary entry not among them is removed further down.
        Dim arrSeenKeys As New List(Of String)
        Dim objEftDevices As New EposDatabase.cEFTDevices
        ' The records are reread on every tick, so a configuration change takes effect within
        ' about one timer period.
        Dim objEFTDeviceArray As ArrayList = objEftDevices.FindDevices(EposDatabase.cEFTDevices.eEFTSystem.eDeviceVerifonePayAtTable)
        If objEFTDeviceArray.Count > 0 Then
            For Each objEftRec As EposDatabase.cEFTDeviceRec In objEFTDeviceArray
                ' With no listener, no keys are recorded and nothing is added or removed in this
                ' loop.
                If Not m_objEFTConnectv3TransactionStatus Is Nothing Then
                    'now check if server active existing
                    Dim szKey As String = objEftRec.IP + ":" + CStr(objEftRec.CommsType)
                    arrSeenKeys.Add(szKey)
                    ' Only records in ServerActive mode are kept as active devices.
                    If objEftRec.EftMode = EposDatabase.cEFTDevices.eEftMode.ServerActive Then
                        If Not m_arrPatDevices.ContainsKey(szKey) Then
                            'add device to active devices
                            Dim objNewPdsk As New PdskDevice
                            objNewPdsk.m_objDeviceRec = objEftRec
                            objNewPdsk.m_objTransPort = New EposComms.cSimpleTCPClient
                            objNewPdsk.m_objTransPort.StartMarker = STX
                            objNewPdsk.m_objTransPort.EndMarker = EOT
                            ' The new device is not connected yet. The loop at the end of this
                            ' tick tries to connect it.
                            m_arrPatDevices.Add(szKey, objNewPdsk)
                        End If
                    Else
                        'in not a server active mode we shouldn't exist
                        If m_arrPatDevices.ContainsKey(szKey) Then
                            Dim objDevice As PdskDevice = m_arrPatDevices(szKey)
                            SendDisconnect(objDevice, 100)
                            objDevice.m_objTransPort.Close()
                            m_arrPatDevices.Remove(szKey)
                        End If
                    End If
                End If
            Next
        End If
        If Not m_objEFTConnectv3TransactionStatus Is Nothing Then
            'devices no longer configured shouldn't exist
            For Each szOldKey As String In New List(Of String)(m_arrPatDevices.Keys)
                ' For example, a device whose record was deleted is no longer among the seen keys,
                ' so it is ended and removed.
                If Not arrSeenKeys.Contains(szOldKey) Then
                    Dim objOldDevice As PdskDevice = m_arrPatDevices(szOldKey)
                    SendDisconnect(objOldDevice, 100)
                    objOldDevice.m_objTransPort.Close()
                    m_arrPatDevices.Remove(szOldKey)
                End If
            Next
        End If
        For Each objActiveDevice In m_arrPatDevices.Values
            If m_bRunning Then
                ' The flag is set by StopServer. It is cleared here after the close, so the
                ' reconnect happens once.
                If objActiveDevice.m_bNeedReconnect Then
                    objActiveDevice.m_objTransPort.Close()
                    objActiveDevice.m_bNeedReconnect = False
                End If
                ' Reconnect sequence: close, connect, then status must answer connected=true, then
                ' startpayattable must answer isrunning=true. Any failure leaves the client
                ' closed, and the next tick tries again.
                If Not objActiveDevice.m_objTransPort.Connected Then
                    objActiveDevice.m_objTransPort.Close()
                    ' Every device connects to the same local endpoint. Its own IP, port, EftNo
                    ' and credentials travel inside the JSON messages.
                    Dim objConResult As EposComms.cSimpleTCPClient.cConnectResult = objActiveDevice.m_objTransPort.Connect("127.0.0.1", 29000)
                    If Not objConResult.m_bError Then
                        ' Each step waits at most 100 ms for its reply.
                        If SendStatus(objActiveDevice, 100) Then
                            If StartPayAtTable(objActiveDevice, 100) = False Then
                                objActiveDevice.m_objTransPort.Close()
                            End If
                        Else
                            objActiveDevice.m_objTransPort.Close()
                        End If
                    End If
                End If
            End If
        Next
        End SyncLock
        ' The signal is set only after the lock is released, and only for ticks that got past the
        ' re-entry guard.
        signal.Set()
        m_bInTimer = False
    End Sub
    '-------------------------------------------------------------------------------
    Public Function GetClerkForTrans(ByVal objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal eLogID As EposDatabase.cLog.eLogType) As EposDatabase.cClerkRec
        ' Picks a clerk according to m_eBillManagerClerkType. Whenever that gives Nothing, it
        ' falls back to objTrans.LastActiveClerk. For example, TrackOwner with
        ' m_lFirstClerkSoldItem 0 skips the lookup and ends on the last active clerk. The result
        ' can still be Nothing if the transaction has no last active clerk. Logging goes to the
        ' eLogID argument, not m_eLogID.
        Dim objReturnClerk As EposDatabase.cClerkRec = Nothing
        Dim objClerk As New EposDatabase.cClerk

        Select Case m_eBillManagerClerkType
            Case EposDatabase.cECRRec.eBillMgrClerkType.LastClerk
                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objReturnClerk = objTrans.LastActiveClerk

            Case EposDatabase.cECRRec.eBillMgrClerkType.TrackOwner
                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & objTrackRec.m_lFirstClerkSoldItem)
                ' Only a positive clerk ID is looked up in the clerk cache. A missing cache entry
                ' is logged and then handled by the fallback below.
                If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                    objReturnClerk = objClerk.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                    If objReturnClerk Is Nothing Then
                        EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem)
                    End If
                End If

        End Select
        ' Also covers any clerk type with no Case above.
        If objReturnClerk Is Nothing Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objReturnClerk = objTrans.LastActiveClerk
        End If
        If Not objReturnClerk Is Nothing Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " + objReturnClerk.ClerkNumberAndName)
        Else
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        End If
        Return objReturnClerk
    End Function
    'incoming command parser
    Private Sub m_objEFTConnectv3TransactionStatus_OnPacketsRecieved(sender As Object, e As EposComms.cSimpleTCPServer.TCPServerEventArgs) Handles m_objEFTConnectv3TransactionStatus.OnPacketsRecieved
        System.Threading.Thread.Sleep(0) 'give up time so other ready threads can run
        ' Every field is read up front. Each branch then uses only the fields that belong to its
        ' message.
        Dim objDecoder As New EposDatabase.cSimpleJSONRead(e.Message)
        Dim iMessage As Integer = objDecoder.GetInteger("Message")
        Dim szReply As String = String.Empty

        Dim szResponseMessage As String = objDecoder.GetString("ResponseMessage")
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

        ' The reply is a JSON object built by appending fields. Each branch adds its own fields
        ' between the opening and closing brace.
        szReply += "{"
        Select Case iMessage
            ' Plain acknowledgements: the reply carries only status OK.
            Case frmChipAndPinProcess.eInstructionType.TransactionSent
                szReply += EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)
            Case frmChipAndPinProcess.eInstructionType.CardPresented
                szReply += EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)
            Case frmChipAndPinProcess.eInstructionType.ReceiptData
            Case frmChipAndPinProcess.eInstructionType.PrintData
                szReply += EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.DisplayMessage
                Dim szMsg As String = String.Empty
                If szMessage1.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage1
                End If
                If szMessage2.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage2
                End If
                If szMessage3.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage3
                End If
                If szMessage4.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage4
                End If
                szReply += EposDatabase.cUtilities.AddJSONField("status", "OK", True, False)

            Case frmChipAndPinProcess.eInstructionType.TransactionResult
                ' Builds a masked PAN. With first digits "412345", PanLength 16 and last digits
                ' "6789", PadRight to 12 gives "412345******", and appending the last four gives
                ' "412345******6789". If PanLength or the first digits are absent, the value stays
                ' as received and the last four are not appended.
                Dim szCardPan As String = objDecoder.GetString("PanFirst6Digits")
                If objDecoder.GetInteger("PanLength") > 0 AndAlso szCardPan.Length > 0 Then
                    szCardPan = szCardPan.PadRight(objDecoder.GetInteger("PanLength") - 4, "*"c)
                    szCardPan += objDecoder.GetString("PanLast4Digits")
                End If

                Dim objResult As New PatTransactionResult
                objResult.AppPath = m_szAppPath
                objResult.LogId = m_eLogID
                objResult.ReturnValue = objDecoder.GetBool("ReturnValue")
                objResult.ResponseCode = objDecoder.GetLong("ResponseCode")
                ' Amounts arrive in minor units. VB's / gives a Double, so 1250 becomes 12.5.
                objResult.TotalAmount = objDecoder.GetInteger("TransactionAmount") / 100
                objResult.CashBack = objDecoder.GetInteger("CashbackAmount") / 100
                objResult.Gratuity = objDecoder.GetInteger("GratuityAmount") / 100
                objResult.GUIShown = objDecoder.GetBool("guishown")
                objResult.ResponseMsg = MakeResponseMsg(objDecoder)
                objResult.AuthCode = objDecoder.GetString("AuthorisationCode")
                objResult.Token = objDecoder.GetString("Token")
                objResult.TransRef = objDecoder.GetString("TransactionRefNo")
                objResult.MaskedCardNo = szCardPan
                objResult.CardType = objDecoder.GetString("SchemeName").ToUpper
                objResult.MerchantId = objDecoder.GetString("MerchantId")
                objResult.TerminalId = objDecoder.GetString("TerminalId")
                objResult.TrackType = objDecoder.GetInteger("TrackType")
                objResult.TrackOffset = objDecoder.GetLong("TrackOffset")
                objResult.TransPos = objDecoder.GetInteger("TransPos")
                objResult.IsCash = objDecoder.GetBool("IsCash")
                ' Handlers run before the reply below is built, on this same call.
                RaiseEvent OnTransactionResult(Me, objResult)
                ' The log line is written after the handlers return.
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "EFTConnectV3 Transaction OK: " + objResult.CardType + " Val: " & objResult.TotalAmount)
                szReply += EposDatabase.cUtilities.AddJSONField("transactionComplete", objResult.TransactionComplete, False, True)
                ' The receipt text is sent Base64-encoded.
                szReply += EposDatabase.cUtilities.AddJSONField("receiptText", EposDatabase.cUtilities.ToBase64String(objResult.ReceiptText), True, False)

            Case Else
                ' Every other message is handled by SafeHandleSage, which returns fields without
                ' braces for this object.
                szReply += SafeHandleSage(iMessage, eValueType, iMaxValueLength, iMinValueLength, szMessage1, szMessage2, szMessage3, szMessage4, szResponseMessage, szItemData, szTerminalIP, iEftNo)
        End Select
        szReply += "}"

        ' The framed reply is handed back through e.ReplyData, using the same STX and EOT framing
        ' as incoming packets.
        e.ReplyData = Chr(STX) & szReply & Chr(EOT)
    End Sub
    '-------------------------------------------------------------------------------
    Private Function SafeHandleSage(ByVal iMessage As frmChipAndPinProcess.eInstructionType, ByVal eValueType As frmChipAndPinProcess.eSagePayGetValueType, ByVal iMaxValueLength As Integer, ByVal iMinValueLength As Integer, ByVal szMessage1 As String, ByVal szMessage2 As String, ByVal szMessage3 As String, ByVal szMessage4 As String, ByVal szRespomseMessage As String, ByVal szItemData As String, ByVal szTerminalIP As String, ByVal iEftNo As Integer) As String
        ' Starts by echoing Message, ItemData, ValueType, TerminalIP and EftNo, then adds fields
        ' for the specific message. The caller supplies the surrounding braces.
        Dim szReply As String = String.Empty

        szReply += EposDatabase.cUtilities.AddJSONField("Message", CInt(iMessage), False, True)
        szReply += EposDatabase.cUtilities.AddJSONField("ItemData", szItemData, True, True)
        szReply += EposDatabase.cUtilities.AddJSONField("ValueType", CInt(eValueType), False, True)
        szReply += EposDatabase.cUtilities.AddJSONField("TerminalIP", szTerminalIP, True, True)
        szReply += EposDatabase.cUtilities.AddJSONField("EftNo", iEftNo, False, True)

        Select Case iMessage
            Case frmChipAndPinProcess.eInstructionType.PATEnquiry
                ' A new session is built for each enquiry. It receives the item data, the response
                ' message and the reply built so far.
                Dim objPdskSession As New cPdskSession(m_szAppPath, m_objThisEcr)
                objPdskSession.HandlePayAtTableEnquiry(szItemData, szRespomseMessage, szReply)

            Case frmChipAndPinProcess.eInstructionType.ShowButtonPrompt
                ' Every button prompt is answered with the first button, and nothing is shown
                ' here.
                Dim eButtonResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                szReply += EposDatabase.cUtilities.AddJSONField("ButtonResponse", CInt(eButtonResult), False, False)

            Case frmChipAndPinProcess.eInstructionType.AskQuestion
                Dim szMsg As String = String.Empty
                If szMessage1.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage1
                End If
                If szMessage2.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage2
                End If
                If szMessage3.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage3
                End If
                If szMessage4.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += vbCrLf
                    szMsg += szMessage4
                End If
                ' Every question is answered with QuestionResponse true.
                Dim bButtonResult As Boolean = True
                szReply += EposDatabase.cUtilities.AddJSONField("QuestionResponse", bButtonResult, False, False)

            Case frmChipAndPinProcess.eInstructionType.GetValue
                Dim szMsg As String = String.Empty
                If szMessage1.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += ", "
                    szMsg += szMessage1
                End If
                If szMessage2.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += ", "
                    szMsg += szMessage2
                End If
                If szMessage3.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += ", "
                    szMsg += szMessage3
                End If
                If szMessage4.Length > 0 Then
                    If szMsg.Length > 0 Then szMsg += ", "
                    szMsg += szMessage4
                End If
                Dim szResult As String = String.Empty
                Select Case eValueType
                    Case frmChipAndPinProcess.eSagePayGetValueType.Numeric
                    Case frmChipAndPinProcess.eSagePayGetValueType.AlphaNumeric
                    Case frmChipAndPinProcess.eSagePayGetValueType.Currency
                End Select
                szReply += EposDatabase.cUtilities.AddJSONField("EnterdValue", szResult, True, False)
        End Select
        Return szReply
    End Function
    '-------------------------------------------------------------------------------
    Private Function MakeResponseMsg(ByVal objDecoder As EposDatabase.cSimpleJSONRead) As String
        Dim szLine1 As String = objDecoder.GetString("ResponseMessage1")
        Dim szLine2 As String = objDecoder.GetString("ResponseMessage2")
        Dim szLine3 As String = objDecoder.GetString("ResponseMessage3")
        Dim szLine4 As String = objDecoder.GetString("ResponseMessage4")
        Dim szRespmsg As String = szLine1
        If szLine2.Length > 0 Then szRespmsg += vbCrLf + szLine2
        If szLine3.Length > 0 Then szRespmsg += vbCrLf + szLine3
        If szLine4.Length > 0 Then szRespmsg += vbCrLf + szLine4
        Return szRespmsg
    End Function
    '-------------------------------------------------------------------------------
    Private Function StartPayAtTable(ByVal objPdskDevice As PdskDevice, ByVal iReplyTimeout As Integer) As Boolean
        ' Sends startpayattable for one device. It returns True only when a reply arrives within
        ' iReplyTimeout with no error code and that reply's isrunning is true. Unlike the status
        ' message, this one carries CashMediaNo and TillNumber from the ECR record, and it leaves
        ' out the comms and receipt settings.
        Dim szPayload As String = String.Empty
        szPayload += Chr(STX)
        szPayload += "{"
        szPayload += EposDatabase.cUtilities.AddJSONField("EftType", CInt(objPdskDevice.m_objDeviceRec.m_eEftSystem), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalIP", objPdskDevice.m_objDeviceRec.IP, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftNo", objPdskDevice.m_objDeviceRec.m_EFTNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("InstanceId", objPdskDevice.m_objDeviceRec.WorldPayInstanceNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalPort", objPdskDevice.m_objDeviceRec.PortNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ClientID", objPdskDevice.m_objDeviceRec.UserID, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("Password", objPdskDevice.m_objDeviceRec.PIN, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("messagetype", "startpayattable", True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CashMediaNo", m_objThisEcr.BillManagerCashMediaNo, False, True)

        szPayload += EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPdskDevice.m_objDeviceRec.m_bPromptForGratuityOnPED, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TillNumber", m_objThisEcr.EcrNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPdskDevice.m_objDeviceRec.EftMode), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPdskDevice.m_objDeviceRec.m_eEftPrinting), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MainMode", 0, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ReferenceText", "", True, False)

        szPayload += "}"
        szPayload += Chr(EOT)

        ' The client sends the already framed payload and waits for one reply. DataNoCR is decoded
        ' as JSON.
        Dim objResult As EposComms.cSimpleTCPClient.cGetPacketResult = objPdskDevice.m_objTransPort.SendAndGetReply(szPayload, iReplyTimeout)
        If objResult.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.None Then
            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objResult.DataNoCR)
            Return objDecoder.GetBool("isrunning")
        End If

        Return False
    End Function
    '-------------------------------------------------------------------------------
    Private Function SendStatus(ByVal objPdskDevice As PdskDevice, ByVal iReplyTimeout As Integer) As Boolean
        ' Sends the status message, which carries the device's comms settings (CommsType, ComPort,
        ' BaudRate), its receipt and cashback prompts, and its credentials as ClientID and
        ' Password. It returns True only when a reply arrives in time with no error code and
        ' reports connected true.
        Dim szPayload As String = String.Empty
        szPayload += Chr(STX)
        szPayload += "{"
        szPayload += EposDatabase.cUtilities.AddJSONField("EftType", CInt(objPdskDevice.m_objDeviceRec.m_eEftSystem), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalIP", objPdskDevice.m_objDeviceRec.IP, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftNo", objPdskDevice.m_objDeviceRec.m_EFTNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("InstanceId", objPdskDevice.m_objDeviceRec.WorldPayInstanceNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalPort", objPdskDevice.m_objDeviceRec.PortNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CommsType", CInt(objPdskDevice.m_objDeviceRec.CommsType), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ComPort", objPdskDevice.m_objDeviceRec.m_iComPort, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("BaudRate", objPdskDevice.m_objDeviceRec.m_iBaudRate, False, True)
        ' MerchantID is sent as an empty string.
        szPayload += EposDatabase.cUtilities.AddJSONField("MerchantID", "", True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ClientID", objPdskDevice.m_objDeviceRec.UserID, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("Password", objPdskDevice.m_objDeviceRec.PIN, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CustomerReceipt", objPdskDevice.m_objDeviceRec.PromptForEFTCustomerReceipt, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MerchantReceipt", objPdskDevice.m_objDeviceRec.PromptForEFTMerchantReceipt, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("PromptForCashBack", objPdskDevice.m_objDeviceRec.PromptForCashBack, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPdskDevice.m_objDeviceRec.m_bPromptForGratuityOnPED, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPdskDevice.m_objDeviceRec.EftMode), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPdskDevice.m_objDeviceRec.m_eEftPrinting), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MainMode", 0, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("messagetype", "status", True, False)
        szPayload += "}"
        szPayload += Chr(EOT)

        Dim objResult As EposComms.cSimpleTCPClient.cGetPacketResult = objPdskDevice.m_objTransPort.SendAndGetReply(szPayload, iReplyTimeout)
        If objResult.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.None Then
            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objResult.DataNoCR)
            Return objDecoder.GetBool("connected")
        End If

        Return False
    End Function
    '-------------------------------------------------------------------------------
    Private Function SendDisconnect(ByVal objPdskDevice As PdskDevice, ByVal iReplyTimeout As Integer) As Boolean
        ' Sends endpayattable for one device. The fields are the same as in the status message,
        ' and only messagetype differs.
        Dim szPayload As String = String.Empty
        szPayload += Chr(STX)
        szPayload += "{"
        szPayload += EposDatabase.cUtilities.AddJSONField("EftType", CInt(objPdskDevice.m_objDeviceRec.m_eEftSystem), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalIP", objPdskDevice.m_objDeviceRec.IP, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftNo", objPdskDevice.m_objDeviceRec.m_EFTNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("InstanceId", objPdskDevice.m_objDeviceRec.WorldPayInstanceNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("TerminalPort", objPdskDevice.m_objDeviceRec.PortNo, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CommsType", CInt(objPdskDevice.m_objDeviceRec.CommsType), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ComPort", objPdskDevice.m_objDeviceRec.m_iComPort, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("BaudRate", objPdskDevice.m_objDeviceRec.m_iBaudRate, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MerchantID", "", True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ClientID", objPdskDevice.m_objDeviceRec.UserID, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("Password", objPdskDevice.m_objDeviceRec.PIN, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("CustomerReceipt", objPdskDevice.m_objDeviceRec.PromptForEFTCustomerReceipt, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MerchantReceipt", objPdskDevice.m_objDeviceRec.PromptForEFTMerchantReceipt, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("PromptForCashBack", objPdskDevice.m_objDeviceRec.PromptForCashBack, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", objPdskDevice.m_objDeviceRec.m_bPromptForGratuityOnPED, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftMode", CInt(objPdskDevice.m_objDeviceRec.EftMode), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("ListenPortNo", LISTEN_PORT_NO, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("EftPrinting", CInt(objPdskDevice.m_objDeviceRec.m_eEftPrinting), False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("MainMode", 0, False, True)
        szPayload += EposDatabase.cUtilities.AddJSONField("messagetype", "endpayattable", True, False)
        szPayload += "}"
        szPayload += Chr(EOT)

        Dim objResult As EposComms.cSimpleTCPClient.cGetPacketResult = objPdskDevice.m_objTransPort.SendAndGetReply(szPayload, iReplyTimeout)
        If objResult.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.None Then
            Dim objDecoder As New EposDatabase.cSimpleJSONRead(objResult.DataNoCR)
        End If

        Return False
    End Function
    '-------------------------------------------------------------------------------
    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
End Class
