' Session-side helpers for a hospitality EFT link. They lock and unlock tracked bills in the
' tracking table, build the list of open bills a terminal may pay, and find a bill by its
' description or table number. They also receive framed packets from the connected socket client,
' classify them, and send replies either length-prefixed or ETX-terminated with a checksum.
' Locking and bill listing each run under their own SyncLock, so concurrent sessions in the
' process cannot interleave their read-and-update of the tracking table. A typical flow is
' GetClientPacket, then IdentifyPacket, then GetTracks or GetBillRec, then LockTransaction, with
' SendData for the replies.
Imports System.IO.Ports
Imports System.Xml
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports EposDatabase.cTransaction
Imports EposComms.cUtilities
Imports EposComms.cWaitTimer
Imports EposComms.cSimpleTCPServer
Partial Public Class cIngenicoHosp
    Partial Public Class cSession


        ''' <summary>
        ''' Sets or clears the EFTLockedByEcr column of one tracking-master row and returns whether
        ''' the row ends in the requested state. An iLockedOnEcr of 0 means unlock; any other value
        ''' is stored as the lock owner. The result is False when the ID is 0, the query fails, the
        ''' row is missing, or the update fails.
        ''' </summary>
        Private Function SetTransLock(ByVal lTrackMasterRecID As Long, ByVal iLockedOnEcr As Integer) As Boolean
            Dim bRet As Boolean
            bRet = False
            ' ID 0 never reaches the database; it is logged and the method returns False.
            If lTrackMasterRecID = 0 Then
                LogData("SetTransLock No TrackMasterRecID")
            Else
                ' The read-check-update sequence below runs under m_TrackUpdateLock, so two
                ' sessions in this process cannot both see the row as unlocked and both lock it.
                SyncLock m_TrackUpdateLock
                    If iLockedOnEcr = 0 Then
                        LogData("SetTransLock UNLOCKING Transaction ID: " & lTrackMasterRecID & " LockedOnEcr: " & iLockedOnEcr)
                    Else
                        LogData("SetTransLock LOCKING Transaction ID: " & lTrackMasterRecID & " LockedOnEcr: " & iLockedOnEcr)
                    End If
                    Dim trackf As New cTrackingMaster
                    Dim TrackRec As cTrackMasterRec = Nothing
                    If trackf.Open("Select * From " & trackf.TableName & " Where ID=" & lTrackMasterRecID, False) = True Then
                        If trackf.EOF = False Then
                            TrackRec = New cTrackMasterRec
                            TrackRec.InitFromDatabase(trackf)
                            LogData("SetTransLock Got Transaction " & TrackRec.TypeString)
                            ' Unlock path: any non-zero owner is cleared, whichever number holds
                            ' it. A row that is already 0 counts as success without being written.
                            If iLockedOnEcr = 0 Then
                                If trackf.IntValue("EFTLockedByEcr") = 0 Then
                                    bRet = True
                                    LogData("SetTransLock Transaction Already Unlocked")
                                Else
                                    LogData("UnLocking " & TrackRec.TrackDescription & " LockedOnEcr: " & iLockedOnEcr)
                                    trackf.Edit()
                                    trackf.SetFields("EFTLockedByEcr", iLockedOnEcr)
                                    bRet = trackf.Update()
                                    If bRet = False Then
                                        LogData("Failed To Update: " & trackf.GetLastError.Description)
                                    End If
                                End If
                            Else
                                ' Lock path: the row must be unlocked and must not be open on a
                                ' till (OnEcr = 0). For example, a row with EFTLockedByEcr=0 and
                                ' OnEcr=0 locked with 3 is updated to 3 and returns True. The same
                                ' row with OnEcr=2 is left unchanged and returns False.
                                If trackf.IntValue("EFTLockedByEcr") = 0 Then
                                    If trackf.IntValue("OnEcr") = 0 Then
                                        LogData("Locking " & TrackRec.TrackDescription & " LockedOnEcr: " & iLockedOnEcr)
                                        trackf.Edit()
                                        trackf.SetFields("EFTLockedByEcr", iLockedOnEcr)
                                        bRet = trackf.Update()
                                        If bRet = False Then
                                            LogData("Failed To Update: " & trackf.GetLastError.Description)
                                        End If
                                    Else
                                        LogData("Cannot Lock " & TrackRec.TrackDescription & " OnECR: " & trackf.IntValue("OnEcr"))
                                    End If
                                Else
                                    LogData("SetTransLock Already Locked By ECR: " & trackf.IntValue("EFTLockedByEcr"))
                                End If
                            End If
                        Else
                            LogData("UnlockTransaction ID: " & lTrackMasterRecID & " Not Found")
                        End If
                    Else
                        LogData("Query Failed: Select * From " & trackf.TableName & " Where ID=" & lTrackMasterRecID)
                    End If
                    ' The recordset is closed on every path inside the lock, including a failed
                    ' query or a missing row.
                    trackf.Close()
                End SyncLock
            End If
            Return bRet
        End Function
        ''' <summary>
        ''' Loads the bill's serialized transaction, locks its tracking row for iEftNo, and returns
        ''' a result holding the transaction, the ID and the amount to pay. m_szError is empty on
        ''' success and otherwise holds the message that is logged.
        ''' </summary>
        Private Function LockTransaction(ByVal lTrackMasterID As Long, ByVal szTrackFileName As String, ByVal iTransPos As Integer, ByVal iEftNo As Integer) As LockTransactionResult
            Dim objRet As LockTransactionResult
            objRet = New LockTransactionResult
            objRet.m_szError = ""
            LogData("In LockTransaction TrackMasterID: " & lTrackMasterID & " TrackFileName: " & szTrackFileName & " TransPos: " & iTransPos & " EftNo: " & iEftNo)
            ' A missing file name or a non-positive ID skips all work, so the result comes back
            ' with an empty error and m_bLocked never set by this method.
            If szTrackFileName Is Nothing = False AndAlso lTrackMasterID > 0 Then
                objRet.m_objTrans = EposDatabase.cTransaction.Deserialize(szTrackFileName, False, "")
                If objRet.m_objTrans Is Nothing = False Then
                    ' The lock is taken only after the file deserializes, so a bill whose file
                    ' cannot be read is never left locked. SetTransLock with iEftNo 0 unlocks
                    ' instead, so a call with EftNo 0 releases the row yet still reports m_bLocked
                    ' True.
                    If SetTransLock(lTrackMasterID, iEftNo) = True Then
                        Dim ptk As New PacketArgs
                        'now fill out the packet routine
                        objRet.m_objTrans.TransactionPos = iTransPos
                        ptk.m_objTransaction = objRet.m_objTrans
                        ptk.m_lTrackMasterID = lTrackMasterID
                        ptk.m_iTransPos = iTransPos
                        ptk.m_szTrackMasterFileName = szTrackFileName
                        ptk.ClientIP = ClientIP
                        ptk.ClientPort = m_iClientPort
                        ptk.m_iEftLockNo = iEftNo
                        ptk.m_eLogid = m_eLogID
                        ' Listeners are told only about real locks (positive EFT number); the
                        ' unlock case with 0 raises no event.
                        If iEftNo > 0 Then
                            LogData("In LockTransaction OnTransactionLock")
                            RaiseEvent OnTransactionLock(Me, ptk)
                        End If
                        objRet.m_bLocked = True
                        objRet.m_lID = lTrackMasterID
                        objRet.m_dTotalToPay = ptk.m_objTransaction.TotalToPay(False)
                    Else
                        objRet.m_szError = "Transaction In Use"
                    End If
                Else
                    objRet.m_szError = "Transaction Not Found"
                End If
            End If
            If objRet.m_szError.Length > 0 Then
                LogData("In LockTransaction Error: " & objRet.m_szError)
            End If
            Return objRet
        End Function
        ''' <summary>
        ''' Reports a live connection by also polling the socket. Poll waits 1000 microseconds (1
        ''' ms) for readability. A socket that is readable but has zero bytes available means the
        ''' peer has closed, so that case returns False.
        ''' </summary>
        Public ReadOnly Property IsConnected() As Boolean
            Get
                Dim bRet As Boolean
                bRet = False
                Try
                    If m_Client Is Nothing = False Then
                        If m_Client.Connected = True Then
                            Dim part1 As Boolean = m_Client.Poll(1000, System.Net.Sockets.SelectMode.SelectRead)
                            Dim part2 As Boolean = (m_Client.Available = 0)
                            If (part1 And part2) Then
                                bRet = False
                            Else
                                bRet = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    bRet = False
                End Try
                ' On a disconnected result the thread yields its time slice, which helps the
                ' caller's polling loop in GetClientPacket.
                If bRet = False Then
                    System.Threading.Thread.Sleep(0)
                End If
                Return bRet
            End Get
        End Property
        ''' <summary>
        ''' Lighter check that only uses the Connected flag, which reflects the last socket
        ''' operation. It does no poll, so it can report True after the peer has gone.
        ''' </summary>
        Public ReadOnly Property IsConnected2() As Boolean
            Get
                Try
                    If Not m_Client Is Nothing Then
                        If Not m_Client.Connected Then
                            Return False
                        End If
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Governs the receive buffer in GetClientPacket, which is declared with this value as its
        ''' upper bound and so holds ReadBufferSize + 1 bytes.
        ''' </summary>
        Public Property ReadBufferSize() As Integer
            Get
                Return m_iReadBufferSize
            End Get
            Set(ByVal value As Integer)
                m_iReadBufferSize = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the count of bytes queued on the socket, or -1 when reading it throws. Callers
        ''' treat anything below 1 as no data.
        ''' </summary>
        Private ReadOnly Property BytesAvailable() As Integer
            Get
                Dim iRet As Integer
                Try
                    iRet = m_Client.Available
                Catch ex As Exception
                    iRet = -1
                End Try
                Return iRet
            End Get
        End Property
        ''' <summary>
        ''' Reads from the socket into objRet until PacketComplete recognises a frame delimited by
        ''' the given start and end markers. It then finishes the frame through
        ''' HandlePacketComplete. Exits also come from an abort request, a disconnect, a timeout
        ''' with no data, or a receive exception, which sets IsError. objRet is created when the
        ''' caller passes Nothing and is reset before any data is read.
        ''' </summary>
        Private Sub GetClientPacket(ByVal iTimeOutSecs As Integer, ByVal iStartMarker As Byte, ByVal iEndMarker As Byte, ByRef objRet As cGetClientPacketResult)
            Dim objTimer As New EposComms.cWaitTimer(0)
            Dim bytesRead As Integer
            Dim byteBuffer(ReadBufferSize) As Byte
            Dim iOldTimeOutSecs As Integer

            ' The caller's timeout is saved because iTimeOutSecs is cut to 5 seconds once data
            ' starts arriving.
            iOldTimeOutSecs = iTimeOutSecs
            LogData("in GetClientPacket Timeout: " & iTimeOutSecs)
            If objRet Is Nothing = True Then objRet = New cGetClientPacketResult(m_szAppPath, m_eLogID, ClientIP, m_iClientPort)
            objRet.Reset()
            objRet.m_eLogid = m_eLogID
            Do
                objTimer.TimeOutSeconds = iTimeOutSecs
                bytesRead = -1
                byteBuffer.Initialize()

                ' An abort flagged by another thread is checked at the top of each pass, before
                ' waiting, so the socket is closed and Status raised promptly.
                If m_bAbortSession = True Then
                    CloseClient()
                    LogData("Client Session Aborted In GetClientPacket (2 #1) Total Read: " & objRet.TotalBytes)
                    RaiseEvent Status(Me, New EposComms.cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "Client Disconnected In GetClientPacket (2)", True, Nothing))
                    Exit Sub
                End If

                'Loop until we get some data
                Do While bytesRead < 1 AndAlso objTimer.TimerNowDue = False
                    ' Polls every 20 ms until bytes are queued or the timer expires. On a poll
                    ' that finds nothing, it checks the connection and the abort flag before
                    ' sleeping.
                    bytesRead = BytesAvailable()
                    If bytesRead < 1 Then
                        If IsConnected = False Then
                            LogData("Client Disconnected In GetClientPacket Total Read: " & objRet.TotalBytes)
                            ' A peer may send a full frame and then close. Whatever was buffered
                            ' is therefore still checked for completeness and handled before
                            ' leaving.
                            If objRet.PacketComplete(iStartMarker, iEndMarker) = True Then
                                LogData("Packet Complete")
                                HandlePacketComplete(objRet)
                            End If
                            RaiseEvent Status(Me, New EposComms.cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "Client Disconnected In GetClientPacket (2)", True, Nothing))
                            Exit Sub
                        End If
                        If m_bAbortSession = True Then
                            CloseClient()
                            LogData("Client Session Aborted In GetClientPacket (2 #1) Total Read: " & objRet.TotalBytes)
                            RaiseEvent Status(Me, New EposComms.cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "Client Disconnected In GetClientPacket (2)", True, Nothing))
                            Exit Sub
                        Else
                            System.Threading.Thread.Sleep(20)
                        End If
                    End If
                Loop
                ' Only reached with no bytes when the timer expired. This covers both the initial
                ' wait and the 5-second wait for the rest of a partial frame.
                If bytesRead < 1 Then
                    LogData("Failed To Get Any Bytes - TimeOut Total Read: " & objRet.TotalBytes)
                    RaiseEvent Status(Me, New EposComms.cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "Failed To Get Bytes - TimeOut In GetClientPacket Total Bytes Read = " & objRet.TotalBytes, True, Nothing))
                    Exit Sub
                End If

                ' Receive the entire message from client as Byte.
                byteBuffer.Initialize()
                Try
                    bytesRead = m_Client.Receive(byteBuffer)
                Catch ex As Exception
                    LogData("Receive EX: " & ex.Message)
                    bytesRead = -1
                    objRet.IsError = True
                    Exit Do
                End Try

                'only want to add data if we read any....
                If bytesRead <> -1 Then
                    If objRet.IsBufferEmpty = True Then
                        LogData("Starting To Receive Data")
                    End If

                    ' Chunks are appended to the result, so a frame split across several Receive
                    ' calls is rebuilt before PacketComplete tests it.
                    objRet.AddData(byteBuffer, bytesRead)
                    If objRet.PacketComplete(iStartMarker, iEndMarker) = True Then
                        LogData("Packet Complete")
                        HandlePacketComplete(objRet)
                        Exit Do
                    End If
                    ' After the first chunk, the remainder must arrive within 5 seconds, whatever
                    ' timeout the caller gave. For example, a 60-second wait for a request still
                    ' gives up 5 seconds after a partial frame stops arriving.
                    iTimeOutSecs = 5 'need 5 secs to get rest of data....
                Else
                    iTimeOutSecs = iOldTimeOutSecs
                End If
            Loop
            LogData("Out Get Client Packet")
        End Sub
        ''' <summary>
        ''' Finishes a completed frame. Non-TCP frames end with ETX followed by a single checksum
        ''' byte, which is read here and attached to the result. TCP frames need no extra read.
        ''' </summary>
        Private Sub HandlePacketComplete(ByRef objRet As cGetClientPacketResult)
            Dim szDebug As String

            szDebug = "PacketComplete TCPFrame: " & objRet.m_bTCPPacket
            LogData(szDebug)
            If objRet.m_bTCPPacket = False Then
                'this is a non tcp frame so we have an end of packet - ETX and then xor value
                Dim iBytesAvail As Integer
                iBytesAvail = BytesAvailable()
                ' The checksum is read only if already queued; there is no wait, so a checksum
                ' byte arriving late is logged as missing.
                If iBytesAvail > 0 Then
                    LogData("Reading CheckSum We have " & iBytesAvail & " In queue")
                    ' A one-element array (upper bound 0), so Receive takes exactly the checksum
                    ' byte and leaves any following data queued.
                    Dim byteBuffer(0) As Byte
                    Dim bytesRead As Integer

                    byteBuffer.Initialize()
                    Try
                        bytesRead = m_Client.Receive(byteBuffer)
                    Catch ex As Exception
                        LogData("Checksum Receive EX: " & ex.Message)
                        bytesRead = -1
                        objRet.IsError = True
                    End Try
                    If bytesRead = 1 Then
                        objRet.AddCheckSum(byteBuffer)
                        LogData("Got Checksum Byte " & byteBuffer(0))
                    Else
                        LogData("Error Failed To Read CheckSum")
                    End If
                Else
                    LogData("Error No CheckSUM")
                End If
            End If
            ' Extra queued bytes after a frame are only logged. They stay on the socket and are
            ' picked up by the next GetClientPacket call.
            If BytesAvailable() > 0 Then
                LogData("Warning More Bytes In Packet")
            End If
        End Sub

        ' work out the bills and tables available from the tracking table and tracks..
        Private Function GetTracks(ByVal eType As cTransaction.eTrackType, ByVal lClerkPinEntered As Long, ByVal bCheckLocking As Boolean) As SortedList
            ' Results are keyed by each bill's Key, so the SortedList returns bills in key order,
            ' and a second bill with the same key is dropped.
            Dim objRet As New SortedList
            Dim Trans As cTransaction
            Dim bAddInTrack As Boolean
            Dim trackMasterF As New cTrackingMaster
            Dim sql As String
            ' Clerk filter state: -1 means no PIN was given, 0 means the PIN matched no clerk, and
            ' a positive value is the matching clerk ID.
            Dim iClerkIDForPin As Long = -1
            ' m_objGetTrackLock serializes bill-list builds so that concurrent requests do not
            ' interleave their table reads and file loads.
            SyncLock m_objGetTrackLock
                If lClerkPinEntered > 0 Then
                    Dim objClerk As cClerkRec
                    objClerk = New cClerk().FindClerkBySignOnCode(lClerkPinEntered)
                    If objClerk Is Nothing = False Then
                        iClerkIDForPin = objClerk.ClerkID
                    Else
                        ' An unknown PIN yields 0, and the filter below then rejects every track,
                        ' so a wrong PIN sees an empty list.
                        iClerkIDForPin = 0
                    End If
                End If
                LogData("In GetTracks OnlyShowTracksWithBillPrinted: " & m_bOnlyShowTracksWithBillPrinted & " ShowClerks: " & m_bShowClerks & " ShowTables: " & m_bShowTables & " ShowTabs: " & m_bShowTabs & " ClerkID: " & iClerkIDForPin)
                ' Backup, training and engineer tracks are always excluded. With bCheckLocking,
                ' tracks open on a till or already locked by an EFT terminal are excluded too.
                sql = "Select * From " & trackMasterF.TableName & " Where IsBackup=0 And Training=0 AND Engineer=0"
                If bCheckLocking = True Then sql &= " AND OnEcr=0 AND EFTLockedByEcr=0"
                Dim szTypes As String = ""
                ' A specific type gives a single condition. Otherwise the condition is built from
                ' the session's show flags; for example, clerks and tables enabled give
                ' "(TrackType=<clerk> OR TrackType=<table>)". With no flags set, no type condition
                ' is added.
                If eType <> cTransaction.eTrackType.NotUsed Then
                    szTypes &= "TrackType=" & eType
                Else
                    If m_bShowClerks = True Then
                        If szTypes.Length > 0 Then
                            szTypes &= " OR "
                        End If
                        szTypes &= "TrackType=" & cTransaction.eTrackType.trtClerk
                    End If
                    If m_bShowTables = True Then
                        If szTypes.Length > 0 Then
                            szTypes &= " OR "
                        End If
                        szTypes &= "TrackType=" & cTransaction.eTrackType.trtTable
                    End If
                    If m_bShowTabs = True Then
                        If szTypes.Length > 0 Then
                            szTypes &= " OR "
                        End If
                        szTypes &= "TrackType=" & cTransaction.eTrackType.trtCustomer
                    End If
                End If
                If szTypes.Length > 0 Then sql &= " AND (" & szTypes & ")"
                If trackMasterF.Open(sql & " Order By Offset", False) = True Then
                    Do While trackMasterF.EOF = False
                        Dim trackRec As New cTrackMasterRec
                        trackRec.InitFromDatabase(trackMasterF)
                        'we want to see the the bills including ones
                        '1) Which do not exist - ie empty and no owner set On
                        '2) only exist in tracks - ie copied transactions
                        '3) Which have no bill Printed
                        '4) With no owner - ie split bills from cafe/restaurant with no clerk
                        '5) Which have been split using split by clerk

                        Dim bIgnoreTrack As Boolean
                        bIgnoreTrack = False
                        ' With m_bOnlyShowTracksWithBillPrinted set, only rows whose bill-printed
                        ' time has a year after 1900 go on to be loaded. With it clear, every row
                        ' does.
                        If m_bOnlyShowTracksWithBillPrinted = True Then
                            'only show tracks which have the bill printed - the bill cannto be changed now
                            If trackRec.m_dtTimeBillPrinted.Year > 1900 Then
                                bIgnoreTrack = True
                                LogData("Ignore Track " & trackRec.TrackDescription & " As Bill Printed Time is: " & EposDatabase.cUtilities.MakeDateTimeString(trackRec.m_dtTimeBillPrinted))
                            End If
                        Else
                            'we show all tracks
                            bIgnoreTrack = True
                        End If
                        If bIgnoreTrack = True Then
                            Dim szFileName As String

                            szFileName = trackRec.GetTrackPath(m_szAppPath)
                            ' The transaction is loaded from the track's file; a row whose file
                            ' cannot be deserialized is logged and skipped.
                            Trans = EposDatabase.cTransaction.Deserialize(szFileName, False, Nothing)
                            If Trans Is Nothing = False Then
                                If Trans.ValidEFTTrack(True) = True Then
                                    ' Refund transactions are never offered for payment.
                                    If Trans.RefundFlags.IsRefund = False Then
                                        bAddInTrack = True
                                        ' A PIN restricts the list to bills last stored by that
                                        ' clerk. Bills with no stored clerk (LastStoredClerk 0)
                                        ' are hidden from any PIN. For example, clerk 7 sees only
                                        ' bills where LastStoredClerk is 7.
                                        If lClerkPinEntered > 0 Then
                                            'check we are allowed to see it
                                            If iClerkIDForPin > 0 Then
                                                'we have a clerk for this sign on code
                                                If Trans.LastStoredClerk > 0 Then
                                                    'we have a clerk
                                                    If iClerkIDForPin <> Trans.LastStoredClerk Then
                                                        bAddInTrack = False
                                                    End If
                                                Else
                                                    bAddInTrack = False
                                                End If
                                            Else
                                                bAddInTrack = False
                                            End If
                                        End If
                                        If bAddInTrack = True Then
                                            Dim objBill As cIngenicoHosp.cSession.BillItemRec = Nothing

                                            'work out the number of rows we either have
                                            Dim iNoOfRows As Integer = 0
                                            ' The first pass only counts payable rows (not cashed
                                            ' off, non-zero subtotal), so MultiBills can be set
                                            ' when the bill record is created.
                                            For Each transItem As cTransactionItems In Trans.Transactions.Items()
                                                If transItem.CashedOff = False Then
                                                    If transItem.SubTotal <> 0 Then
                                                        iNoOfRows += 1
                                                    End If
                                                End If
                                            Next
                                            'add in all the rows we have
                                            For Each transItem As cTransactionItems In Trans.Transactions.Items()
                                                If transItem.CashedOff = False Then
                                                    If transItem.SubTotal <> 0 Then
                                                        If objBill Is Nothing Then
                                                            objBill = New cIngenicoHosp.cSession.BillItemRec()
                                                            objBill.FileName = szFileName
                                                            objBill.TrackType = trackRec.m_Type
                                                            objBill.TrackOffset = trackRec.m_Offset
                                                            objBill.ID = trackRec.m_lID
                                                            objBill.TrackDescription = GetTrackDescription(trackRec.m_Type, trackRec.m_Offset)
                                                            If iNoOfRows > 1 Then
                                                                objBill.MultiBills = True
                                                            End If
                                                        End If
                                                        Trans.TransactionPos = transItem.TransPos
                                                        Dim args As PacketArgs = New PacketArgs With {
                                                            .m_objTransaction = Trans,
                                                            .m_objTrackRec = trackRec,
                                                            .ClientIP = ClientIP,
                                                            .ClientPort = m_iClientPort,
                                                            .m_eLogid = m_eLogID
                                                        }
                                                        args.m_dSubTotal = 0
                                                        args.m_bAfterContinue = False
                                                        objBill.AddBill(transItem.TransPos, 0, transItem.TrackName, Trans.RefundFlags.IsRefund, trackRec.m_Type, trackRec.m_Offset)
                                                    End If
                                                End If
                                            Next
                                            If objBill Is Nothing = False Then
                                                ' Only the first bill for a key is kept.
                                                If objRet.ContainsKey(objBill.Key) = False Then
                                                    objRet.Add(objBill.Key, objBill)
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    LogData("Ignore Track " & trackRec.TrackDescription & " Invalid")
                                End If
                            Else
                                LogData(" DoGetBillList Failed to deserialize in GETBILLLIST " & trackRec.GetTrackPath(m_szAppPath))
                            End If
                        End If
                        trackMasterF.MoveNext()
                    Loop
                Else
                    LogData(" Failed to Open Tracking Table: " & trackMasterF.GetLastError.Description)
                End If
                trackMasterF.Close()
            End SyncLock
            Return objRet
        End Function

        ''' <summary>
        ''' Sends one reply after a fixed 500 ms pause. In TCP mode the text gets a two-byte
        ''' big-endian length prefix; otherwise ETX (Chr(3)) is appended and SendReplyWithCheckSum
        ''' adds the checksum. Returns whether the send succeeded.
        ''' </summary>
        Private Function SendData(ByVal szData As String, ByVal bTCPPacket As Boolean) As Boolean
            Dim bRet As Boolean

            bRet = False
            System.Threading.Thread.Sleep(500)
            LogData("SendData TCP pkt: " & bTCPPacket & " Len: " & szData.Length & " ->> " & szData)
            If bTCPPacket = True Then
                ' Text longer than Short.MaxValue (32767) cannot fit the prefix, so nothing is
                ' sent and False is returned.
                If szData.Length <= Short.MaxValue Then
                    Dim b() As Byte, s1, s2, szRet, szLenHex As String
                    ' The length becomes four hex digits split into high and low bytes. For
                    ' example, 300 characters gives "012C", so the prefix bytes are 0x01 then
                    ' 0x2C.
                    szLenHex = Hex(CShort(szData.Length)).PadLeft(4, "0"c)
                    s1 = CStr(Mid(szLenHex, 1, 2))
                    s2 = CStr(Mid(szLenHex, 3, 2))
                    ReDim b(1)
                    b(0) = CByte(EposDatabase.cUtilities.hextoLong(s1))
                    b(1) = CByte(EposDatabase.cUtilities.hextoLong(s2))
                    szRet = Chr(b(0)) & Chr(b(1))
                    If SendReply(szRet & szData) = False Then
                        LogData("SendData2 FAILED")
                    Else
                        bRet = True
                    End If
                End If
            Else
                bRet = SendReplyWithCheckSum(szData & Chr(3))
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Finds a payable bill by its display text, or failing that by table number, from a fresh
        ''' GetTracks list. That list has no clerk filter and uses the session's type flags. Returns
        ''' Nothing when neither search matches.
        ''' </summary>
        Private Function GetBillRec(ByVal szTableDesc As String, ByVal bCheckLocking As Boolean) As cIngenicoHosp.cSession.BillItemRec.BillRec
            Dim objRet As cIngenicoHosp.cSession.BillItemRec.BillRec
            ' The input is trimmed but the comparison is exact and case-sensitive against each
            ' bill's DisplayText; the first match in key order wins.
            szTableDesc = Trim(szTableDesc)
            'okay lets find the track
            Dim SList As SortedList

            SList = GetTracks(cTransaction.eTrackType.NotUsed, 0, bCheckLocking)
            If SList Is Nothing = False Then
                For Each item As cIngenicoHosp.cSession.BillItemRec In SList.Values
                    If item.m_arrBills Is Nothing = False Then
                        For Each szBill As cIngenicoHosp.cSession.BillItemRec.BillRec In item.m_arrBills
                            If szBill.DisplayText = szTableDesc Then
                                Return szBill
                            End If
                        Next
                    End If
                Next
            End If
            ' Only the first character is tested for a digit before the whole text is parsed as a
            ' table number.
            If (EposDatabase.cUtilities.isNumber(CChar(szTableDesc))) Then
                'if it is a number then check the tableno
                Dim lTableNo As Long
                lTableNo = EposDatabase.cUtilities.StringToLong(szTableDesc)
                If lTableNo > 0 Then
                    LogData("GetBillRec ->> Searching using tableno: " & lTableNo)
                    If SList Is Nothing = False Then
                        For Each item As cIngenicoHosp.cSession.BillItemRec In SList.Values
                            If item.TrackType = EposDatabase.cTransaction.eTrackType.trtTable Then
                                If item.m_arrBills Is Nothing = False Then
                                    ' On a table track whose offset equals the number, the first
                                    ' bill in its list is returned. For example, "12" returns the
                                    ' first bill of table 12 even if that table holds several.
                                    For Each szBill As cIngenicoHosp.cSession.BillItemRec.BillRec In item.m_arrBills
                                        If item.TrackOffset = lTableNo Then
                                            Return szBill
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            objRet = Nothing
            Return objRet
        End Function

        ''' <summary>
        ''' Classifies a received frame by content, checking the XML markers in a fixed order before
        ''' falling back to length. Only the split-sale prefix is matched case-insensitively.
        ''' </summary>
        Private Function IdentifyPacket(ByVal szPtk As String) As ePacketType
            Dim ePktType As ePacketType
            LogData("HandlePacket ->> IdentifyPacket Len: " & szPtk.Length)
            If szPtk.ToUpper().StartsWith("<SPLIT_SALE><RESULT>") = True Then
                LogData("HandlePacket ->> IdentifyPacket As SplitSale Report")
                ePktType = ePacketType.eSplitSaleReport
            Else
                If szPtk.IndexOf("<ADDITIONAL_DATA>REQUEST</ADDITIONAL_DATA>") <> -1 Then
                    LogData("HandlePacket ->> IdentifyPacket As Additional Data Request")
                    ePktType = ePacketType.eAdditionalDataRequest
                Else
                    If szPtk.IndexOf("<CREDIT_CARD_RECEIPT>") <> -1 Then
                        LogData("HandlePacket ->> IdentifyPacket As eTicketReport")
                        ePktType = ePacketType.eTicketReport
                    Else
                        If szPtk.IndexOf("<BROADCAST CODE=") <> -1 Then
                            LogData("HandlePacket ->> IdentifyPacket As eBroadcastPacket")
                            ePktType = ePacketType.eBroadcastPacket
                        Else
                            If szPtk.IndexOf("?><TID CODE=") <> -1 Then
                                LogData("HandlePacket ->> IdentifyPacket As eKeepAlive")
                                ePktType = ePacketType.eKeepAlive
                            Else
                                ' Non-XML frames are classified by length. A frame of 26 to 75
                                ' characters is a message frame, and one of 76 or more is a
                                ' transaction outcome; for example, length 50 gives eMessageFrame1
                                ' and length 78 gives eTransactionOutCome.
                                If ePktType = ePacketType.eNone Then
                                    If szPtk.Length >= 26 Then
                                        ePktType = ePacketType.eMessageFrame1
                                    End If
                                    If szPtk.Length >= 80 Then
                                        ePktType = ePacketType.eTransactionOutCome
                                    End If
                                    If szPtk.Length >= 76 Then
                                        'used to be >=80 but now some have another 0? does not matter
                                        ePktType = ePacketType.eTransactionOutCome
                                    End If
                                End If
                                If szPtk.StartsWith("<") = True Then
                                    LogData("HandlePacket ->> FAILED Found < Char so must be XML")
                                End If
                                ' A frame too short for either length rule is logged in full and
                                ' still treated as a transaction outcome.
                                If ePktType = ePacketType.eNone Then
                                    LogData("HandlePacket ->> FAILED TO IdentifyPacket Len: " & szPtk.Length & "PKT: " & szPtk)
                                    ePktType = ePacketType.eTransactionOutCome
                                Else
                                    LogData("HandlePacket ->> IdentifyPacket As " & ePktType.ToString)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            Return ePktType
        End Function
        ''' <summary>
        ''' Clears the per-transaction results (card, reference, auth, amounts, split and additional
        ''' reports, receipt lines), so values from one payment are not carried into the next.
        ''' </summary>
        Private Sub ResetValues()
            LogData("Reset Values")
            m_arrAditionalReports.Clear()
            m_arrSplitRecords.Clear()
            m_szCardName = ""
            m_szMaskedCardNo = ""
            m_szTransRef = ""
            m_szAuthCode = ""
            m_dAuthAmount = 0
            m_dGratuityValue = 0
            m_dCashBackValue = 0
            m_arrMerchantLines.Clear()
            m_arrCustomerLines.Clear()
        End Sub
        ''' <summary>
        ''' Clears the session's link to the bill being paid: its tracking ID, type, offset, file
        ''' name, bill position and receipt text.
        ''' </summary>
        Private Sub ResetMemberVars()
            LogData("Reset Memeber Vars")
            m_lTrackMasterID = 0
            m_eTrackMasterType = cTransaction.eTrackType.NotUsed
            m_lTrackMasterOffset = 0
            m_szReceiptData = ""
            m_szTrackMasterFileName = ""
            m_iTransPos = 0
        End Sub

    End Class
End Class
