' Connects the till to an external EVT payment server over TCP, using packets of newline-separated
' "field=value" lines that end with "99=0". There are two flows. In the single-transaction flow,
' SendNoTableTransaction sends a sale or refund, and a background PollNoTableTransaction thread
' repeatedly polls it and hands each reply to ProcessStatus, which raises OnStatus until a final
' status arrives. In the track flow, Start and SendWPTracks scan TrackingMaster and call
' HandleTrans, which creates one cWorldPayRecs per unpaid transaction position in
' m_arrWordPayTracks (guarded by m_objTrackLock); each record sends its bill and polls it.
' Payments reported by a record come back through OnTransactionResponse into AddWorldPayPayment,
' which adds the media to the track file. InIt must run before Start, because Start and the track
' code read m_objThisEcr and the show flags that InIt sets.
Imports EposDatabase

Public Class cWorldPayHosp
    ''' <summary>
    ''' Transaction type codes. Requests carry them in field 2, and ProcessStatus reads field 2 of
    ''' each reply back into this enum. For example, 40 is the poll request, 41 is delete and 43 is
    ''' close.
    ''' </summary>
    Public Enum eTransactionTypes
        eUnknown = -1
        eSale = 0
        eCancelTransaction = 3
        eSaleWithToken = 12
        eRefundWithToken = 13
        eRefund = 20
        ePollTransactionStatus = 40
        eDeleteTransactions = 41
        ePollCloseTableRequests = 42
        eCloseTransaction = 43
        eAccountVerification = 58
        eCashbackTransaction = 63
        eCashbackTransactionResponse = 64
        eSignatureVerification = 65
        eSignatureVerificationResponse = 66
    End Enum

    ''' <summary>
    ''' Cancel handshake for the single-transaction flow. CancelTransaction moves eNone to eCancel;
    ''' the polling loop then sends the delete request once in place of a poll and returns the stage
    ''' to eNone.
    ''' </summary>
    Public Enum eCancelStage
        eNone
        eCancel
        eCancelSent
    End Enum

    ''' <summary>
    ''' Master switch for track polling. PollStatusThread loops while it is True, and
    ''' m_objWPREc_PollRunning copies it into every record's PollRunning reply. Close clears it.
    ''' </summary>
    Private m_bWorldPayPolling As Boolean = False
    ''' <summary>
    ''' Chooses how track records are polled. When True, one PollStatusThread polls every record in
    ''' turn over a shared temporary socket. When False, each record runs its own DoWork thread, and
    ''' folder-watcher events trigger rescans.
    ''' </summary>
    Private m_bSequencePolling As Boolean = True
    ''' <summary>
    ''' Track records being monitored, keyed by transaction GUID &amp; "-" &amp; TransactionPos (the
    ''' same text as cWorldPayRecs.TransKey). Each value is a cWorldPayRecs.
    ''' </summary>
    Private m_arrWordPayTracks As New Hashtable
    Private m_szAppPath As String
    Private m_bCNP As Boolean
    Private m_iPort As Integer
    Private m_iInstanceNo As Integer
    ''' <summary>
    ''' Amount, refund flag and instance number of the current single transaction. They are copied
    ''' into every StatusEventArgs the single-transaction flow raises, so handlers can tell which
    ''' payment a status belongs to.
    ''' </summary>
    Private m_dValue As Decimal
    Private m_bRefund As Boolean
    ''' <summary>
    ''' Reference generated for the single transaction by GenerateLongMediaSeqNo. It is sent as
    ''' field 1 in the sale, poll and cancel requests.
    ''' </summary>
    Private m_szTransRef As String = String.Empty
    Private m_szIP As String
    Private m_bServerRunning As Boolean
    Private m_objThisEcr As cECRRec
    Private m_bShowClerks As Boolean
    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean

    ''' <summary>
    ''' Connection used by SendNoTableTransaction and the PollNoTableTransaction thread. Start also
    ''' uses it, but only to probe whether the server answers, and disconnects it straight
    ''' afterwards.
    ''' </summary>
    Private m_objPollTCPSocket As cTCP = Nothing
    Private m_bWorldPayStatusConnected As Boolean
    ''' <summary>
    ''' Set by the status-port handler when the last INFO message was REMOVE_CARD, and cleared by
    ''' any other INFO text.
    ''' </summary>
    Private m_bRemoveCardMessage As Boolean
    Private m_bWorldPayPrinterConnected As Boolean
    ''' <summary>
    ''' Optional second connection to the status port. It is opened only when intra messages are
    ''' enabled and a status port is configured; its data arrives through
    ''' m_objWorldPayStatus_onStatusDataRecieved.
    ''' </summary>
    Private WithEvents m_objWorldPayStatus As cTCP = Nothing
    Private m_eCancelStage As eCancelStage
    ''' <summary>
    ''' Pay type of the current single transaction. It decides whether the instance tag goes in
    ''' field 101 or 107, and how pending and long-running states are reported.
    ''' </summary>
    Private m_eWorldPayType As cEFTDeviceRec.eWorldPayType
    Private m_bPollNoTableThreadRunning As Boolean
    ''' <summary>
    ''' Thread running PollNoTableTransaction. Start also stores the PollWaitTableEntry thread here
    ''' when m_bNewStyle is set.
    ''' </summary>
    Private m_objPollNoTableThread As Threading.Thread = Nothing
    Private m_objPollStatusThread As Threading.Thread = Nothing
    Private m_objPollWaitTableEntryThread As Threading.Thread = Nothing
    Private m_bPollTableEntryThreadRunning As Boolean
    Private m_objEngine As cEposEngine = Nothing
    Private WithEvents m_objWatchfolder As IO.FileSystemWatcher = Nothing
    Private m_bBreakWPWAit As Boolean = False
    ''' <summary>
    ''' When True, Start launches PollWaitTableEntry instead of the folder watcher, queue recovery
    ''' and track scanning.
    ''' </summary>
    Private m_bNewStyle As Boolean = False
    ''' <summary>
    ''' Reply terminators for GetReply, accepting the final "99=0" with or without a trailing line
    ''' feed.
    ''' </summary>
    Private m_arrTerm As New ArrayList

    ''' <summary>
    ''' Serialises SendWPTracks and the PollEnded handler over m_arrWordPayTracks, since the folder
    ''' watcher, the poll thread and the record threads can all reach them.
    ''' </summary>
    Private m_objTrackLock As New Object
    Public Sub TrackChanged(ByVal objArgs As EposComms.cTCPServer2.TrackUpdatedEventArgs)
        'Think this is not used 16/02/09
    End Sub
    ''' <summary>
    ''' Stores the connection target and this till's record. It reads the three flags that decide
    ''' which track types (clerks, tables, tabs) SendWPTracks will monitor, and fills in a default
    ''' port and the loopback address when none is configured.
    ''' </summary>
    Public Sub InIt(ByVal szAppPath As String, _
                        ByVal objEngine As cEposEngine, _
                        ByVal szIP As String, _
                        ByVal iPort As Integer, _
                        ByVal objThisECR As cECRRec)

        m_szAppPath = szAppPath
        m_objEngine = objEngine
        m_szIP = szIP
        m_iPort = iPort
        m_objThisEcr = objThisECR
        m_bShowClerks = m_objThisEcr.GetFlag2(cECRRec.eFlags2.ShowWorldPayClerks)
        m_bShowTables = m_objThisEcr.GetFlag2(cECRRec.eFlags2.ShowWorldPayTables)
        m_bShowTabs = m_objThisEcr.GetFlag2(cECRRec.eFlags2.ShowWorldPayTabs)

        ' A port of 0 or less falls back to 10000; for example, iPort = 0 ends as 10000.
        If m_iPort < 1 Then
            m_iPort = 10000
        End If

        If m_szIP.Length = 0 Then
            m_szIP = "127.0.0.1"
        End If

    End Sub
    ''' <summary>
    ''' Appends one "index=value" line to a request. Every index except 99 gets a trailing line
    ''' feed, so a packet built in order ends exactly with "99=0". For example, (1,"55"), (2,"40"),
    ''' (99,"0") builds "1=55" LF "2=40" LF "99=0".
    ''' </summary>
    Private Sub BuildRequest(ByRef szMain As String, ByVal iIndex As Integer, ByVal szVal As String)
        ' szMain is ByRef, so a caller can pass an uninitialised string; it is started as empty
        ' here.
        If szMain Is Nothing Then
            szMain = String.Empty
        End If

        szMain &= iIndex.ToString & "=" & szVal
        If iIndex <> 99 Then
            szMain &= vbLf
        End If
    End Sub
    Public Event OnStatus(ByVal sender As Object, ByVal e As StatusEventArgs)
    ''' <summary>
    ''' Both terminator forms are registered so GetReply stops whether or not the server follows
    ''' "99=0" with a line feed.
    ''' </summary>
    Public Sub New()
        m_arrTerm.Add("99=0")
        m_arrTerm.Add("99=0" & vbLf)
    End Sub

    ''' <summary>
    ''' Turns a field-3 result code into display text. ProcessStatus uses it for declined and
    ''' unrecognised codes. Any code not listed comes back as "Unknown " plus the code, so "7" gives
    ''' "Unknown 7".
    ''' </summary>
    Public Function StatusMessage(ByVal szCode As String) As String
        Dim szMsg As String
        Select Case szCode
            Case "1"
                szMsg = "Approved Online"
            Case "2"
                szMsg = "Approved Offline"
            Case "3"
                szMsg = "Approved Manual Referral"
            Case "4"
                szMsg = "Declined Online"
            Case "5"
                szMsg = "Declined Offline"
            Case "9"
                szMsg = "Cancelled"
            Case "10"
                szMsg = "Transaction performed"
            Case "16"
                szMsg = "Capture Card, declined online"
            Case "19"
                szMsg = "Transaction Aborted"
            Case "20"
                szMsg = "Pre sales completed"
            Case "21"
                szMsg = "Pre sales rejected"
            Case "22"
                szMsg = "Card Number Not matched"
            Case "23"
                szMsg = "Expiry Date Not matched"
            Case "24"
                szMsg = "Invalid transaction state"
            Case "25"
                szMsg = "Transaction Not valid for requested operation"
            Case "26"
                szMsg = "Invalid PGTR"
            Case "27"
                szMsg = "Invalid Merchant"
            Case "28"
                szMsg = "Invalid Terminal"
            Case "29"
                szMsg = "Merchant status Is Not valid"
            Case "30"
                szMsg = "Invalid card number"
            Case "31"
                szMsg = "Expired Card"
            Case "32"
                szMsg = "Pre valid card"
            Case "33"
                szMsg = "Invalid issue number"
            Case "34"
                szMsg = "Invalid card expiry date"
            Case "35"
                szMsg = "Invalid Start date"
            Case "36"
                szMsg = "Card Not accepted"
            Case "37"
                szMsg = "Transaction Not allowed"
            Case "38"
                szMsg = "Cash back Not allowed"
            Case "40"
                szMsg = "Transaction type for polling"
            Case "41"
                szMsg = "Transaction type for delete"
            Case "42"
                szMsg = "Status Busy"
            Case "43"
                szMsg = "Status Not Busy"
            Case "44"
                szMsg = "Transaction result"
            Case "45"
                szMsg = "Transaction result"
            Case "46"
                szMsg = "Transaction Deleted"
            Case "47"
                szMsg = "Transaction result"
            Case "48"
                szMsg = "Transaction result"
            Case "49"
                szMsg = "Transaction result"
            Case "50"
                szMsg = "AVS details required"
            Case Else
                szMsg = "Unknown " & szCode
        End Select
        Return szMsg
    End Function

    ''' <summary>
    ''' One monitored transaction position in the track flow. It owns its own socket, builds the
    ''' send, poll and remove packets, decodes replies into a status and payment records, and
    ''' reports back to cWorldPayHosp through events. Deduplication of payments by terminal
    ''' reference lasts only for the lifetime of the record.
    ''' </summary>
    Public Class cWorldPayRecs
        ''' <summary>
        ''' Carries data in both directions. The record fills the status and response, and the
        ''' owner's handler writes back m_bPollRunning (keep polling) and m_bTransRemoved (payment
        ''' finished the transaction), which the record reads after RaiseEvent returns.
        ''' </summary>
        Public Class WPEventArgs
            Inherits EventArgs
            Public m_objResponse As cWorldPayTRecord
            Public m_eStatus As eWorldPayStatus
            Public m_bPollRunning As Boolean
            Public m_bMsgChanged As Boolean
            Public m_bTransRemoved As Boolean
        End Class
        ''' <summary>
        ''' Map from field number to value for one packet. The SortedList with Integer keys keeps
        ''' fields in ascending numeric order, which SendString relies on when it rebuilds a packet.
        ''' </summary>
        Public Class cDataRes
            Private m_arrData As New SortedList
            ''' <summary>
            ''' Rebuilds a packet as "key=value" lines in ascending key order, then adds "99=0". For
            ''' example, AddData(3,"x") followed by AddData(1,"y") gives "1=y" LF "3=x" LF "99=0".
            ''' An empty map returns an empty string, which ProcessStatus treats as "no answer to
            ''' send".
            ''' </summary>
            Public ReadOnly Property SendString() As String
                Get

                    Dim szMain As String = String.Empty
                    Dim objEnum As IDictionaryEnumerator

                    objEnum = m_arrData.GetEnumerator
                    While objEnum.MoveNext
                        Dim szKeyVal As String = cUtilities.ObjectToString(objEnum.Key) & _
                                                            "=" & cUtilities.ObjectToString(objEnum.Value)

                        szMain &= szKeyVal & vbLf
                    End While
                    If szMain.Length > 0 Then
                        szMain &= "99=0"
                    End If
                    Return szMain
                End Get
            End Property
            ''' <summary>
            ''' Replaces any existing value, so when a packet repeats a field number, the later line
            ''' wins during Decode.
            ''' </summary>
            Public Sub AddData(ByVal iField As Integer, ByVal szVal As String)
                If m_arrData.ContainsKey(iField) = True Then
                    m_arrData.Remove(iField)
                End If
                m_arrData.Add(iField, szVal)
            End Sub
            ''' <summary>
            ''' A missing field returns String.Empty rather than Nothing, so callers test Length or
            ''' compare to a code without a null check.
            ''' </summary>
            Public Function GetValue(ByVal iField As Integer) As String
                If m_arrData.ContainsKey(iField) = True Then
                    Return m_arrData(iField)
                Else
                    Return String.Empty
                End If
            End Function
            Public Function GetValueAsInt(ByVal iField As Integer) As Integer
                Return cUtilities.StringToInt(GetValue(iField))
            End Function

            Public Function GetValueAsDouble(ByVal iField As Integer) As Double
                Return cUtilities.StringToDouble(GetValue(iField))
            End Function
        End Class
        ''' <summary>
        ''' Local state of a monitored record, set by HandleResponseProc from the field-3 code of
        ''' each status packet. For example, "44" gives ePending, "45" gives ePartial, "46" gives
        ''' eDeleted and "48" gives eInProgress.
        ''' </summary>
        Public Enum eWorldPayStatus
            eNone = 0
            ePending = 1
            ePartial = 2
            eComplete = 3
            eDeleted = 4
            eNoTransaction = 5
            eInProgress = 6
            eUNKnown = 7
            eCancelled = 8
            eSent = 9
            eClosed = 10
        End Enum
        Private m_szID As String
        Private m_szBillText As String
        Private m_iPort As Integer
#Region "Private"
        Private m_szIP As String
        Private m_szAppPath As String
        Private m_arrTerm As New ArrayList
        Private m_dValue As Double
        ''' <summary>
        ''' Type code of the last send, set as a side effect of SendNewString: "0" for a sale and
        ''' "20" for a refund.
        ''' </summary>
        Public m_szTransType As String
        Private m_lMediaSeqNo As Long
        Private m_iTransPos As Integer
        Private m_szTransGUID As String
        ''' <summary>
        ''' Positive amount of the last send, set by SendNewString. Poll_New repeats it in field 3,
        ''' so it must have been built by a send before the first poll.
        ''' </summary>
        Public m_dSentValue As Double
        ''' <summary>
        ''' Value that was actually written to the server. PollProc compares it with TransValue to
        ''' detect a bill that changed since the last send.
        ''' </summary>
        Private m_dValSent As Double
        Private m_bStatusChanged As Boolean
        ''' <summary>
        ''' Till number written to EFTLockedByEcr for this track, or 0 when this record holds no
        ''' lock. The status handler uses it so the UPDATE runs once per transition.
        ''' </summary>
        Private m_iEFTLockSet As Integer
        Private m_eTrackType As cTransaction.eTrackType
        Private m_lTrackOffset As Long
        Private m_objWaitThread As Threading.Thread = Nothing
        Private m_bWaiting As Boolean = False
        Private m_szReplyData As String
        Private m_eWorldPayStatus As eWorldPayStatus
        Private m_bProcessingPayments As Boolean
        ''' <summary>
        ''' Shared by every record, so Poll_New requests from the PollStatusThread and from
        ''' per-record DoWork threads are never written and read at the same moment.
        ''' </summary>
        Public Shared m_objLock As New Object

        Private m_bHasComplete As Boolean = False
        ''' <summary>
        ''' The record's own connection. CheckConnection connects it on demand with the record's
        ''' port and IP, and CloseConnection disconnects it and sets it to Nothing at the end of
        ''' DoWork or StopMonitor.
        ''' </summary>
        Private m_objSock As cTCP = New cTCP(False, m_szAppPath, cLog.eLogType.None)


        Public Property ProcessingPayments() As Boolean
            Get
                Return m_bProcessingPayments
            End Get
            Set(ByVal Value As Boolean)
                m_bProcessingPayments = Value
            End Set
        End Property

        Public Property EFTLockSet() As Integer
            Get
                Return m_iEFTLockSet
            End Get
            Set(ByVal Value As Integer)
                m_iEFTLockSet = Value
            End Set
        End Property
        Public Property TrackType() As cTransaction.eTrackType
            Get
                Return m_eTrackType
            End Get
            Set(ByVal Value As cTransaction.eTrackType)
                m_eTrackType = Value
            End Set
        End Property
        ''' <summary>
        ''' Same text as the key in m_arrWordPayTracks; for example, GUID "ab" and position 2 give
        ''' "ab-2". SendWPTracks and PollEnded find and remove records by it.
        ''' </summary>
        Public ReadOnly Property TransKey() As String
            Get
                Return Me.TransGUID & "-" & Me.TransPOS
            End Get
        End Property

        Public Property TransGUID() As String
            Get
                If m_szTransGUID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szTransGUID
                End If
            End Get
            Set(ByVal Value As String)
                m_szTransGUID = Value
            End Set
        End Property

        Public Property TrackOffset() As Long
            Get
                Return m_lTrackOffset
            End Get
            Set(ByVal Value As Long)
                m_lTrackOffset = Value
            End Set
        End Property
        Public Property TransValue() As Double
            Get
                Return m_dValue
            End Get
            Set(ByVal Value As Double)
                ' Assigns only when the value differs; the resulting value is the same either way.
                If Value <> m_dValue Then
                    m_dValue = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Last status decoded from the server. It stays eNone (0) until the first status packet is
        ''' handled.
        ''' </summary>
        Public ReadOnly Property PolledStatus() As eWorldPayStatus
            Get
                Return m_eWorldPayStatus
            End Get
        End Property

        ''' <summary>
        ''' Set by HandleResponseProc only when the status moves away from a state other than eNone,
        ''' so the first status received does not count as a change.
        ''' </summary>
        Public Property StatusChanged() As Boolean
            Get
                Return m_bStatusChanged
            End Get
            Set(ByVal value As Boolean)
                m_bStatusChanged = value
            End Set
        End Property

        Public ReadOnly Property Waiting() As Boolean
            Get
                Return m_bWaiting
            End Get
        End Property
        Public ReadOnly Property ReplyData() As String
            Get
                If m_szReplyData Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szReplyData
                End If
            End Get
        End Property
        ''' <summary>
        ''' Parses one packet into a cDataRes. A single leading line feed is dropped, the text is
        ''' split on line feeds, and each line with exactly one "=" is stored; lines with no "=" or
        ''' more than one are skipped. A non-numeric field number is stored as field 0. For example,
        ''' LF "1=55" LF "3=47" LF "99=0" gives {1:"55", 3:"47", 99:"0"}.
        ''' </summary>
        Public Function Decode(ByVal szData As String) As cDataRes
            Dim objMain As New cDataRes
            If szData IsNot Nothing Then
                If szData.Length > 0 Then
                    'we start with a line feed from database??
                    If szData.StartsWith(vbLf) Then
                        szData = Mid(szData, 2)
                    End If
                    Dim szSplit() As String = szData.Split(vbLf)
                    Dim iMessageNo As Integer
                    Dim iLoop As Integer
                    For iLoop = 0 To szSplit.Length - 1
                        Dim szData1 As String = szSplit(iLoop)
                        If szData1 IsNot Nothing Then
                            If szData1.Length > 0 Then
                                ' m_bMsgChanged is False when HandleResponseProc saw the same
                                ' reply text as last time, so repeated identical poll replies are
                                ' not logged line by line.
                                If m_bMsgChanged Then
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                                        "Decode: " & szData1)
                                End If
                                Dim sz() As String = szData1.Split("=")
                                If sz.Length = 2 Then
                                    Try
                                        iMessageNo = CInt(sz(0))
                                    Catch ex As Exception
                                        iMessageNo = 0
                                    End Try
                                    objMain.AddData(iMessageNo, sz(1))
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return objMain
        End Function

        Private m_bSent As Boolean = False
        Private m_szLastLog As String = String.Empty
        Private m_bMsgChanged As Boolean = True
        ''' <summary>
        ''' Asks the server to drop this record's request and reads the reply. It sends nothing, and
        ''' returns False, when the last known status is already eNoTransaction. It returns True
        ''' only when the reply leaves the status deleted, closed, no-transaction or complete. A
        ''' freshly built record has status eNone, so Start's cleanup path always sends the delete
        ''' form.
        ''' </summary>
        Public Function Remove_New() As Boolean
            Dim szString As String = String.Empty
            Dim bOK As Boolean = False
            CheckConnection(m_objSock)
            If m_objSock.ConnectedWithPoll Then
                If Me.PolledStatus <> eWorldPayStatus.eNoTransaction Then
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                             "Remove_New PolledStatus: " & Me.PolledStatus & _
                                             " Server Ref: " & Me.TransRef & " Val: " & m_dValSent)
                    'ok do we need the complete event here?
                    If Me.PolledStatus <> eWorldPayStatus.ePartial Then
                        szString &= "1=" & Me.TransRef & vbLf
                        szString &= "2=41" & vbLf
                        szString &= "97=" & Me.WPID & vbLf
                        szString &= "99=0"
                    Else
                        szString &= "1=" & Me.TransRef & vbLf
                        szString &= "2=43" & vbLf
                        szString &= "97=" & Me.WPID & vbLf
                        szString &= "99=0"
                    End If
                    If m_objSock.WriteString(szString) Then
                        'Response
                        HandlePollResponse(m_objSock, False)
                        Select Case m_eWorldPayStatus
                            Case eWorldPayStatus.eDeleted, eWorldPayStatus.eClosed, eWorldPayStatus.eNoTransaction, _
                            eWorldPayStatus.eComplete
                                bOK = True
                        End Select
                    Else
                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                                "Remove_New Failed To Send Server Ref: " & Me.TransRef & _
                                                " Val: " & m_dValSent)
                    End If
                End If
            Else
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "Remove_New connection fail to EVT Server Ref: " & Me.TransRef & _
                                    " Val: " & m_dValSent)

                bOK = False
            End If
            Return bOK

        End Function

        Public ReadOnly Property HasComplete() As Boolean
            Get
                Return m_bHasComplete
            End Get
        End Property
        Public Property TransRef() As Long
            Get
                Return m_lMediaSeqNo
            End Get
            Set(ByVal Value As Long)
                m_lMediaSeqNo = Value
            End Set
        End Property

        Public Property TransPOS() As Integer
            Get
                Return m_iTransPos
            End Get
            Set(ByVal Value As Integer)
                m_iTransPos = Value
            End Set
        End Property

        ''' <summary>
        ''' Sends the bill and amount to the server and confirms a reply arrived. The socket passed
        ''' in is only given to CheckConnection; the writes, waits and reads all use this record's
        ''' m_objSock. It returns True once any attempt gets a reply, even when the decoded status
        ''' is unknown.
        ''' </summary>
        Public Function Send_New(ByVal objSock As cTCP) As Boolean
            Dim bOK As Boolean = False
            CheckConnection(objSock)
            Dim szString As String = SendNewString
            If m_objSock.ConnectedWithPoll Then
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "Sending To EVT Server Table: " & Me.WPID & " Ref: " & Me.TransRef & " GUID: " & Me.TransGUID & _
                       " TransPOS: " & Me.TransPOS & _
                       " Val: " & Me.TransValue & " Data: " & Me.SendNewString)
                Dim iLoop As Integer
                ' Up to three attempts. An attempt ends the loop as soon as WaitForData(1) reports
                ' data, and a failed write or an empty wait moves on to the next attempt after
                ' only a Sleep(0) yield.
                For iLoop = 1 To 3
                    If m_objSock.WriteString(szString) Then
                        ' Recorded straight after a successful write, so a bill total that changes
                        ' later is detected and resent by PollProc.
                        m_dValSent = Me.TransValue
                        If m_objSock.WaitForData(1) > 0 Then
                            HandlePollResponse(m_objSock, False)
                            ' An unknown status reply causes one remove followed by one resend of
                            ' the same packet. Only the normal path marks m_bSent.
                            If m_eWorldPayStatus = eWorldPayStatus.eUNKnown Then
                                'a 24 version number breaks it
                                Remove_New()
                                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                   "Send_New After Remove_New Sending: " & szString & _
                                   " EVT Server For Ref: " & Me.TransRef & _
                                    " Val: " & m_dValSent)

                                If m_objSock.WriteString(szString) Then
                                    If m_objSock.WaitForData(1) > 0 Then
                                        HandlePollResponse(m_objSock, False)
                                    End If
                                End If
                            Else
                                ' Tells StopMonitor that the server holds a request for this
                                ' record that must be removed when monitoring stops in sequence
                                ' mode.
                                m_bSent = True
                            End If
                            bOK = True
                            Exit For
                        Else
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "Failed to get response from EVT Server For Ref: " & Me.TransRef & " Val: " & m_dValSent & " Try: " & iLoop)

                            Threading.Thread.Sleep(0)
                        End If
                    Else
                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "Failed to Write To EVT Server For Ref: " & Me.TransRef & " Val: " & m_dValSent & " Try: " & iLoop)
                        Threading.Thread.Sleep(0)
                    End If
                Next
            Else
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "Failed to Connect To EVT Server For Ref: " & Me.TransRef & " Val: " & m_dValSent)
                Threading.Thread.Sleep(0)
            End If
            Return bOK

        End Function
        ''' <summary>
        ''' Builds the send packet and, as a side effect, sets m_dSentValue and m_szTransType. A
        ''' negative total is sent as a refund with the sign dropped: TransValue -12.5 gives "2=20"
        ''' and "3=12.5". The bill text is wrapped in braces in field 98 only when it is non-empty,
        ''' and field 97 carries the WPID.
        ''' </summary>
        Private ReadOnly Property SendNewString() As String
            Get
                Dim szString As String = String.Empty

                szString &= "1=" & Me.TransRef & vbLf
                m_dSentValue = Me.TransValue
                If m_dSentValue >= 0 Then
                    m_szTransType = "0"
                Else
                    m_dSentValue = (Me.TransValue * -1)
                    m_szTransType = "20"
                End If
                szString &= "2=" & m_szTransType & vbLf
                szString &= "3=" & m_dSentValue & vbLf
                If Me.BillText.Length > 0 Then
                    szString &= "98={" & Me.BillText & "}" & vbLf
                End If
                szString &= "97=" & Me.WPID & vbLf
                szString &= "99=0"

                Return szString
            End Get
        End Property
#End Region
        Public Event OnTransactionResponse(ByVal sender As Object, ByVal e As cWorldPayRecs.WPEventArgs)
        Public Event OnTransactionStatus(ByVal sender As Object, ByVal e As cWorldPayRecs.WPEventArgs)
        Public Delegate Sub PollEndedEventHandler(ByVal sender As Object)
        Public Event PollEnded As PollEndedEventHandler
        Public Event PollRunning(ByVal sender As Object, ByVal e As WPEventArgs)
        Public Event OnTransactionSend(ByVal sender As Object)

        Private m_objMonThread As Threading.Thread
        Private m_bPolling As Boolean = False
        Private m_arrSentRefs As New Hashtable
        Private m_bSequencePolling As Boolean
        ''' <summary>
        ''' Sends the bill once. When bSequencePolling is False and the send worked, it marks the
        ''' record as polling and starts a DoWork thread; a second call does not start another
        ''' thread. In sequence mode nothing is started, and PollStatusThread drives PollProc
        ''' instead.
        ''' </summary>
        Public Function StartMonitor(ByVal bSequencePolling As Boolean) As Boolean
            m_bSequencePolling = bSequencePolling
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "StartMonitor TrackType: " & TrackType & " - Offset: " & TrackOffset & " - TransPos: " & Me.TransPOS)

            Dim bOK As Boolean = Send_New(m_objSock)
            If bOK Then
                If bSequencePolling = False Then
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "StartMonitor SendNew OK")
                    m_bPolling = True
                    If m_objMonThread Is Nothing Then
                        m_objMonThread = New Threading.Thread(AddressOf DoWork)
                        m_objMonThread.Start()
                    End If
                End If
            Else
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "StartMonitor SendNew Failed")
            End If
            Return bOK
        End Function
        ''' <summary>
        ''' One polling pass. It resends if the bill total changed, polls, polls again straight away
        ''' when the server reported closed, and then asks the owner through PollRunning whether to
        ''' continue. With no handler attached, m_bPollRunning stays False and polling stops.
        ''' </summary>
        Public Sub PollProc(ByVal objSock As cTCP)
            If m_dValSent <> Me.TransValue Then
                'changed while we were away
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "Polling Value Changed Ref: " & Me.TransRef & " old val: " & m_dValSent & " new val: " & Me.TransValue)
                Send_New(objSock)
            End If
            Poll_New(objSock)
            If m_eWorldPayStatus = eWorldPayStatus.eClosed Then
                Poll_New(objSock)
            End If
            Dim objArgs As New WPEventArgs
            RaiseEvent PollRunning(Me, objArgs)
            If objArgs.m_bPollRunning = False Then
                m_bPolling = False
            End If

            ' Records started in sequence mode never set m_bPolling, so PollStatusThread's calls
            ' skip this 500 ms pause and the thread's own 1.2 s sleep sets the pace.
            If m_bPolling Then
                Threading.Thread.Sleep(500)
            End If
        End Sub
        ''' <summary>
        ''' Per-record polling thread used when sequence polling is off. It runs PollProc until
        ''' StopMonitor or the owner's PollRunning answer clears m_bPolling. It then deletes the
        ''' request from the server unless the status is partial, disconnects, and raises PollEnded
        ''' so the owner drops the record and its lock.
        ''' </summary>
        Private Sub DoWork()
            cLog.Log(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "DoWork Started Ref: " & Me.TransRef & " Type: " & Me.TrackType & " OffSet: " & _
                                    Me.TrackOffset & " Val: " & Me.TransValue)
            While m_bPolling
                PollProc(m_objSock)
            End While
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "Start Remove PolledStatus = " & Me.PolledStatus)

            CheckConnection(m_objSock)
            Dim szData As String = String.Empty
            Dim objReplyRes As TCP_REPLY_STRUCT
            If m_objSock.ConnectedWithPoll Then
                If Me.PolledStatus <> eWorldPayStatus.ePartial Then
                    szData &= "1=" & Me.TransRef & vbLf
                    szData &= "2=41" & vbLf
                    szData &= "97=" & Me.WPID & vbLf
                    szData &= "99=0"
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "DoWork Deleting Transaction From EVT: " & szData)
                    If m_objSock.WriteString(szData) Then
                        ' The 10 and 0 arguments are passed to GetReply as they stand; the reply
                        ' may hold several packets, which are separated by "--" plus a line feed.
                        objReplyRes = m_objSock.GetReply(m_arrTerm, 10, 0)
                        If objReplyRes.eErrorCode = eTCPErrorCodes.eCodeSuccess Then
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "DoWork Data: " & objReplyRes.Data)
                            Dim arrData As ArrayList = cUtilities.SplitString(objReplyRes.Data, "--" & vbLf)
                            For Each szData2 As String In arrData
                                If szData2 IsNot Nothing Then
                                    If szData2.Length > 0 Then
                                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "DoWork Process Pkt Data: " & szData2)
                                        If Decode(szData2).GetValue(3) = "48" Then
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If
                End If
            End If
            ' Disconnects before PollEnded is raised, so the owner's handler works on a record
            ' that no longer has a socket.
            CloseConnection()
            RaiseEvent PollEnded(Me)
            cLog.Log(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "DoWork Ended Ref: " & Me.TransRef & " Type: " & Me.TrackType & " OffSet: " & _
                                    Me.TrackOffset & " Val: " & Me.TransValue)
        End Sub
        Private Sub CloseConnection()
            If m_objSock IsNot Nothing Then
                m_objSock.Disconnect()
                m_objSock = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Reconnects only when the socket reports it is not connected; a Nothing socket is skipped
        ''' without error.
        ''' </summary>
        Private Sub CheckConnection(ByVal objSock As cTCP)
            If objSock IsNot Nothing Then
                If objSock.ConnectedWithPoll = False Then
                    objSock.Connect(m_iPort, m_szIP, 5)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sends a type-40 status request carrying the reference, the last sent amount and the
        ''' WPID, then processes every reply packet. m_bHasComplete is cleared first, so after the
        ''' call it reflects only this poll's replies. The whole exchange runs under the shared
        ''' m_objLock.
        ''' </summary>
        Private Function Poll_New(ByVal objSock As cTCP) As cWorldPayRecs.cDataRes
            Dim objMain As cWorldPayRecs.cDataRes = Nothing
            m_bHasComplete = False
            SyncLock m_objLock
                CheckConnection(objSock)

                If objSock.ConnectedWithPoll Then
                    Dim szData As String = String.Empty
                    szData = String.Empty
                    szData &= "1=" & Me.TransRef & vbLf
                    szData &= "2=40" & vbLf
                    szData &= "3=" & m_dSentValue & vbLf
                    szData &= "97=" & Me.WPID & vbLf
                    szData &= "99=0"

                    If objSock.WriteString(szData) Then
                        'Response
                        objMain = HandlePollResponse(objSock, True)
                    End If
                End If
            End SyncLock
            Return objMain
        End Function
        ''' <summary>
        ''' Reads one reply, waits 100 ms, and then keeps reading while the socket still holds data,
        ''' so packets that arrive in separate bursts are all processed. It returns the last packet
        ''' decoded.
        ''' </summary>
        Private Function HandlePollResponse(ByVal objSock As cTCP, ByVal bFromPollRequest As Boolean) As cWorldPayRecs.cDataRes
            Dim objMain As cWorldPayRecs.cDataRes = HandleResponseProc(objSock, bFromPollRequest)
            Threading.Thread.Sleep(100)
            While objSock.Available > 0
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "We Have More Data On HandlePollResponse For Ref: " & Me.TransRef)
                objMain = HandleResponseProc(objSock, bFromPollRequest)
            End While
            Return objMain
        End Function

        ''' <summary>
        ''' Reads one reply terminated by "99=0" plus a line feed and splits it into packets on "--"
        ''' plus a line feed. A packet whose field 1 parses to a positive number is treated as a
        ''' payment record and decoded by cWorldPayTRecord; every other packet is a status packet.
        ''' Payments are reported first, then each status packet updates m_eWorldPayStatus.
        ''' </summary>
        Private Function HandleResponseProc(ByVal objSock As cTCP, ByVal bFromPollRequest As Boolean) As cWorldPayRecs.cDataRes
            Dim objMain As cWorldPayRecs.cDataRes = Nothing
            Dim iField0 As Integer = 0
            Dim arrTerm As New ArrayList
            arrTerm.Add("99=0" & vbLf)
            Dim objReplyRes As TCP_REPLY_STRUCT = objSock.GetReply(arrTerm, 10, 1)
            If objReplyRes.eErrorCode = eTCPErrorCodes.eCodeSuccess Then
                Dim szMsg As String = "HandlePollResponse Data: " & objReplyRes.Data & " From PollRequest : " & bFromPollRequest
                ' Compares the whole reply with the last one logged, so an unchanging poll reply
                ' is logged once. The same flag reaches Decode and the status event arguments.
                If m_szLastLog <> szMsg Then
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, szMsg)
                    m_szLastLog = szMsg
                    m_bMsgChanged = True
                Else
                    m_bMsgChanged = False
                End If
                Dim arrData As ArrayList = cUtilities.SplitString(objReplyRes.Data, "--" & vbLf)
                'these might be responses to requests we made previously, so change the WORLDPAYSTATUS if thats the case
                Dim szData As String
                Dim arrOtherPkt As New ArrayList
                Dim arrPayments As New ArrayList
                Dim arrResp As cWorldPayTRecord
                For Each szData In arrData
                    If Not szData Is Nothing Then
                        If szData.Length > 0 Then
                            objMain = Decode(szData)
                            iField0 = 0
                            If objMain.GetValue(98).Length > 0 Then
                                Dim szRef As String = objMain.GetValue(98)
                                If szRef <> Me.TransRef Then
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "HandlePollResponseProc Reference Got: " & szRef & " <> " & Me.TransRef)
                                End If
                            End If
                            If objMain.GetValue(1).Length > 0 Then
                                Try
                                    ' The value is converted with CLng but stored in an Integer. A
                                    ' field 1 outside the Integer range raises inside this Try,
                                    ' which leaves iField0 at 0, so the packet is handled as a
                                    ' status packet.
                                    iField0 = CLng(objMain.GetValue(1))
                                Catch ex As Exception
                                    'ok OK we did try
                                End Try
                            End If

                            If iField0 > 0 Then
                                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "HandlePollResponse iField0: " & iField0 & " PKT: " & szData)
                                arrResp = New cWorldPayTRecord
                                arrResp.DecodeReply(m_szAppPath, szData)
                                arrPayments.Add(arrResp)

                            Else
                                arrOtherPkt.Add(objMain)
                            End If
                        End If
                    End If
                Next
                ' m_bProcessingPayments is True while payments are handed to the owner, which
                ' makes HandleTrans leave TransValue alone until the payment has been written to
                ' the track.
                If arrPayments.Count > 0 Then
                    'send the payment records
                    m_bProcessingPayments = True
                    For Each objMainResp2 As cWorldPayTRecord In arrPayments
                        ' Each terminal reference is reported once per record. A repeat is only
                        ' logged, and when it comes from a poll request the status is forced to
                        ' eComplete.
                        If m_arrSentRefs.ContainsKey(objMainResp2.TerminalIDAndSequence) = False Then
                            Dim objArgs As New WPEventArgs
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                                                                    "We Have a Complete")
                            objArgs.m_eStatus = m_eWorldPayStatus
                            objArgs.m_objResponse = objMainResp2
                            RaiseEvent OnTransactionResponse(Me, objArgs)
                            If m_arrSentRefs.ContainsKey(objMainResp2.TerminalIDAndSequence) = False Then
                                m_arrSentRefs.Add(objMainResp2.TerminalIDAndSequence, objMainResp2)
                            End If
                            ' The owner sets m_bTransRemoved when AddWorldPayPayment finished the
                            ' whole transaction; the status is then set to complete.
                            If objArgs.m_bTransRemoved = True Then
                                m_eWorldPayStatus = eWorldPayStatus.eComplete
                            End If
                        Else
                            If bFromPollRequest = True Then
                                'USE THIS INSTAED OF EXITING WITH
                                'LARGE VALUES IT DOES NOT RESET
                                m_eWorldPayStatus = eWorldPayStatus.eComplete
                            End If
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                "Already Handled This Transaction Response: " & objMainResp2.TerminalIDAndSequence)
                        End If
                    Next
                    m_bProcessingPayments = False
                    ' Any payment packet marks HasComplete, and one OnTransactionStatus follows
                    ' the payment events with m_bMsgChanged forced to True.
                    m_bHasComplete = True
                    Dim objArgs2 As New WPEventArgs
                    objArgs2.m_eStatus = m_eWorldPayStatus
                    objArgs2.m_bMsgChanged = True

                    RaiseEvent OnTransactionStatus(Me, objArgs2)
                End If
                For Each objMain In arrOtherPkt
                    Dim eStatus As eWorldPayStatus = m_eWorldPayStatus
                    Dim objArgs As New WPEventArgs
                    Select Case objMain.GetValue(3)
                        Case "19"
                            m_eWorldPayStatus = eWorldPayStatus.eCancelled
                        Case "44"
                            m_eWorldPayStatus = eWorldPayStatus.ePending
                        ' On the first "45" the status becomes partial, and, when replying to a
                        ' poll, a close (type 43) is written without reading its reply. Later "45"
                        ' packets leave the partial status unchanged and send nothing.
                        Case "45"
                            If m_eWorldPayStatus <> eWorldPayStatus.ePartial Then
                                'send a change to partial status to make sure it stops
                                m_eWorldPayStatus = eWorldPayStatus.ePartial
                                If bFromPollRequest AndAlso objSock IsNot Nothing Then
                                    Dim szSend As String = String.Empty
                                    szSend &= "1=" & Me.TransRef & vbLf
                                    szSend &= "2=43" & vbLf
                                    szSend &= "97=" & Me.WPID & vbLf
                                    szSend &= "99=0"
                                    objSock.WriteString(szSend)
                                End If
                            End If
                        Case "46"
                            m_eWorldPayStatus = eWorldPayStatus.eDeleted
                        Case "47"
                            m_eWorldPayStatus = eWorldPayStatus.eNoTransaction
                        Case "48"
                            m_eWorldPayStatus = eWorldPayStatus.eInProgress
                        Case "9"
                            m_eWorldPayStatus = eWorldPayStatus.eCancelled
                        Case "42"
                            m_eWorldPayStatus = eWorldPayStatus.eSent
                        Case "49"
                            m_eWorldPayStatus = eWorldPayStatus.eComplete
                        Case "0"
                            m_eWorldPayStatus = eWorldPayStatus.eClosed
                        ' Any code not listed, including an empty field 3, sets eUNKnown. In
                        ' Send_New that triggers the remove-and-resend path.
                        Case Else
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                       "Unknown Poll Response: " & objMain.GetValue(3))
                            m_eWorldPayStatus = eWorldPayStatus.eUNKnown
                    End Select
                    objArgs.m_eStatus = m_eWorldPayStatus
                    objArgs.m_bMsgChanged = m_bMsgChanged
                    If m_eWorldPayStatus = eWorldPayStatus.eComplete Then
                        m_bHasComplete = True
                    End If
                    ' The first status after eNone does not count as a change; for example, eNone
                    ' to ePending leaves StatusChanged unset, while ePending to eInProgress sets
                    ' it.
                    If eStatus <> m_eWorldPayStatus Then
                        If eStatus <> eWorldPayStatus.eNone Then
                            m_bStatusChanged = True
                        End If
                    End If
                    ' Only replies to poll requests raise status events, so replies to sends and
                    ' removes update the state silently.
                    If bFromPollRequest Then
                        RaiseEvent OnTransactionStatus(Me, objArgs)
                    End If
                Next
            End If
            ' Returns the last packet decoded, or Nothing when the read failed or the reply was
            ' empty.
            Return objMain
        End Function

        ''' <summary>
        ''' Stops polling. In sequence mode it also removes the server request when one was sent,
        ''' disconnects, and raises PollEnded at once on the calling thread. In threaded mode DoWork
        ''' does the equivalent clean-up after its loop sees m_bPolling become False.
        ''' </summary>
        Public Sub StopMonitor()
            m_bPolling = False
            If m_bSequencePolling = True Then
                If m_bSent = True Then
                    Remove_New()
                    m_bSent = False
                End If
                CloseConnection()
                RaiseEvent PollEnded(Me)
            End If
        End Sub
        Public Property BillText() As String
            Get
                If m_szBillText Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szBillText
                End If
            End Get
            Set(ByVal Value As String)
                m_szBillText = Value
            End Set
        End Property
        Public ReadOnly Property WPID() As String
            Get
                If m_szID Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szID
                End If
            End Get
        End Property
        ''' <summary>
        ''' Keeps the WPID, port, IP and application path for this record. The terminator list
        ''' accepts "99=0" with or without a line feed, for DoWork's final reply.
        ''' </summary>
        Public Sub New(ByVal szID As String, ByVal szAppPath As String, ByVal iPort As Integer, ByVal szIP As String)
            m_szID = szID
            m_iPort = iPort
            m_szIP = szIP
            m_szAppPath = szAppPath
            m_arrTerm.Add("99=0")
            m_arrTerm.Add("99=0" & vbLf)
        End Sub

    End Class

#Region "Engine Code"

    ''' <summary>
    ''' Interprets one reply in the single-transaction flow. Field 2 picks the question cases and
    ''' the delete case; field 3 carries the status code, which is turned into an OnStatus event.
    ''' ByRef counters and szLastStatus carry state between calls, and bExitLoop tells
    ''' PollNoTableTransaction to stop.
    ''' </summary>
    Private Sub ProcessStatus(ByVal objReplyRes As TCP_REPLY_STRUCT, _
                        ByRef iSameStatusPass As Integer, _
                        ByRef iTimeout As Integer, _
                        ByRef objDecode As cWorldPayRecs, _
                        ByRef szLastStatus As String, _
                        ByRef bExitLoop As Boolean, _
                        ByVal eType As cEFTDeviceRec.eWorldPayType, _
                        ByRef iProcessingTick As Integer)

        Select Case objReplyRes.eErrorCode
            Case eTCPErrorCodes.eCodeSuccess
                Dim objData As cWorldPayRecs.cDataRes = objDecode.Decode(objReplyRes.Data)
                Dim eType2 As eTransactionTypes
                ' If reading field 2 throws, the reply is treated as a sale, which needs no action
                ' here.
                Try
                    eType2 = objData.GetValueAsInt(2)
                Catch ex As Exception
                    eType2 = eTransactionTypes.eSale
                End Try

                Select Case eType2

                    ' Signature and cashback questions go to the OnTransactionQuestion handler,
                    ' and whatever it puts in Response is written back on the poll socket with an
                    ' extra line feed. An untouched Response has an empty SendString, so nothing
                    ' is sent.
                    Case eTransactionTypes.eSignatureVerification
                        Dim objArgs As New OnTransactionQuestionEventArgs(m_szTransRef, objData, eType)
                        RaiseEvent OnTransactionQuestion(Me, objArgs)
                        If objArgs.Response.SendString.Length > 0 Then
                            m_objPollTCPSocket.WriteString(objArgs.Response.SendString & vbLf)
                        End If
                    Case eTransactionTypes.eCashbackTransaction
                        Dim objArgs As New OnTransactionQuestionEventArgs(m_szTransRef, objData, eType)
                        RaiseEvent OnTransactionQuestion(Me, objArgs)
                        If objArgs.Response.SendString.Length > 0 Then
                            m_objPollTCPSocket.WriteString(objArgs.Response.SendString & vbLf)
                        End If
                    ' A delete-type reply means the transaction was cancelled away from the till.
                    ' The error status is raised and the loop ends.
                    Case eTransactionTypes.eDeleteTransactions
                        'cancel at bill manager?
                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                            "PollNoTableTransaction Transaction Cancelled By User " & _
                            "Trans Type: " & eType2)
                        RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, "Transaction Cancelled By User", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                        bExitLoop = True
                    Case eTransactionTypes.eSale
                        'ok so the terminal got the sale, so we can start checking its status
                    Case eTransactionTypes.eRefund

                    Case eTransactionTypes.ePollTransactionStatus
                        'cancel at bill manager?

                        'probably means previous command has finished
                        'and we need to try again

                End Select
                ' The same status as the previous reply is not re-announced. iSameStatusPass
                ' counts the repeats, code "47" also counts iProcessingTick, and each repeat
                ' sleeps 1 s. With 60 consecutive repeats, PollNoTableTransaction raises its
                ' pay-at-table cancel prompt.
                If objData.GetValue(3) = szLastStatus Then
                    iSameStatusPass = iSameStatusPass + 1
                    If szLastStatus = "47" Then
                        'terminal is doing some processing keep ticking over
                        iProcessingTick = iProcessingTick + 1
                    End If
                    Threading.Thread.Sleep(1000)
                    Exit Sub
                Else
                    'cancel at bill manager?
                    iProcessingTick = 0
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                        "PollNoTableTransaction Data: " & objReplyRes.Data)
                    iSameStatusPass = 0
                    szLastStatus = objData.GetValue(3)
                    Dim objArgs As StatusEventArgs = Nothing
                    If szLastStatus.Length > 0 Then
                        Select Case szLastStatus
                            ' Busy is reported as cancelled but does not end polling, so the loop
                            ' keeps asking until the terminal frees up or another final code
                            ' arrives.
                            Case "42"
                                'Terminal Busy
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, "Terminal Busy", m_iInstanceNo, m_dValue, objData, m_bRefund)
                            ' The generic Processing text is shown only without a status-port
                            ' connection, because that connection supplies its own, more detailed
                            ' messages.
                            Case "47"
                                If m_bWorldPayStatusConnected = False Then
                                    objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eStatus, "Processing", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                End If
                            Case "19"
                                'task aborted
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, "Transaction Aborted", m_iInstanceNo, m_dValue, objData, m_bRefund)
                            Case "9"
                                '35/2713 Cancel request has been processed and the transaction has been cancelled
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, "Transaction Cancelled", m_iInstanceNo, m_dValue, objData, m_bRefund)
                            ' For pay at table, a pending request prompts the operator to press
                            ' Pay Now on the PED; other pay types get a plain waiting message.
                            Case "44" '44 // PENDING (will be in pending state if the list is full because all terminals are busy
                                Select Case m_eWorldPayType
                                    Case cEFTDeviceRec.eWorldPayType.ePayAtTable
                                        objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCancelFromPayAtTable, "Select Pay Now On PED", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                    Case Else
                                        objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eStatus, "Transaction Waiting To Be Sent To PED", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                End Select

                            Case "48" '48 // IN PROGRESS
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eTransactionInProgress, "Transaction In Progress", m_iInstanceNo, m_dValue, objData, m_bRefund)
                            ' Codes 1, 2 and 3 complete the payment, codes 4, 5, 16 and 46 are
                            ' reported as cancelled with StatusMessage text, and 11 is reported as
                            ' an error. Each of these ends the loop.
                            Case "1"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eComplete, "Transaction Approved Online", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "11"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eError, "Connection Refused", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "2"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eComplete, "Transaction Approved OffLine", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "3"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eComplete, "Transaction Approved Manual", m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "4"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, StatusMessage(szLastStatus), m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "5"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, StatusMessage(szLastStatus), m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "16"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, StatusMessage(szLastStatus), m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            Case "46"
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eCanceled, StatusMessage(szLastStatus), m_iInstanceNo, m_dValue, objData, m_bRefund)
                                bExitLoop = True
                            ' Unlisted codes are shown with StatusMessage text, which may read
                            ' "Unknown nn", and polling continues.
                            Case Else
                                objArgs = New StatusEventArgs(StatusEventArgs.eCommand.eStatus, StatusMessage(szLastStatus), m_iInstanceNo, m_dValue, objData, m_bRefund)
                                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                    "Unknown Status Code: " & szLastStatus)
                        End Select
                    End If
                    If objArgs IsNot Nothing Then
                        RaiseEvent OnStatus(Me, objArgs)
                        ' A handler can end the polling loop by setting Disconnect on the
                        ' arguments it received.
                        If objArgs.Disconnect = True Then
                            bExitLoop = True
                            Exit Sub
                        End If
                    End If
                End If

            ' Any failed read (timeout, closed socket and the like) is reported with the socket's
            ' error text and ends polling.
            Case Else
                'I am not quite 100% sure what to do here
                'cancel at bill manager?
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "PollNoTableTransaction Unknown Resonse Code: " & objReplyRes.eErrorCode)

                RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, objReplyRes.ErrorText, m_iInstanceNo, m_dValue, Nothing, m_bRefund))

                bExitLoop = True
        End Select

    End Sub

    ''' <summary>
    ''' Only requests a cancel; the polling thread sends it on its next pass. A second call made
    ''' before that pass has no extra effect.
    ''' </summary>
    Public Sub CancelTransaction()
        If m_eCancelStage = eCancelStage.eNone Then
            m_eCancelStage = eCancelStage.eCancel
        End If
    End Sub

    ''' <summary>
    ''' Background thread for the single-transaction flow. It first handles any reply already
    ''' waiting from the initial sale. It then repeatedly writes a poll (or a one-off cancel), reads
    ''' the reply, and passes it to ProcessStatus until a final status, a write failure or a lost
    ''' connection ends the loop. It always finishes by calling Close, which also shuts down track
    ''' monitoring and both sockets.
    ''' </summary>
    Private Sub PollNoTableTransaction()
        Dim szTransactionData As String = String.Empty
        Dim objDecode As New cWorldPayRecs("", m_szAppPath, m_iPort, m_szIP)

        Dim objPollReplyRes As TCP_REPLY_STRUCT
        Dim bError As Boolean = False
        Dim iTimeout As Integer = 0
        Dim iSameStatusPass As Integer = 0
        Dim iProcessingTick As Integer = 0
        Dim bCancelSend As Boolean = False
        Dim szLastStatus As String = String.Empty
        Dim bExitLoop As Boolean = False
        Dim szError As String = String.Empty
        Dim arrTerm1 As New ArrayList
        arrTerm1.Add("99=0")

        If m_objPollTCPSocket IsNot Nothing Then
            If m_objPollTCPSocket.ConnectedWithPoll Then
                ' The first read happens only when data is already waiting, which
                ' SendNoTableTransaction's 1.1 s pause allows for, so a slow initial reply does
                ' not block here.
                If m_objPollTCPSocket.Available > 0 Then
                    objPollReplyRes = m_objPollTCPSocket.GetReply(arrTerm1, 10, 1)
                    If objPollReplyRes.eErrorCode = eTCPErrorCodes.eCodeSuccess Then
                        ProcessStatus(objPollReplyRes, iSameStatusPass, iTimeout, objDecode, szLastStatus, bExitLoop, m_eWorldPayType, iProcessingTick)
                    Else
                        bError = True

                        szError = objPollReplyRes.ErrorText
                        RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, szError, m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                    End If
                End If
            Else
                bError = True
                szError = "Connection Closed"
                RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, szError, m_iInstanceNo, m_dValue, Nothing, m_bRefund))
            End If
        Else
            bError = True
            szError = "Connection Closed"
            RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, szError, m_iInstanceNo, m_dValue, Nothing, m_bRefund))
        End If

        ' When the initial reply was already final, the poll loop is skipped and the method goes
        ' straight to Close.
        If bExitLoop = False Then
            '?? What do we do with m_szTransRef
            'command,1=[TRANSACTION Ref] 2=[TRANSACTION TYPE]  99=0;
            Dim szCancel As String = String.Empty

            ' Both requests are built once and carry the instance tag in field 101. For reference
            ' "123" and instance 2, the cancel is "1=123" LF "2=41" LF "101=INST2" LF "99=0".
            BuildRequest(szCancel, 1, m_szTransRef)
            BuildRequest(szCancel, 2, "41")
            BuildRequest(szCancel, 101, "INST" & m_iInstanceNo)
            BuildRequest(szCancel, 99, "0")

            BuildRequest(szTransactionData, 1, m_szTransRef)
            BuildRequest(szTransactionData, 2, "40")
            BuildRequest(szTransactionData, 101, "INST" & m_iInstanceNo)
            BuildRequest(szTransactionData, 99, "0")
            If Not m_bWorldPayStatusConnected Then
                RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eStatus, "Waiting For Response", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
            End If
            szError = String.Empty
            While m_bPollNoTableThreadRunning
                If m_objPollTCPSocket IsNot Nothing Then
                    If m_objPollTCPSocket.ConnectedWithPoll Then
                        Dim szData As String = szTransactionData
                        ' Only the eCancel stage swaps in the cancel request; every other stage
                        ' sends the poll.
                        Select Case m_eCancelStage
                            Case eCancelStage.eCancel
                                szData = szCancel
                        End Select

                        If m_objPollTCPSocket.WriteString(szData) Then
                            ' The stage is reset only after a successful write, so a failed write
                            ' keeps the cancel pending for the next pass.
                            If m_eCancelStage <> eCancelStage.eNone Then
                                RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eStatus, "Cancelling Transaction", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                                m_eCancelStage = eCancelStage.eNone
                            End If
                            ' "Transaction Sent" is raised only after the first successful write,
                            ' and only when no status-port connection is providing messages.
                            If bCancelSend = False Then
                                bCancelSend = True
                                If m_bWorldPayStatusConnected = False Then
                                    RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eStatus, "Transaction Sent", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                                End If
                            End If
                            objPollReplyRes = m_objPollTCPSocket.GetReply(arrTerm1, 10, 1)
                            'is this data correct for the last request that would be interesting?
                            ProcessStatus(objPollReplyRes, iSameStatusPass, iTimeout, objDecode, szLastStatus, bExitLoop, m_eWorldPayType, iProcessingTick)
                            If bExitLoop Then
                                Exit While
                            End If
                        Else
                            szError = "Failed To Send Request"
                            bError = True
                            Exit While
                        End If
                    Else
                        szError = "Connection Closed"
                        bError = True
                        Exit While
                    End If
                Else
                    szError = "Connection Closed"
                    bError = True
                    Exit While
                End If
                If iTimeout >= 10 Then
                    RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eTimeout, "", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                End If

                ' About a minute of unchanged status (60 repeats, each with a 1 s sleep) prompts a
                ' cancel on pay-at-table devices only; the counter then restarts.
                If iSameStatusPass >= 60 Then
                    Select Case m_eWorldPayType
                        Case cEFTDeviceRec.eWorldPayType.ePayAtTable
                            RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eCancelFromPayAtTable, "", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                    End Select
                    iSameStatusPass = 0
                End If
                ' A long run of "47" processing replies raises the cancel prompt for every pay
                ' type, not only pay at table.
                If iProcessingTick >= 60 Then
                    RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eCancelFromPayAtTable, "", m_iInstanceNo, m_dValue, Nothing, m_bRefund))
                    iProcessingTick = 0
                End If
            End While
            ' An error recorded inside the loop is reported once, after the loop ends.
            If bError = True Then
                RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eError, szError, m_iInstanceNo, m_dValue, Nothing, m_bRefund))
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' GUIDs of tracks currently being paid through the single-transaction flow. SendWPTracks and
    ''' PollStatusThread skip these tracks so one bill is not sent by both flows.
    ''' </summary>
    Private m_arrProcessingNonTable As New Hashtable
    Private m_objProcessLock As New Object

    Public Function IsProcessing(ByVal szGUID As String) As Boolean
        Dim bProcessing As Boolean = False
        SyncLock m_objProcessLock
            bProcessing = m_arrProcessingNonTable.ContainsKey(szGUID)
        End SyncLock
        Return bProcessing
    End Function

    ''' <summary>
    ''' Marks or unmarks a track GUID under m_objProcessLock. Marking twice is ignored. It returns
    ''' the GUID when marking and String.Empty when clearing.
    ''' </summary>
    Public Function ProcessingTrack(ByVal szGUID As String, ByVal bProcessing As Boolean) As String
        If bProcessing Then
            SyncLock m_objProcessLock
                If m_arrProcessingNonTable.ContainsKey(szGUID) = False Then
                    m_arrProcessingNonTable.Add(szGUID, szGUID)
                End If
            End SyncLock
            Return szGUID
        Else
            SyncLock m_objProcessLock
                If m_arrProcessingNonTable.ContainsKey(szGUID) Then
                    m_arrProcessingNonTable.Remove(szGUID)
                End If
            End SyncLock
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Handles messages from the status port. Only text starting with "INFO:" (any case) and ending
    ''' with "99=0" is used. For example, "INFO:REMOVE_CARD99=0" becomes "REMOVE_CARD", which sets
    ''' the remove-card flag and is shown as "REMOVE CARD". The status is raised with a value of 0.
    ''' </summary>
    Private Sub m_objWorldPayStatus_onStatusDataRecieved(ByVal sender As Object, ByRef e As cTCP.ChipPinEventArgs) Handles m_objWorldPayStatus.onStatusDataRecieved
        Threading.Thread.Sleep(0)
        Dim szData As String = e.Data
        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
            "PollNoTableTransaction onStatusDataRecieved: " & e.Data)
        If szData.ToUpper.StartsWith("INFO:") Then
            ' Mid is 1-based, so starting at 6 drops the five characters of "INFO:".
            szData = Mid(szData, 6)
            If szData.EndsWith("99=0") Then
                szData = Mid(szData, 1, szData.Length - 4)
                If szData.Length > 0 Then
                    If szData = "REMOVE_CARD" Then
                        m_bRemoveCardMessage = True
                    Else
                        m_bRemoveCardMessage = False
                    End If
                    szData = szData.Replace("_", " ")
                    If szData.Length > 0 Then
                        RaiseEvent OnStatus(Me, New StatusEventArgs(StatusEventArgs.eCommand.eStatus, szData, m_iInstanceNo, 0D, Nothing, m_bRefund))
                    End If
                End If
            End If
        End If
    End Sub

    Public Class cStartServerResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public ReadOnly Property WorldPayStatusConnected() As Boolean
        Get
            Return m_bWorldPayStatusConnected
        End Get
    End Property
#End Region

    Public Class cSendNoTableTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Starts one sale or refund. It requires an instance number above 0, connects the poll socket
    ''' and, when configured, the status socket, then sends the request and starts
    ''' PollNoTableTransaction. A failure to connect or send closes both sockets and returns the
    ''' reason in the result; success returns m_bError False.
    ''' </summary>
    Public Function SendNoTableTransaction(ByVal szAppPath As String,
                                           ByVal szIP As String,
                                           ByVal iTransPort As Integer, _
                                           ByVal iInstanceNo As Integer, _
                                           ByVal dValue As Decimal, _
                                           ByVal bRefund As Boolean, _
                                           ByRef objTransaction As cTransaction, _
                                           ByVal eType As cEFTDeviceRec.eWorldPayType, _
                                           ByVal objInstanceSettings As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec, _
                                           ByVal bCNP As Boolean) As cSendNoTableTransactionResult

        m_iPort = iTransPort
        m_szIP = szIP
        m_iInstanceNo = iInstanceNo
        m_dValue = dValue
        m_bRefund = bRefund
        m_szAppPath = szAppPath
        m_bCNP = bCNP
        Dim objMain As New cSendNoTableTransactionResult
        If iInstanceNo > 0 Then
            If m_objPollTCPSocket Is Nothing Then
                m_objPollTCPSocket = New cTCP(False, m_szAppPath, cLog.eLogType.None)
            End If
            If objInstanceSettings.m_bIntraMessageEnabled Then
                If objInstanceSettings.m_lStatusPort > 0 Then
                    m_objWorldPayStatus = New cTCP(False, m_szAppPath, cLog.eLogType.None)
                    m_objWorldPayStatus.Port = objInstanceSettings.m_lStatusPort
                    m_objWorldPayStatus.EnableEvents = True
                    ' The status socket raises events, and its packets are split on "99=0"; the
                    ' receive buffer length passed is 1.
                    m_objWorldPayStatus.RecieveBufferLength = 1
                    m_objWorldPayStatus.AddPacketTerminator("99=0")
                    m_bWorldPayStatusConnected = m_objWorldPayStatus.Connect(CInt(objInstanceSettings.m_lStatusPort), m_szIP, 6)
                End If
            End If
            If m_objPollTCPSocket.IsConnected = False Then
                m_objPollTCPSocket.Connect(m_iPort, m_szIP, 6)
            End If


            ' ConnectedWithPoll decides success, so a socket that connected but does not answer a
            ' poll counts as a failure to connect.
            m_bServerRunning = m_objPollTCPSocket.ConnectedWithPoll

            If m_bServerRunning Then
                ' The reference is generated from the global till number and the current
                ' transaction position.
                m_szTransRef = objTransaction.GenerateLongMediaSeqNo(gblOptions.cThisECR.EcrNo, objTransaction.TransactionPos)
                Dim szData As String = String.Empty
                BuildRequest(szData, 1, m_szTransRef)
                ' A refund negates the value before formatting with 2 decimals, so a refund passed
                ' as -10 is sent as 10.00 with type 20; a sale sends the value as given with type
                ' 0.
                If m_bRefund Then
                    BuildRequest(szData, 2, "20")
                    BuildRequest(szData, 3, cUtilities.FormatNumber(System.Convert.ToDouble(dValue * -1), 2))
                Else
                    BuildRequest(szData, 2, "0")
                    BuildRequest(szData, 3, cUtilities.FormatNumber(System.Convert.ToDouble(dValue), 2))
                End If
                m_eWorldPayType = eType
                ' Pay-at-table devices take the instance tag in field 101; every other pay type
                ' takes it in field 107.
                Select Case m_eWorldPayType
                    Case cEFTDeviceRec.eWorldPayType.ePayAtTable
                        BuildRequest(szData, 101, "INST" & iInstanceNo)
                    Case cEFTDeviceRec.eWorldPayType.ePayPoint
                        BuildRequest(szData, 107, "INST" & iInstanceNo)
                    Case Else
                        BuildRequest(szData, 107, "INST" & iInstanceNo)
                End Select

                ' Card-not-present requests add field 12 with value 1.
                If m_bCNP Then
                    BuildRequest(szData, 12, "1")
                End If
                BuildRequest(szData, 99, "0")
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                    "Sending: " & szData & " IP: " & m_objPollTCPSocket.IP & " Port: " & m_objPollTCPSocket.Port)
                If m_objPollTCPSocket.WriteString(szData) Then
                    ' The 1.1 s pause lets the server's first reply arrive before the poll thread
                    ' starts and checks Available.
                    Threading.Thread.Sleep(1100)
                    m_bPollNoTableThreadRunning = True
                    m_objPollNoTableThread = New Threading.Thread(AddressOf PollNoTableTransaction)
                    m_objPollNoTableThread.IsBackground = True
                    m_objPollNoTableThread.Start()

                Else
                    objMain.m_bError = True
                    objMain.m_szError = "Failed To Send"
                End If
            Else
                objMain.m_bError = True
                objMain.m_szError = "Failed To Connect"
            End If
            If objMain.m_bError Then
                CloseSockets()
            End If
        Else
            objMain.m_bError = True
            objMain.m_szError = "No Instance Number Configured In EFTDevice"
        End If
        Return objMain
    End Function

    ''' <summary>
    ''' Disconnects and releases both sockets; either may already be Nothing.
    ''' </summary>
    Private Sub CloseSockets()
        If m_objPollTCPSocket IsNot Nothing Then
            m_objPollTCPSocket.Disconnect()
            m_objPollTCPSocket = Nothing
        End If
        If m_objWorldPayStatus IsNot Nothing Then
            m_objWorldPayStatus.Disconnect()
            m_objWorldPayStatus = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Parses a packet by splitting each line at its first "=", so values that themselves contain
    ''' "=" are kept whole, unlike cWorldPayRecs.Decode. Lines with nothing before the "=" or
    ''' nothing after it are skipped. For "3=47", iPos is 1, the key is Mid(line,1,1) = "3" and the
    ''' value is Mid(line,3) = "47".
    ''' </summary>
    Public Function Decode(ByVal szData As String) As cWorldPayRecs.cDataRes
        Dim objMain As New cWorldPayRecs.cDataRes
        If szData IsNot Nothing Then
            If szData.Length > 0 Then
                Dim szSplit() As String = szData.Split(vbLf)
                Dim iMessageNo As Integer
                For Each szData1 As String In szSplit
                    If szData1 IsNot Nothing Then
                        If szData1.Length > 0 Then
                            Dim iPos As Integer = szData1.IndexOf("=")
                            If iPos > 0 Then
                                Dim iMessageNo2 As String = Mid(szData1, 1, iPos)
                                Dim szRemain As String = Mid(szData1, iPos + 2)
                                If szRemain.Length > 0 Then
                                    iMessageNo = cUtilities.StringToInt(iMessageNo2)
                                    objMain.AddData(iMessageNo, szRemain)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return objMain
    End Function
    ''' <summary>
    ''' Background loop used in m_bNewStyle mode. It keeps its own socket, reconnects whenever
    ''' needed, sends a fixed request, and decodes every "--"-separated packet in the reply until
    ''' m_bPollTableEntryThreadRunning is cleared. The socket is disconnected when the loop ends.
    ''' </summary>
    Private Sub PollWaitTableEntry()
        Dim objSock As New cTCP(False, m_szAppPath, cLog.eLogType.None)
        Dim szData As String = "1=12" & vbLf & "2=42" & vbLf & "99=0" & vbLf
        Dim objReply As TCP_REPLY_STRUCT
        While m_bPollTableEntryThreadRunning
            If objSock.ConnectedWithPoll = False Then
                objSock.Connect(m_iPort, m_szIP, 5)
            End If
            If objSock.ConnectedWithPoll Then
                If objSock.WriteString(szData) Then
                    objReply = objSock.GetReply(m_arrTerm, 10, 0)
                    If objReply.eErrorCode = eTCPErrorCodes.eCodeSuccess Then
                        Dim arrString As ArrayList = cUtilities.SplitString(objReply.Data, "--" & vbLf)
                        For Each szData1 As String In arrString
                            If szData1 IsNot Nothing Then
                                If szData1.Length > 0 Then
                                    Dim objResult As cWorldPayHosp.cWorldPayRecs.cDataRes = Decode(szData1)
                                    If objResult.GetValue(53).Length > 0 Then
                                        Threading.Thread.Sleep(0)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End While
        If objSock IsNot Nothing Then
            objSock.Disconnect()
            objSock = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Checks that the server answers, starting it locally when needed, and then starts monitoring
    ''' in one of two modes. It returns an error only for a missing IP or a server that still does
    ''' not answer; the monitoring setup below runs either way.
    ''' </summary>
    Public Function Start() As cStartServerResult
        Dim objMain As New cStartServerResult
        If m_szIP.Length > 0 Then
            If m_objPollTCPSocket Is Nothing Then
                m_objPollTCPSocket = New cTCP(False, m_szAppPath, cLog.eLogType.None)
            End If
            If m_objPollTCPSocket.IsConnected = False Then
                m_objPollTCPSocket.Connect(m_iPort, m_szIP, 6)
            End If

            m_bServerRunning = m_objPollTCPSocket.ConnectedWithPoll
            ' This connection is only a probe; SendNoTableTransaction reconnects when it needs the
            ' socket.
            m_objPollTCPSocket.Disconnect()

            ' The server counts as local when the address is loopback or equals this till's own
            ' IP. Only then may it be launched from here.
            Dim bLocal As Boolean = False
            If m_szIP = "127.0.0.1" Then bLocal = True
            If m_szIP = m_objThisEcr.IPAddress Then bLocal = True
            If m_szIP.Length = 0 Then bLocal = True


            If m_bServerRunning = False Then
                If bLocal Then
                    ' The start script runs only when its folder and file exist and no window
                    ' titled "Hospitality Server" is already open, so an existing instance is not
                    ' started twice.
                    If cUtilities.DirectoryExists("C:\YESEFT") Then
                        If cUtilities.FileExists("C:\YESEFT\StartHospitalityServer.bat") Then
                            If cSendMessage.WindowTitleOpen("Hospitality Server") = False Then
                                Dim objRes As cRunProgram.cRunProgramResult = New cRunProgram().RunProgram(m_szAppPath, "C:\YESEFT\StartHospitalityServer.bat", _
                                                String.Empty, Nothing, cRunProgram.eWindowStyle.Minimized, "C:\YESEFT", False, False)

                                If objRes.m_bOK Then
                                    System.Threading.Thread.Sleep(1000)
                                    m_objPollTCPSocket.Connect(m_iPort, m_szIP, 15)
                                    m_bServerRunning = m_objPollTCPSocket.ConnectedWithPoll
                                    m_objPollTCPSocket.Disconnect()
                                    ' If the first 1 s wait was too short, the probe is retried
                                    ' once, but only when the server window has appeared.
                                    If m_bServerRunning = False Then
                                        If cSendMessage.WindowTitleOpen("Hospitality Server") Then
                                            System.Threading.Thread.Sleep(1000)
                                            m_objPollTCPSocket.Connect(m_iPort, m_szIP, 15)
                                            m_bServerRunning = m_objPollTCPSocket.ConnectedWithPoll
                                            m_objPollTCPSocket.Disconnect()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If m_bServerRunning = False Then
                'ok something went wrong
                objMain.m_bError = True
                objMain.m_szError = "Failed To Connect To: " & m_szIP & " Port: " & m_iPort
            Else
                ' Once the server answers, its windows are minimised when found.
                Dim hWnd As IntPtr = cSendMessage.WindowHandle("Hospitality Server")
                If hWnd <> IntPtr.Zero Then
                    NativeMethods.ShowWindow(hWnd, NativeMethods.SHOW_WINDOW.SW_MINIMIZE)
                End If
                hWnd = cSendMessage.WindowHandle("EVT-Interface Server")
                If hWnd <> IntPtr.Zero Then
                    NativeMethods.ShowWindow(hWnd, NativeMethods.SHOW_WINDOW.SW_MINIMIZE)
                End If
            End If
            If m_bNewStyle Then
                m_bPollTableEntryThreadRunning = True
                m_objPollNoTableThread = New Threading.Thread(AddressOf PollWaitTableEntry)
                m_objPollNoTableThread.IsBackground = True
                m_objPollNoTableThread.Start()
            Else
                ' The watcher is created once, on the TrackMaster folder under the application
                ' path; its events call SendWPTracks when sequence polling is off.
                If m_objWatchfolder Is Nothing Then
                    m_objWatchfolder = New System.IO.FileSystemWatcher()
                    m_objWatchfolder.Path = m_szAppPath & "TrackMaster"
                    m_objWatchfolder.EnableRaisingEvents = True
                End If
                m_bWorldPayPolling = True
                ' Sequence mode starts the shared PollStatusThread once; otherwise any existing
                ' one is aborted, because each record will run its own DoWork thread.
                If m_bSequencePolling Then
                    If m_objPollStatusThread Is Nothing Then
                        m_objPollStatusThread = New System.Threading.Thread(AddressOf PollStatusThread)
                        m_objPollStatusThread.IsBackground = True
                        m_objPollStatusThread.Start()
                    End If
                Else
                    If m_objPollStatusThread IsNot Nothing Then
                        cUtilities.ThreadAbort(m_objPollStatusThread)
                        m_objPollStatusThread = Nothing
                    End If
                End If

                Dim objTrackMaster As New cTrackingMaster
                Dim objRearch As cTrackMasterRec
                Dim objRecs As cWorldPayRecs
                Dim objLnk As New ciLinkQueue
                ' Recovers requests queued as sent to the server. Each item is rebuilt into a
                ' record (Ref2 as WPID, Ref1 as reference) and matched to its track. A
                ' still-unpaid matching position is handed to HandleTrans with the queued
                ' reference, so monitoring resumes under the same server reference. Anything stale
                ' is collected for removal.
                Dim arrWP As ArrayList = objLnk.GetQueue(ciLinkQueue.ciLinkQueueRec.eType.eWorldPaySend)
                Dim arrDelete As New ArrayList
                If arrWP.Count > 0 Then
                    For Each objLink As ciLinkQueue.ciLinkQueueRec In arrWP
                        objRecs = New cWorldPayRecs(objLink.Ref2, m_szAppPath, m_iPort, m_szIP)
                        objRecs.TransRef = objLink.Ref1
                        objRecs.TransValue = objLink.TransValue
                        objRecs.TransGUID = objLink.TransGUID
                        objRecs.TransPOS = objLink.TransPOS
                        If objTrackMaster.Open("Select * From TrackingMaster Where TrackFileName='" & objRecs.TransGUID.Replace("'", "''") & "' AND IsBackup=0 And LocalTrack=0", False) Then
                            If Not objTrackMaster.EOF Then

                                objRearch = New cTrackMasterRec
                                objRearch.InitFromDatabase(objTrackMaster)
                                Dim szTrackPath As String = objRearch.GetTrackPath(m_szAppPath)
                                If szTrackPath.Length > 0 Then
                                    Dim szError As String = String.Empty
                                    Dim objTrans As cTransaction = cTransaction.Deserialize(szTrackPath, False, szError)
                                    If objTrans IsNot Nothing Then
                                        If objTrans.ValidEFTTrack(True) Then

                                            For Each objTransLine As cTransactionItems In objTrans.Transactions.Items
                                                If objTransLine.CashedOff = False Then
                                                    If objTransLine.TransPos = objLink.TransPOS Then
                                                        objTrans.TransactionPos = objLink.TransPOS

                                                        ' A track whose position has nothing left to pay was
                                                        ' settled elsewhere, so its server request is
                                                        ' removed instead of resumed.
                                                        If objTrans.TotalToPay(False) <> 0 Then
                                                            HandleTrans(objTrans, Nothing, objLink.Ref1, objRearch)
                                                        Else
                                                            'ok so all cashed off so backed up on close table
                                                            arrDelete.Add(objRecs)
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Else
                                            arrDelete.Add(objRecs)
                                        End If
                                    Else
                                        arrDelete.Add(objRecs)
                                    End If
                                Else
                                    arrDelete.Add(objRecs)
                                End If
                            Else
                                arrDelete.Add(objRecs)
                            End If
                        End If
                        objTrackMaster.Close()
                    Next
                End If
                ' Each stale record is fresh, with status eNone, so Remove_New sends a delete
                ' (type 41) before the queue entry is dropped.
                If arrDelete.Count > 0 Then
                    For Each objDel As cWorldPayRecs In arrDelete
                        objDel.Remove_New()
                        objLnk.RemoveItem(ciLinkQueue.ciLinkQueueRec.eType.eWorldPaySend, objDel.TransRef, objDel.WPID)
                    Next
                End If
                ' Without sequence polling nothing else triggers a scan at start-up, so the tracks
                ' are scanned once here.
                If m_bSequencePolling = False Then
                    SendWPTracks()
                End If
            End If
        Else
            objMain.m_bError = True
            objMain.m_szError = "No Remote IP Address"
        End If
        Return objMain
    End Function
    ''' <summary>
    ''' Shared poller used in sequence mode. Each pass polls every record that is not busy in the
    ''' single-transaction flow over one temporary socket, disconnects, and rescans the tracks; the
    ''' pass then sleeps 1.2 s. Exceptions end the pass or the thread without being reported.
    ''' </summary>
    Private Sub PollStatusThread()
        Try
            While m_bWorldPayPolling
                If m_arrWordPayTracks.Count > 0 Then
                    Dim objSock As New cTCP(False, m_szAppPath, cLog.eLogType.None)
                    Try
                        Dim objEnum As IDictionaryEnumerator
                        ' Iterates a clone, because PollEnded and SendWPTracks can remove entries
                        ' from the live table while records are being polled.
                        objEnum = CType(m_arrWordPayTracks.Clone, Hashtable).GetEnumerator
                        While objEnum.MoveNext
                            Dim objTemp As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                            Dim objRec As cWorldPayRecs = CType(objTemp.Value, cWorldPayRecs)
                            If IsProcessing(objRec.TransGUID) = False Then
                                If objSock.ConnectedWithPoll = False Then
                                    objSock.Connect(m_iPort, m_szIP, 5)
                                End If
                                If objSock.ConnectedWithPoll Then
                                    objRec.PollProc(objSock)
                                End If
                            End If
                        End While

                    Catch ex As Exception

                    Finally
                        If objSock IsNot Nothing Then
                            objSock.Disconnect()
                            objSock = Nothing
                        End If
                    End Try
                End If
                ' Rescans every pass, so records for tracks that disappeared are stopped and new
                ' unpaid tracks are picked up.
                SendWPTracks()
                'connect to the evt server and poll the if responding
                If m_bWorldPayPolling Then
                    System.Threading.Thread.Sleep(1200)
                End If
            End While

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops both flows. It clears the polling flag, stops every monitored record and empties the
    ''' table, closes both sockets, and aborts the status thread only while it is running.
    ''' PollNoTableTransaction also calls it when it finishes, so ending a single transaction shuts
    ''' down track monitoring as well.
    ''' </summary>
    Public Sub Close()
        m_bWorldPayPolling = False
        If m_arrWordPayTracks.Count > 0 Then
            Try
                Dim objEnum As IDictionaryEnumerator
                objEnum = CType(m_arrWordPayTracks.Clone, Hashtable).GetEnumerator
                While objEnum.MoveNext
                    Dim objTemp As DictionaryEntry = CType(objEnum.Current, DictionaryEntry)
                    Dim objRec As cWorldPayRecs = CType(objTemp.Value, cWorldPayRecs)
                    objRec.StopMonitor()
                End While
            Catch ex As Exception

            End Try
            m_arrWordPayTracks.Clear()
        End If
        CloseSockets()
        If m_objPollStatusThread IsNot Nothing Then
            Try
                If m_objPollStatusThread.ThreadState = System.Threading.ThreadState.Running Then
                    cUtilities.ThreadAbort(m_objPollStatusThread)
                End If
            Catch ex As Exception

            End Try
            m_objPollStatusThread = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Any change, creation or deletion in the TrackMaster folder triggers a rescan, but only while
    ''' polling is on and sequence polling is off.
    ''' </summary>
    Private Sub m_objWatchfolder_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles m_objWatchfolder.Changed, m_objWatchfolder.Created, m_objWatchfolder.Deleted
        If m_bWorldPayPolling AndAlso m_bSequencePolling = False Then
            SendWPTracks()
        End If
    End Sub

#Region "SagePayCode"
    ''' <summary>
    ''' Chooses the clerk recorded against a payment. Marker mode uses the last active clerk on the
    ''' bill, and opener mode looks up the clerk who first sold an item. When neither gives a clerk,
    ''' it falls back to the last active clerk, and it may still return Nothing.
    ''' </summary>
    Private Function GetClerkForTrans(ByVal objTrans As cTransaction, _
                                      ByVal objTrackRec As cTrackMasterRec) As cClerkRec
        Dim objClerk As cClerkRec = Nothing
        Dim objMstr As New cClerk
        '1.05.03.0028
        'In the case of a pay at table payment / refund, Which clerk will be linked
        'to the transaction? current behaviour is the last clerk on the bill,
        'is this correct or should it be the clerk that opened the table?
        '(there are database settings to show the clerk by the opening clerk)
        'this approach could be used here

        If m_objThisEcr IsNot Nothing Then
            Select Case m_objThisEcr.BillManagerClerkType
                Case cECRRec.eBillMgrClerkType.eMarker
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                        "Using Last Clerk")
                    objClerk = objTrans.LastActiveClerk
                Case cECRRec.eBillMgrClerkType.eOpener
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                        "Using TrackOwner Clerk: " & objTrackRec.m_lFirstClerkSoldItem)

                    If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                        objClerk = objMstr.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If objClerk Is Nothing Then
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                "Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem)
                        End If
                    End If
            End Select
        End If
        If objClerk Is Nothing Then
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "Using Last Active Clerk (defualt)")
            objClerk = objTrans.LastActiveClerk
        End If
        If objClerk IsNot Nothing Then
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "GetClerkForTrans = " & objClerk.ClerkNumberAndName)
        Else
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "Clerk NULL In GetClerkForTrans")
        End If

        Return objClerk
    End Function
    ''' <summary>
    ''' Writes an accepted payment from the server into its track. It loads the track by GUID, skips
    ''' a terminal reference that is already on the bill, picks the EFT media, and adds cashback,
    ''' charity and gratuity lines before the media itself. It then runs ProcessMediaFinal and sets
    ''' bRemoved when the transaction has been finalised.
    ''' </summary>
    Private Sub AddWorldPayPayment(ByVal objWPRec As cWorldPayRecs, _
                                   ByVal objWorldPayTrec As cWorldPayTRecord, _
                                   ByRef bRemoved As Boolean)
        If objWorldPayTrec.TransactionAccepted Then
            Dim objMstr As New cTrackingMaster
            Dim objTrackRec As cTrackMasterRec = Nothing
            Dim objArgs As New PosLinkKeyEventArgs
            Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency)
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "In AddWorldPayPayment For Ref: " & objWPRec.TransGUID & " TransPOS: " & objWPRec.TransPOS & " TransRef: " & objWPRec.TransRef & " Key: " & objWPRec.TransKey)
            If objMstr.Open("Select * From TrackingMaster Where TrackFileName='" & objWPRec.TransGUID.Replace("'", "''") & _
                    "' AND IsBackup=0 And LocalTrack=0", False) Then
                If objMstr.EOF = False Then
                    objTrackRec = New cTrackMasterRec
                    objTrackRec.InitFromDatabase(objMstr)

                    ' A track locked on another till is only logged; the payment is still added.
                    If objTrackRec.m_iOnEcr > 0 Then
                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                            "In AddWorldPayPayment For Ref: " & objWPRec.TransGUID & " TransPOS: " & _
                                            objWPRec.TransPOS & " TransRef: " & objWPRec.TransRef & " Key: " & objWPRec.TransKey & _
                                            " Warning Locked On Ecr: " & objTrackRec.m_iOnEcr)

                    End If

                    Dim szError As String = String.Empty
                    Dim objTrans As cTransaction = cTransaction.Deserialize(objTrackRec.GetTrackPath(m_szAppPath), False, szError)
                    If objTrans IsNot Nothing Then
                        ' This check against the saved track still applies after the record's own
                        ' in-memory deduplication has been lost, for example when the record is
                        ' recreated after a restart.
                        If objTrans.GetLineItemsWithRef(cTransItem.eLineTypes.eEFTPayment, objWorldPayTrec.TerminalIDAndSequence) IsNot Nothing Then
                            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                            "Not Adding as REF Already Added: " & objWorldPayTrec.TerminalIDAndSequence)
                        Else
                            Dim lLastLocation As Long = objTrans.GetLastEcrLocationUsed(m_objThisEcr)
                            objTrans.TransactionPos = objWPRec.TransPOS
                            Dim objMedia As cMediaRec = Nothing
                            Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrackRec)
                            Dim objMstr2 As New cMedia


                            Dim objMedia2 As cMediaRec = Nothing
                            objMedia = objMstr2.FindCache(m_objThisEcr.BillManagerEFTMediaNo)
                            ' When the configured media is not in the cache, the first EFT media
                            ' found while enumerating the cache is used; enumeration order is
                            ' whatever the Hashtable yields.
                            If objMedia Is Nothing Then
                                'this might be 0 because under scon this can change based on what type of card has been added
                                Dim objMedias As Hashtable = objMstr2.GetCache
                                If objMedias IsNot Nothing Then
                                    Dim objEnum As IDictionaryEnumerator = objMedias.GetEnumerator
                                    Dim objTemp As DictionaryEntry
                                    While objEnum.MoveNext
                                        objTemp = CType(objEnum.Current, DictionaryEntry)
                                        objMedia2 = CType(objTemp.Value, cMediaRec)
                                        If objMedia2.MediaType = cMediaRec.eNumMediaTypes.eEFT Then
                                            objMedia = objMedia2
                                            Exit While
                                        End If
                                    End While
                                End If
                            End If

                            If objMedia IsNot Nothing Then
                                Dim objProc As cProcessMediaFinalResult
                                ' The subtotal is prepared only once per transaction, before any
                                ' payment lines are added.
                                If objTrans.DoneSubTotal = False Then
                                    m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objArgs, True, False, False, True, cLog.eLogType.WorldPay)
                                End If
                                Dim objItem As cTransItem
                                Dim lMediaSeqNo As Long = objWPRec.TransRef
                                Dim lSwapMedia As Long = 0
                                Dim szGuestName As String = String.Empty
                                If objWorldPayTrec.CashBackValue <> 0 Then
                                    objTrans.AddEFTCashBack(Nothing, objCurrencySettings.CurrencySymbol, _
                                                            objWorldPayTrec.CashBackValue, objClerk, m_objThisEcr, _
                                                            Nothing, Nothing, Nothing, Nothing, cGlobalOptions.GetOption.CashBackMediaNo, _
                                                            0, String.Empty, objMedia, 0, 0D, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.CashBackNotCashable), _
                                                            0, String.Empty, lLastLocation, cTransItem.eAddSource.eEposConnect, False, objCurrencySettings.BaseCurrency)

                                End If
                                If objWorldPayTrec.CharityDonationValue <> 0 Then
                                    objTrans.AddEFTCharityDonation(Nothing, objCurrencySettings.CurrencySymbolFormatted, objWorldPayTrec.CharityDonationValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, 0, cTransItem.eAddSource.eEposConnect, False, 0)
                                End If
                                If objWorldPayTrec.GratuityValue <> 0 Then
                                    objTrans.AddEFTGratuity(Nothing, objCurrencySettings.CurrencySymbol, objWorldPayTrec.GratuityValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, cTransItem.eAddSource.eEposConnect, lMediaSeqNo.ToString)
                                End If

                                ' The receipt option is fetched before the media is added, and its
                                ' receipt number and setting are passed to ProcessMediaFinal.
                                Dim objStatus As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(m_szAppPath, objTrans, m_objThisEcr.GetFlag2(cECRRec.eFlags2.ShowReceiptOffBM), m_objEngine.RecieptOn, m_objThisEcr.BillManagerPrinterNo)
                                Dim objSwap As cEFTCardMappings.CheckSwapMediaResult = New cEFTCardMappings().CheckSwapMedia(m_szAppPath, objWorldPayTrec.CardType, cLog.eLogType.WorldPay)
                                lSwapMedia = objSwap.m_lSwapMedia
                                szGuestName = objSwap.m_szGuestName
                                Dim objMedia3 As cMediaRec = Nothing
                                ' A card-type mapping can switch the payment to a different media.
                                ' The mapped media is used only when it exists in the cache, and
                                ' only the unmapped path keeps the guest name.
                                If lSwapMedia > 0 Then
                                    objMedia3 = objMstr2.FindCache(lSwapMedia)
                                End If

                                Dim iKeep1 As Integer = 0
                                Dim iKeep2 As Integer = 0
                                Dim iKeep3 As Integer = 0
                                If objMedia3 Is Nothing Then
                                    m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iKeep1, iKeep2, iKeep3, True, objMedia, objClerk, objArgs, Nothing, True, Nothing, Nothing, Nothing)
                                    objItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objMedia, _
                                                                objWorldPayTrec.TotalValue, objClerk, m_objThisEcr, Nothing, _
                                                                Nothing, Nothing, -1, objWorldPayTrec.CardNumber, 0, _
                                                                Nothing, System.DateTime.MinValue, szGuestName, lMediaSeqNo, objWorldPayTrec.Token, _
                                                                String.Empty, String.Empty, 0, 0, 0, 0, String.Empty, 1, False, lLastLocation, 0, _
                                                                cTransItem.eAddSource.eEposConnect, objWorldPayTrec.TerminalIDAndSequence, String.Empty, 0, objWorldPayTrec.CardNoHash, 0, 0, 0, objWorldPayTrec.AuthCode, objCurrencySettings.BaseCurrency, 0, String.Empty, String.Empty, String.Empty, objWorldPayTrec.AuthDateTime, objWorldPayTrec.ConvertedCurrencyName, objWorldPayTrec.CardIssueCode, objWorldPayTrec.CardIssueCodeDesc, 0, String.Empty)
                                Else

                                    m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iKeep1, iKeep2, iKeep3, True, objMedia3, objClerk, objArgs, Nothing, True, Nothing, Nothing, Nothing)
                                    objItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objMedia3, objWorldPayTrec.TotalValue, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, objWorldPayTrec.CardNumber, 0, Nothing, System.DateTime.MinValue, String.Empty, lMediaSeqNo, objWorldPayTrec.Token, String.Empty, String.Empty, 0, 0, 0, 0, String.Empty, 1, False, lLastLocation, 0, cTransItem.eAddSource.eEposConnect, objWorldPayTrec.TerminalIDAndSequence, String.Empty, 0, objWorldPayTrec.CardNoHash, 0, 0, 0, objWorldPayTrec.AuthCode, objCurrencySettings.BaseCurrency, 0, String.Empty, String.Empty, String.Empty, objWorldPayTrec.AuthDateTime, objWorldPayTrec.ConvertedCurrencyName, objWorldPayTrec.CardIssueCode, objWorldPayTrec.CardIssueCodeDesc, 0, String.Empty)
                                End If
                                Dim szDebug As String = String.Empty
                                If objTrans IsNot Nothing Then
                                    szDebug = objTrans.TrackDescription
                                End If
                                If Not objItem Is Nothing Then
                                    szDebug &= " Media: " & objItem.Offset & " - " & objItem.Description & " Val: " & objItem.TotalValue
                                End If

                                objProc = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, _
                                                                     objMedia, False, -1, objItem, True, objClerk, _
                                                                        0, _
                                                                        objStatus.ReceiptNo, Nothing, False, False, objArgs, Nothing, True, False, Nothing, lLastLocation, cTransItem.eAddSource.eEposConnect, Nothing, Nothing, Nothing, False, False, objStatus.ReceiptOn, m_objEngine.TabNotifications)
                                If objProc.m_iRetCode <> 0 Then
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "**** WARNING  ProcessMediaFinal Returned: " & objProc.m_iRetCode & " " & objProc.m_szText & " ****")
                                Else
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "ProcessMediaFinal Returned OK")
                                End If
                                ' When objTrans is still set after ProcessMediaFinal, the bill is
                                ' not final: pending sales are written and the track is saved.
                                ' When it has become Nothing, the transaction was finalised and
                                ' bRemoved tells the caller to mark the record complete.
                                If objTrans IsNot Nothing Then
                                    m_objEngine.WritePendingSales(objTrans, m_szAppPath, m_objThisEcr, m_objThisEcr.BusinessDate, _
                                        False, m_objThisEcr.SendSalesToTerminal, 0, objClerk, False, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowReceiptInPrintStream))
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                            "**** TRANS NOT YET FINAL **** " & szDebug)
                                    cUtilities.SerializeWithVerify(objTrans, objTrackRec.GetTrackPath(m_szAppPath))
                                Else
                                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "**** TRANS FINAL **** " & szDebug)
                                    bRemoved = True
                                End If
                            End If
                        End If

                    Else
                        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, "De-Serialize Failed For BILLRESULT Err: " & szError)
                    End If
                Else
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, "ProcessBill Result Failed To Find TrackMaster Record ID: " & objWPRec.TransGUID)
                End If
            Else
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, "Query Failed: Select * From " & objMstr.TableName & " Where ID=" & objWPRec.TransGUID)
            End If
            objMstr.Close()
        Else
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                "Transaction Not Accepted TransResult: " & objWorldPayTrec.TransResult)
        End If
    End Sub
    Public Event OnTransactionQuestion(ByVal sender As Object, ByVal e As OnTransactionQuestionEventArgs)


    ''' <summary>
    ''' Starts monitoring one transaction position, or refreshes a record that already exists. A new
    ''' record is created only when something is left to pay. It gets the printed bill text, a
    ''' server reference (the one passed in, or a new one when that is empty or "0"), event handlers
    ''' and a started monitor. An existing record is removed from arrFoundTracks, so SendWPTracks
    ''' does not stop it.
    ''' </summary>
    Private Sub HandleTrans(ByVal objTrans As cTransaction, _
                            ByRef arrFoundTracks As Hashtable, _
                                ByVal szTransRef As String, _
                                ByVal objTrackRec As cTrackMasterRec)

        'ok we might already be monitoring this one
        Dim szKey As String = objTrans.TransactionGUID & "-" & objTrans.TransactionPos
        If m_arrWordPayTracks.ContainsKey(szKey) = False Then
            Dim dTotal As Decimal = objTrans.TotalToPay(False)

            If dTotal <> 0 Then
                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                        "New WP Track For Key: " & szKey & " Total: " & dTotal)
                Dim objNewRec As New cWorldPayRecs(objTrans.WorldPayID, m_szAppPath, m_iPort, m_szIP)
                objNewRec.TrackType = objTrans.TrackType
                objNewRec.TrackOffset = objTrans.Offset
                objNewRec.TransPOS = objTrans.TransactionPos
                objNewRec.TransGUID = objTrans.TransactionGUID
                objNewRec.TransValue = dTotal

                '1.05.03.0028
                'In the case of a pay at table payment / refund, Which clerk will be linked
                'to the transaction? current behaviour is the last clerk on the bill,
                'is this correct or should it be the clerk that opened the table?
                '(there are database settings to show the clerk by the opening clerk)
                'this approach could be used here
                Dim objClerk As cClerkRec = GetClerkForTrans(objTrans, objTrackRec)
                If Not objClerk Is Nothing Then
                    Dim objPrinting As cPrinting.cPrintResult = cPrinting.PrintBill(Nothing, objTrans, 1, False, objClerk, True, cPrinting.eStubPrintOptions.eNone, True, 0, 0, Nothing, True, False, m_objThisEcr, cPrinting.eNumSendType.ePrinter, True, Nothing, Nothing, Nothing, False, True)
                    Dim szBillText As String = String.Empty
                    If Not objPrinting Is Nothing Then
                        If Not objPrinting.PrintDocument Is Nothing Then
                            szBillText = objPrinting.PrintDocument.PrintText
                            ' These characters are stripped from the bill text before it is
                            ' wrapped in braces in field 98.
                            szBillText = szBillText.Replace("&", "")
                            szBillText = szBillText.Replace("<", "")
                            szBillText = szBillText.Replace(">", "")
                            szBillText = szBillText.Replace(";", "")
                            szBillText = szBillText.Replace("!", "")
                            szBillText = szBillText.Replace("£", "")
                            objNewRec.BillText = szBillText
                        End If
                    End If
                End If
                ' A reference of "0" counts as none, so a new reference is generated.
                If szTransRef = "0" Then
                    szTransRef = ""
                End If
                ' A newly generated reference is saved into the track file before monitoring
                ' starts.
                If szTransRef.Length = 0 Then
                    objNewRec.TransRef = objTrans.GenerateLongMediaSeqNo(m_objThisEcr.EcrNo, objNewRec.TransPOS)
                    cUtilities.SerializeWithVerify(objTrans, objTrackRec.GetTrackPath(m_szAppPath))
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, "Allocated New TransRef: " & objNewRec.TransRef _
                            & " For Key:  " & szKey & " Offset: " & objNewRec.TrackOffset & " Type: " & objNewRec.TrackType)
                Else
                    objNewRec.TransRef = szTransRef
                    cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, "Use Existing TransRef: " & objNewRec.TransRef _
                    & " For Key:  " & szKey & " Offset: " & objNewRec.TrackOffset & " Type: " & objNewRec.TrackType)

                End If

                AddHandler objNewRec.OnTransactionResponse, AddressOf m_objWPREc_OnTransactionResponse
                AddHandler objNewRec.OnTransactionStatus, AddressOf m_objWPREc_OnTransactionStatus
                AddHandler objNewRec.PollEnded, AddressOf m_objWPREc_PollEnded
                AddHandler objNewRec.OnTransactionSend, AddressOf m_objWPREc_OnTransactionSend
                AddHandler objNewRec.PollRunning, AddressOf m_objWPREc_PollRunning

                ' The record is added to the table after StartMonitor returns, whatever the
                ' outcome of its send. A threaded record's DoWork may already be running when the
                ' add happens.
                objNewRec.StartMonitor(m_bSequencePolling)
                m_arrWordPayTracks.Add(szKey, objNewRec)
            End If
        Else
            Dim objRec As cWorldPayRecs = CType(m_arrWordPayTracks.Item(szKey), cWorldPayRecs)
            ' The bill total is not changed while the record is handing payments to the owner, so
            ' a total updated mid-payment cannot trigger a resend of a stale amount.
            If objRec.ProcessingPayments = False Then
                objRec.TransValue = objTrans.TotalToPay(False)

                Dim eCurrent As cWorldPayRecs.eWorldPayStatus = objRec.PolledStatus

            End If
            If arrFoundTracks IsNot Nothing Then
                If arrFoundTracks.ContainsKey(objRec.TransKey) Then
                    arrFoundTracks.Remove(objRec.TransKey)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Synchronises the monitored records with TrackingMaster. It starts from a clone of the
    ''' current table, and each track still found unpaid is removed from that clone by HandleTrans.
    ''' For example, if the table holds A-1 and B-2 and the scan finds only A-1, then B-2 is
    ''' stopped, dropped from the queue and removed. Without sequence polling it first waits 1 s.
    ''' </summary>
    Private Sub SendWPTracks()
        If Not m_bSequencePolling Then
            System.Threading.Thread.Sleep(1000)
        End If
        ' SyncLock is re-entrant on the same thread, so a PollEnded handler raised synchronously
        ' by StopMonitor below can take m_objTrackLock again without blocking.
        SyncLock m_objTrackLock
            Dim objMstr As New cTrackingMaster
            Dim objTrackRec As cTrackMasterRec
            Dim objRec As cWorldPayRecs
            Dim arrFoundTracks As Hashtable
            Try
                arrFoundTracks = CType(m_arrWordPayTracks.Clone(), Hashtable)
            Catch ex As Exception
                arrFoundTracks = New Hashtable
            End Try

            'clone so we dont get changed errors
            If objMstr.Open("Select * From TrackingMaster Where OnEcr=0 And IsBackup=0 And LocalTrack=0", True) Then
                While objMstr.EOF = False
                    objTrackRec = New cTrackMasterRec
                    objTrackRec.InitFromDatabase(objMstr)
                    Dim bOK As Boolean = False
                    ' Only clerk, table and tab tracks whose show flag is set are monitored; other
                    ' track types are skipped.
                    Select Case objTrackRec.m_Type
                        Case cTransaction.eTrackType.eClerk
                            If m_bShowClerks Then
                                bOK = True
                            End If
                        Case cTransaction.eTrackType.eTable
                            If m_bShowTables Then
                                bOK = True
                            End If
                        Case cTransaction.eTrackType.eTab
                            If m_bShowTabs Then
                                bOK = True
                            End If
                    End Select
                    If bOK Then
                        ' Tracks currently paid through the single-transaction flow are skipped,
                        ' so they stay in arrFoundTracks and are stopped below.
                        bOK = Not IsProcessing(objTrackRec.GUID)
                    End If
                    If bOK Then
                        Dim szTrackPath As String = objTrackRec.GetTrackPath(m_szAppPath)
                        If szTrackPath.Length > 0 Then
                            Dim szError As String = String.Empty
                            Dim objTrans As cTransaction = cTransaction.Deserialize(szTrackPath, False, szError)
                            If objTrans IsNot Nothing Then
                                If objTrans.ValidEFTTrack(True) Then
                                    ' Each position that is not cashed off gets its own record.
                                    ' TransactionPos is set first so HandleTrans builds the right
                                    ' key and amount.
                                    For Each objTransLine As cTransactionItems In objTrans.Transactions.Items
                                        If objTransLine.CashedOff = False Then
                                            objTrans.TransactionPos = objTransLine.TransPos
                                            Try
                                                HandleTrans(objTrans, arrFoundTracks, objTransLine.MediaSeqNo, objTrackRec)
                                            Catch ex As Exception
                                                cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                                    "In SendWPTracks EX In HandleTrans: " & ex.Message)
                                            End Try
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    objMstr.MoveNext()
                End While
            End If
            objMstr.Close()

            If arrFoundTracks.Count > 0 Then
                'close the connections to these as they have no track
                Dim arrDelete As New ArrayList

                Dim objEnum1 As IDictionaryEnumerator
                objEnum1 = arrFoundTracks.GetEnumerator
                While objEnum1.MoveNext
                    Dim objTemp1 As DictionaryEntry = CType(objEnum1.Current, DictionaryEntry)
                    objRec = CType(objTemp1.Value, cWorldPayRecs)
                    objRec.StopMonitor()
                    Dim objLink As New ciLinkQueue
                    objLink.RemoveItem(ciLinkQueue.ciLinkQueueRec.eType.eWorldPaySend, objRec.TransRef, objRec.WPID)
                    arrDelete.Add(objRec)
                End While

                If arrDelete.Count > 0 Then
                    For Each objDel As cWorldPayRecs In arrDelete
                        If m_arrWordPayTracks.ContainsKey(objDel.TransKey) Then
                            m_arrWordPayTracks.Remove(objDel.TransKey)
                        End If
                    Next
                End If
            End If
        End SyncLock

    End Sub
    ''' <summary>
    ''' Reacts to a record's status. In progress takes the EFT lock on the track once; complete,
    ''' no-transaction and cancelled stop the monitor; partial and pending release the lock this
    ''' record took.
    ''' </summary>
    Private Sub m_objWPREc_OnTransactionStatus(ByVal sender As Object, ByVal e As cWorldPayRecs.WPEventArgs)
        Dim objRec As cWorldPayRecs = CType(sender, cWorldPayRecs)
        If e.m_bMsgChanged Then
            cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                         "In OnTransactionStatus Status: " & objRec.PolledStatus)

        End If
        Select Case objRec.PolledStatus
            Case cWorldPayRecs.eWorldPayStatus.eInProgress
                If objRec.EFTLockSet = 0 Then
                    Dim objTrackMstr As New cTrackingMaster
                    objTrackMstr.Execute("UPDATE " & objTrackMstr.TableName & " SET EFTLockedByEcr=" & m_objThisEcr.EcrNo & " Where TrackFileName='" & objRec.TransGUID.Replace("'", "''") & "'", True)
                    objRec.EFTLockSet = m_objThisEcr.EcrNo
                End If

            Case cWorldPayRecs.eWorldPayStatus.eComplete
                objRec.StopMonitor()
            Case cWorldPayRecs.eWorldPayStatus.ePartial
                Threading.Thread.Sleep(0)
                If objRec.EFTLockSet > 0 Then
                    Dim objTrackMstr As New cTrackingMaster
                    objTrackMstr.Execute("UPDATE " & objTrackMstr.TableName & " SET EFTLockedByEcr=0 Where TrackFileName='" & objRec.TransGUID.Replace("'", "''") & "'", True)
                    objRec.EFTLockSet = 0
                End If
            Case cWorldPayRecs.eWorldPayStatus.ePending
                If objRec.EFTLockSet > 0 Then
                    Dim objTrackMstr As New cTrackingMaster
                    objTrackMstr.Execute("UPDATE " & objTrackMstr.TableName & " SET EFTLockedByEcr=0 Where TrackFileName='" & objRec.TransGUID.Replace("'", "''") & "'", True)
                    objRec.EFTLockSet = 0
                End If
            Case cWorldPayRecs.eWorldPayStatus.eNoTransaction
                objRec.StopMonitor()
            Case cWorldPayRecs.eWorldPayStatus.eCancelled
                objRec.StopMonitor()

            Case cWorldPayRecs.eWorldPayStatus.eClosed
            Case Else
                Threading.Thread.Sleep(0)
        End Select

    End Sub
    'bill should not have to be sent for the payment record..
    Private Sub m_objWPREc_OnTransactionResponse(ByVal sender As Object, ByVal e As cWorldPayRecs.WPEventArgs)
        Dim objRec As cWorldPayRecs = CType(sender, cWorldPayRecs)
        Dim bRemoved As Boolean = False
        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                            "In OnTransactionResponse")
        If e.m_objResponse IsNot Nothing Then
            AddWorldPayPayment(objRec, e.m_objResponse, bRemoved)
            e.m_bTransRemoved = bRemoved
        End If
    End Sub
    ''' <summary>
    ''' Tells each record whether to keep polling, using the owner's master flag.
    ''' </summary>
    Private Sub m_objWPREc_PollRunning(ByVal sender As Object, ByVal e As cWorldPayRecs.WPEventArgs)
        e.m_bPollRunning = m_bWorldPayPolling
    End Sub

    ''' <summary>
    ''' Clean-up when a record stops. It removes the record from the table, releases any EFT lock it
    ''' took, drops its queue entry and detaches every handler. When polling continues without
    ''' sequence mode, it rescans so the track can be picked up again if it is still unpaid.
    ''' </summary>
    Private Sub m_objWPREc_PollEnded(ByVal sender As Object)
        cLog.LogWithoutLineFeeds(m_szAppPath, cLog.eLogType.WorldPay, _
                                            "In PollEnded")
        Dim objRec As cWorldPayRecs = CType(sender, cWorldPayRecs)

        SyncLock m_objTrackLock
            If m_arrWordPayTracks.ContainsKey(objRec.TransKey) Then
                m_arrWordPayTracks.Remove(objRec.TransKey)
            End If
        End SyncLock
        If objRec.EFTLockSet > 0 Then
            Dim objTrackMstr As New cTrackingMaster
            objTrackMstr.Execute("UPDATE " & objTrackMstr.TableName & " SET EFTLockedByEcr=0 Where TrackFileName='" & objRec.TransGUID.Replace("'", "''") & "'", True)
            objRec.EFTLockSet = 0
        End If

        Dim objLink As New ciLinkQueue
        objLink.RemoveItem(ciLinkQueue.ciLinkQueueRec.eType.eWorldPaySend, objRec.TransRef, objRec.WPID)

        RemoveHandler objRec.OnTransactionResponse, AddressOf m_objWPREc_OnTransactionResponse
        RemoveHandler objRec.OnTransactionStatus, AddressOf m_objWPREc_OnTransactionStatus
        RemoveHandler objRec.PollEnded, AddressOf m_objWPREc_PollEnded
        RemoveHandler objRec.PollRunning, AddressOf m_objWPREc_PollRunning
        RemoveHandler objRec.OnTransactionSend, AddressOf m_objWPREc_OnTransactionSend

        If m_bWorldPayPolling Then
            If m_bSequencePolling = False Then
                SendWPTracks()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores or updates the record in the send queue with its reference, WPID, value, GUID and
    ''' position; Start reads these entries back to resume monitoring.
    ''' </summary>
    Private Sub m_objWPREc_OnTransactionSend(ByVal sender As Object)
        Dim objRec As cWorldPayRecs = CType(sender, cWorldPayRecs)
        Dim objLink As New ciLinkQueue
        objLink.AddUpdateItem(ciLinkQueue.ciLinkQueueRec.eType.eWorldPaySend, objRec.TransRef, objRec.WPID, objRec.TransValue, objRec.TransGUID, objRec.TransPOS)
    End Sub
#End Region

    ''' <summary>
    ''' Question passed to OnTransactionQuestion handlers. Response starts as an empty cDataRes, so
    ''' ProcessStatus sends an answer only when a handler adds fields or replaces it.
    ''' </summary>
    Public Class OnTransactionQuestionEventArgs
        Private m_szTransRef As String = String.Empty
        Private m_objData As cWorldPayRecs.cDataRes
        Private m_objResponse As New cWorldPayRecs.cDataRes
        Private m_eType As cEFTDeviceRec.eWorldPayType

        Public Sub New(ByVal szTransRef As String, ByVal objData As cWorldPayRecs.cDataRes, ByVal eType As cEFTDeviceRec.eWorldPayType)
            m_szTransRef = szTransRef
            m_objData = objData
            m_eType = eType
        End Sub

        Public Property Response() As cWorldPayRecs.cDataRes
            Get
                Return m_objResponse
            End Get
            Set(ByVal Value As cWorldPayRecs.cDataRes)
                m_objResponse = Value
            End Set
        End Property

        Public Property Data() As cWorldPayRecs.cDataRes
            Get
                Return m_objData
            End Get
            Set(ByVal Value As cWorldPayRecs.cDataRes)
                m_objData = Value
            End Set
        End Property

        Public Property TransRef() As String
            Get
                Return m_szTransRef
            End Get
            Set(ByVal Value As String)
                m_szTransRef = Value
            End Set
        End Property

        Public Property PayType() As cEFTDeviceRec.eWorldPayType
            Get
                Return m_eType
            End Get
            Set(ByVal Value As cEFTDeviceRec.eWorldPayType)
                m_eType = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Status passed to OnStatus. Besides the command and text it carries the instance, amount,
    ''' refund flag and decoded reply. A handler can set Disconnect to end the single-transaction
    ''' polling loop.
    ''' </summary>
    Public Class StatusEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' eComplete and eCanceled report the outcome of the payment, eCancelFromPayAtTable prompts
        ''' the operator to cancel a stalled request, and eStatus is informational.
        ''' </summary>
        Public Enum eCommand
            eNone = 0
            eStatus = 1
            eTimeout = 2
            eError = 3
            eComplete = 4
            eCanceled = 5
            eTransactionInProgress = 6
            eCancelFromPayAtTable = 7
        End Enum

        Private m_eCommand As eCommand
        Private m_szStatus As String
        Private m_iInstanceNo As Integer
        Private m_dValue As Decimal
        Private m_objRes As cWorldPayRecs.cDataRes
        Private m_bRefund As Boolean
        Private m_bDisconnect As Boolean

        Public Property Disconnect() As Boolean
            Get
                Return m_bDisconnect
            End Get
            Set(ByVal Value As Boolean)
                m_bDisconnect = Value
            End Set
        End Property

        Public Sub New(ByVal eCommand As eCommand, ByVal szStatus As String, ByVal iInstanceNo As Integer, ByVal dValue As Decimal, ByVal objRes As cWorldPayRecs.cDataRes, ByVal bRefund As Boolean)
            m_eCommand = eCommand
            m_szStatus = szStatus
            m_iInstanceNo = iInstanceNo
            m_dValue = dValue
            m_objRes = objRes
            m_bRefund = bRefund
        End Sub

        Public ReadOnly Property DataRes() As cWorldPayRecs.cDataRes
            Get
                Return m_objRes
            End Get
        End Property

        Public ReadOnly Property AuthValue() As Decimal
            Get
                Return m_dValue
            End Get
        End Property

        Public ReadOnly Property Command() As eCommand
            Get
                Return m_eCommand
            End Get
        End Property

        Public ReadOnly Property Status() As String
            Get
                Return m_szStatus
            End Get
        End Property

        Public ReadOnly Property Refund() As Boolean
            Get
                Return m_bRefund
            End Get
        End Property
    End Class
End Class
