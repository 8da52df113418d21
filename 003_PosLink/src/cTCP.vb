' Wraps one TCP socket to a payment peer and offers two ways to read it: blocking request/reply
' calls, and an optional background watcher thread that assembles incoming bytes into packets and
' raises events. Connect opens the socket and starts DataEventWatcher if EnableEvents was already
' True; Disconnect closes the socket and stops that thread. Writes go through WriteTCPData, Write
' or WriteString, while the GetReply family and WaitForReply loop on Available, Receive and
' AddToArray until an end mark, a terminator or a timeout. While the watcher runs, a send that
' waits for an acknowledgement does not read the socket; it polls m_bGotReplyChar, which the
' watcher sets on seeing ACK or a configured terminator. The command and transaction methods build
' request strings on top of these calls, set m_bDirectLink and record what was sent in flags
' exposed as properties.
Option Strict On
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports EposDatabase
Imports EposComms


Public Class cTCP
    ''' <summary>The acknowledge character a reply ends with.</summary>
    Private Const vbAck As Char = ChrW(6)
    ''' <summary>
    ''' The one socket every read and write uses. DisconnectProc sets it to Nothing, after which
    ''' Available returns -1 and IsConnected returns False.
    ''' </summary>
    Private m_objSocket As Socket = Nothing
    ''' <summary>
    ''' Connect reads this to decide whether to start the watcher, and the write methods read it to
    ''' decide how to wait for an acknowledgement. It has to be True before Connect for a watcher
    ''' thread to start.
    ''' </summary>
    Private m_bEnableEvents As Boolean
    Private m_bPushOnNoData As Boolean
    ''' <summary>
    ''' DisconnectProc clears this flag, and DataEventWatcher and ReadString poll it. Clearing it is
    ''' how another thread asks the watcher loop to finish.
    ''' </summary>
    Private m_bConnected As Boolean
    Private m_szAppPath As String = ""
    Private m_eLogType As cLog.eLogType
    ''' <summary>
    ''' The watcher thread, if any. StopEventWatcher keeps the reference after stopping it, and
    ''' StartEventWatcher replaces it with a new thread.
    ''' </summary>
    Private m_objEventThread As Thread = Nothing
    Private m_iPort As Integer = 0
    Private m_szIp As String = ""

    Public Event onStatusDataRecieved(ByVal sender As Object, ByRef e As ChipPinEventArgs)
    Public Event onTransactionDataRecieved(ByVal sender As Object, ByRef e As ChipPinEventArgs)

    ''' <summary>
    ''' The send methods set these status flags once a request has gone out, or once it has been
    ''' acknowledged when they waited. Only the two transaction flags have public setters, so the
    ''' command flags stay True once set.
    ''' </summary>
    Private m_bTransactionSent As Boolean
    Private m_bTransactionCancelled As Boolean
    ''' <summary>
    ''' Hand-off between threads. WriteTCPData and WriteTCPData2 clear it before sending. The
    ''' watcher, ReadString and the terminator overload of GetReply set it when they see ACK or a
    ''' matching terminator, which ends the writer's wait.
    ''' </summary>
    Private m_bGotReplyChar As Boolean
    Private m_bIntegrationCommandsSent As Boolean
    Private m_bReportCommandSent As Boolean
    Private m_bInfoCommandSent As Boolean
    Private m_bOffLineCommandSent As Boolean
    Private m_bLogoutCommandSent As Boolean
    ''' <summary>
    ''' Idle deadline for the watcher. When Date.Now passes it with no bytes pending, the watcher
    ''' runs its timeout handling and moves the deadline on by TimeOutSeconds.
    ''' </summary>
    Private m_dtLastPacketTime As Date

    ''' <summary>
    ''' A one-shot timeout in seconds. The watcher uses it for its next idle wait only and then sets
    ''' it back to 0.
    ''' </summary>
    Private m_iTempTimeOut As Integer

    ''' <summary>
    ''' When True, every idle expiry in the watcher raises onStatusDataRecieved with port 0 and the
    ''' data "TimeOut". This happens for transaction instances too, and whatever TriggerEvents is.
    ''' </summary>
    Private m_bWantFailOver As Boolean = False
    ''' <summary>
    ''' Set only by the constructor. It chooses which event the watcher raises and turns on the
    ''' comma-count end-of-packet rule.
    ''' </summary>
    Private m_bTranasction As Boolean = False
    ''' <summary>
    ''' Starts False. The command methods and SendTransactionDirectLink set it True and nothing sets
    ''' it back. Its value is copied into every ChipPinEventArgs.
    ''' </summary>
    Private m_bDirectLink As Boolean = False

    ''' <summary>
    ''' When False, the watcher still assembles and logs packets but raises no packet events. It
    ''' therefore never receives a handler's DisConnect request, though the failover timeout event
    ''' is still raised.
    ''' </summary>
    Property TriggerEvents As Boolean = True
    ReadOnly Property Tranasction As Boolean
        Get
            Return m_bTranasction
        End Get
    End Property
    Private m_iTimeOutSeconds As Integer = 120
    Property TimeOutSeconds As Integer
        Get
            Return m_iTimeOutSeconds
        End Get
        Set(ByVal value As Integer)
            If value <> m_iTimeOutSeconds Then
                m_iTimeOutSeconds = value
                ' A change also moves the current idle deadline to now plus the new value, so a
                ' running watcher sees it at once. For example, lowering 120 to 30 makes the idle
                ' handling fire 30 seconds from now. Setting the same value again leaves the
                ' deadline alone.
                m_dtLastPacketTime = Date.Now.AddSeconds(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value takes effect only when the watcher next begins an idle wait, that is, after it
    ''' delivers a packet or handles a timeout. A wait already under way keeps its deadline.
    ''' </summary>
    Sub SetTempTimeOut(iSeconds As Integer)
        m_iTempTimeOut = iSeconds
    End Sub

    ''' <summary>
    ''' The lock is Shared, so DisconnectProc calls on different instances run one at a time.
    ''' </summary>
    Private Shared m_objDisconLock As New Object
    Property WantFailOver As Boolean
        Get
            Return m_bWantFailOver
        End Get
        Set(value As Boolean)
            m_bWantFailOver = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, creating arrMain when it is
    ''' Nothing. For example, a 10-byte arrMain plus 5 bytes is resized to indices 0..14 and the
    ''' copy starts at index 10. lBytesToAdd must be between 1 and arrToAdd.Length; every caller
    ''' passes a positive Receive count.
    ''' </summary>
    Private Sub AddToArray(arrToAdd() As Byte, ByRef arrMain() As Byte, lBytesToAdd As Long)
        Dim lOldLen As Long
        If Not arrMain Is Nothing Then
            lOldLen = arrMain.Length
            ReDim Preserve arrMain(CInt(lOldLen + lBytesToAdd - 1))
        Else
            ReDim arrMain(CInt(lBytesToAdd - 1))
        End If
        Array.Copy(arrToAdd, 0, arrMain, lOldLen, lBytesToAdd)
    End Sub

    ''' <summary>
    ''' Result of WaitForReply. m_bError and m_szError describe a failure, m_arrBytes holds every
    ''' byte received, and Data holds their decoded text. Data can be non-empty while m_bError is
    ''' set, for example after a timeout that follows partial data.
    ''' </summary>
    Class cTCPWaitResult
        Public m_bError As Boolean = False
        Public m_szError As String = ""
        Public m_arrBytes() As Byte
        Private m_szData As String = ""
        ''' <summary>
        ''' Gets Or sets the data
        ''' </summary>
        Property Data As String
            Get
                ' Data never returns Nothing, so callers can test its Length directly.
                If m_szData Is Nothing Then Return ""
                Return m_szData
            End Get
            Set(value As String)
                m_szData = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Reads until the accumulated text contains szEndMarker, compared without regard to case and
    ''' matched anywhere in the text, not only at the end. It also stops when the peer is silent for
    ''' iTimeOutSec seconds or the socket fails. With an empty szEndMarker no marker is sought, so
    ''' the call returns only on silence or error, with the text so far in Data and m_bError set.
    ''' </summary>
    Public Function WaitForReply(iTimeOutSec As Integer, szEndMarker As String) As cTCPWaitResult
        Dim objRet As New cTCPWaitResult
        Dim lReceived As Long
        Dim arrBuff(60000) As Byte
        Dim bDone As Boolean = False
        Dim dtWaitEnd As Date = Date.Now.AddSeconds(iTimeOutSec)
        While Not bDone
            If Not IsConnected Then
                objRet.m_bError = True
                objRet.m_szError = "Socket Disconnected"
                Exit While
            End If
            ' The deadline restarts on every pass, so the timeout measures silence since the last
            ' chunk rather than total time. With 10 seconds and a chunk every 5 seconds, the call
            ' keeps reading.
            dtWaitEnd = Date.Now.AddSeconds(iTimeOutSec)
            While (Date.Now < dtWaitEnd) And (Available < 1)
                If Not IsConnected Then
                    objRet.m_bError = True
                    objRet.m_szError = "Socket Disconnected"
                    Exit While
                End If
                If (Available >= 1) Then Exit While
                Threading.Thread.Sleep(10)
                If (bDone) Then Exit While
            End While
            lReceived = 0
            ' Reached on silence, and also after the inner loop sees a disconnect. In that second
            ' case the "Socket Disconnected" text is replaced by "Socket TimeOut".
            If Available < 1 Then
                bDone = True
                objRet.m_bError = True
                objRet.m_szError = "Socket TimeOut"
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.m_bError = True
                objRet.m_szError = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                ' The whole accumulated buffer is decoded on each pass, so a marker split across
                ' two Receive calls is still found.
                Dim SzData As String = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotEndChars As Boolean = False
                If szEndMarker.Length > 0 Then
                    If SzData.ToLower.IndexOf(szEndMarker.ToLower) <> -1 Then bGotEndChars = True
                End If
                objRet.Data = SzData
                If bGotEndChars Then Exit While
            End If
        End While
        ' Only an empty result is turned into "No Reply". Partial data after a timeout is returned
        ' with the timeout error kept.
        If objRet.Data.Length = 0 Then
            objRet.m_bError = True
            objRet.m_szError = "No Reply"
            Return objRet
        End If
        Return objRet

    End Function
    ''' <summary>
    ''' Custom end strings used by the watcher and ReadString. Once any are added, CR and ACK no
    ''' longer end a packet; only an EndsWith match on one of these strings does, and LF/ACK
    ''' stripping is skipped.
    ''' </summary>
    Dim m_arrPacketTerminators As New ArrayList
    Public Sub AddPacketTerminator(szTerm As String)
        m_arrPacketTerminators.Add(szTerm)
    End Sub
    ''' <summary>
    ''' Size of the watcher's receive buffer. The getter raises values below 1 to 1, so setting 0
    ''' gives one-byte reads.
    ''' </summary>
    Private m_iRecieveBuffLen As Integer = 60000
    Property RecieveBufferLength As Integer
        Get
            If m_iRecieveBuffLen < 1 Then Return 1
            Return m_iRecieveBuffLen
        End Get
        Set(value As Integer)
            m_iRecieveBuffLen = value
        End Set
    End Property
    ''' <summary>
    ''' Background loop run by the event thread. It gathers incoming bytes into one packet until an
    ''' end is found, then raises onTransactionDataRecieved if the instance was built for
    ''' transactions, or onStatusDataRecieved otherwise. The loop ends when m_bConnected goes False,
    ''' when the socket reports not connected, or when a handler sets DisConnect. Only the
    ''' DisConnect route or an exception closes the socket on the way out.
    ''' </summary>
    Private Sub DataEventWatcher()
        Dim dtBuffEndTime As Date
        ' Seconds the packet-assembly loop waits for more bytes. Every read that returns data
        ' restarts this window.
        Dim iBuffWaitSecs As Integer = 30
        ' The buffer is sized once per watcher run, so a later RecieveBufferLength change applies
        ' only to the next watcher thread.
        Dim arrDataBuff(RecieveBufferLength - 1) As Byte
        Dim lDatabytes As Integer
        Dim arrStringData() As Byte
        Dim szCurrString As String = String.Empty
        Dim bBuffEnded As Boolean = False
        Dim bDetectedEol As Boolean = False
        ' Counts packets delivered in this watcher run and is passed in every event. Idle-timeout
        ' events carry the current count without raising it.
        Dim lPacketCount As Long = 0
        Dim bDisconnected As Boolean = False

        cLog.Log(m_szAppPath, m_eLogType, String.Concat("In ENTER DATA EVENTS FOR PORT ", m_iPort))
        ' Any exception ends the watcher. It is logged and the socket is closed through
        ' DisconnectProc.
        Try

            ' Each pass waits for the first byte of a packet, assembles the packet, then delivers
            ' it.
            While m_bConnected
                Dim lAvail As Integer = 0
                ' A pending SetTempTimeOut value is used for this wait only. For example,
                ' SetTempTimeOut(300) gives one 300-second idle wait, and later waits go back to
                ' TimeOutSeconds.
                If m_iTempTimeOut > 0 Then
                    m_dtLastPacketTime = Date.Now.AddSeconds(m_iTempTimeOut)
                    m_iTempTimeOut = 0
                Else
                    m_dtLastPacketTime = Date.Now.AddSeconds(TimeOutSeconds)
                End If

                cLog.Log(m_szAppPath, m_eLogType, String.Concat("START --- ENTER DATA EVENTS FOR PORT ", m_iPort, " Trans: ", m_bTranasction, " TimeOut: ", TimeOutSeconds))

                ' Idle wait for the first byte of a packet. Available returns -1 once the socket
                ' is gone, which leaves this loop at once.
                While lAvail = 0
                    lAvail = Available
                    If lAvail < 0 Then Exit While
                    If lAvail = 0 Then

                        Threading.Thread.Sleep(10)
                        ' The idle deadline has passed with nothing to read.
                        If Date.Now > m_dtLastPacketTime Then
                            If m_bWantFailOver Then
                                RaiseEvent onStatusDataRecieved(Me, New ChipPinEventArgs(m_bDirectLink, m_bTranasction, 0, "TimeOut", lPacketCount))
                            End If

                            ' A packet assembled earlier but never delivered, for example while
                            ' TriggerEvents was False, is handed to the handlers here or dropped,
                            ' and then cleared.
                            If szCurrString IsNot Nothing Then
                                If szCurrString.Length > 0 Then
                                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("Failsafe On Port", m_iPort, " Data: ", szCurrString, " Len: ", szCurrString.Length))
                                    If TriggerEvents Then

                                        Dim level1 As ChipPinEventArgs = Nothing
                                        If m_bTranasction Then
                                            level1 = New ChipPinEventArgs(m_bDirectLink, m_bTranasction, Me.m_iPort, szCurrString, lPacketCount)
                                            RaiseEvent onTransactionDataRecieved(Me, level1)
                                        Else
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("(timeout) In Event 2 On Port", m_iPort))
                                            level1 = New ChipPinEventArgs(m_bDirectLink, m_bTranasction, Me.m_iPort, szCurrString, lPacketCount)
                                            RaiseEvent onStatusDataRecieved(Me, level1)
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("(timeout) Out Event 2 On Port", m_iPort))

                                        End If
                                        If Not (level1 Is Nothing) Then
                                            bDisconnected = level1.DisConnect
                                        End If
                                    End If
                                    szCurrString = String.Empty
                                    arrStringData = Nothing
                                End If
                            End If


                            ' Moving the deadline on makes the idle handling repeat once every
                            ' TimeOutSeconds while the line stays quiet, instead of on every 10 ms
                            ' poll.
                            m_dtLastPacketTime = Date.Now.AddSeconds(TimeOutSeconds)
                        End If

                    End If
                    ' These checks run on every poll, so a disconnect ends the idle wait within
                    ' about one poll interval.
                    If Not IsConnected Then
                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Not Connected#1 On ", Me.m_iPort))
                        Exit While
                    End If
                    If Not m_bConnected Then
                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Not Connected#2 On ", Me.m_iPort))
                        Exit While
                    End If
                End While
                If m_bConnected Then
                    If IsConnected Then
                        If lAvail > 0 Then
                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Has ", CStr(lAvail), " Bytes To Read On Port: ", CStr(m_iPort)))
                            ' Starts the iBuffWaitSecs assembly window for this packet.
                            dtBuffEndTime = Now.AddSeconds(iBuffWaitSecs)
                            ' Data left from an earlier packet is discarded here, even if it was
                            ' never delivered.
                            szCurrString = String.Empty
                            arrStringData = Nothing
                            While (Date.Now < dtBuffEndTime)
                                ' This wait also ends when the 30-second window runs out, so a
                                ' partial packet from a silent peer is still handed on below.
                                While lAvail < 1 AndAlso Date.Now < dtBuffEndTime
                                    lAvail = Available
                                    If m_bConnected AndAlso IsConnected Then
                                        If lAvail < 1 Then
                                            Threading.Thread.Sleep(10)
                                        End If
                                    Else
                                        Exit While
                                    End If
                                End While

                                If lAvail > 0 Then
                                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Is Reading ", CStr(lAvail), " Bytes To Read On Port: ", CStr(m_iPort)))
                                    arrDataBuff.Initialize()
                                    ' Read returns -1 on a socket error and 0 when the peer has
                                    ' closed. Neither case adds anything to the packet.
                                    lDatabytes = Read(arrDataBuff, 0, arrDataBuff.Length)
                                    If lDatabytes > 0 Then
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Has Read ", CStr(lDatabytes), " Bytes To Read On Port: ", CStr(m_iPort)))
                                        dtBuffEndTime = Now.AddSeconds(iBuffWaitSecs)
                                        AddToArray(arrDataBuff, arrStringData, lDatabytes)
                                        ' The whole packet so far is decoded again after every
                                        ' read, so end strings that arrive split across reads are
                                        ' still matched.
                                        szCurrString = System.Text.Encoding.Default.GetString(arrStringData, 0, arrStringData.Length)
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Current String Data Is: ", cUtilities.StringToHex(szCurrString), " On Port: ", CStr(m_iPort)))
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Current String Data Is: ", szCurrString, " On Port: ", CStr(m_iPort)))
                                        bDetectedEol = False
                                        bBuffEnded = False

                                        ' The end-of-packet rules below apply only when
                                        ' PushOnNoData is off.
                                        If Not PushOnNoData Then
                                            ' EndsWith is case-sensitive and is tested against the
                                            ' whole packet, so a terminator followed by more bytes
                                            ' in the same read does not match. A match also sets
                                            ' m_bGotReplyChar for a waiting WriteTCPData.
                                            If m_arrPacketTerminators.Count > 0 Then
                                                For Each szTerm As String In m_arrPacketTerminators
                                                    If szCurrString.EndsWith(szTerm) Then
                                                        m_bGotReplyChar = True
                                                        bDetectedEol = True
                                                        bBuffEnded = True
                                                        Exit For
                                                    End If
                                                    Threading.Thread.Sleep(0)
                                                Next
                                            Else

                                                ' Default rules: a CR anywhere ends the packet, and
                                                ' an ACK anywhere ends it and also signals
                                                ' WriteTCPData. A CR alone does not set
                                                ' m_bGotReplyChar.
                                                If szCurrString.IndexOf(Convert.ToChar(13)) <> -1 Then
                                                    bDetectedEol = True
                                                    bBuffEnded = True
                                                End If
                                                If szCurrString.IndexOf(vbAck) <> -1 Then
                                                    m_bGotReplyChar = True
                                                    bBuffEnded = True
                                                    bDetectedEol = True
                                                End If

                                                ' Fallback end rule for transaction instances when
                                                ' no more bytes are pending. It needs at least 5
                                                ' characters, "1" as the third character, and 17 or
                                                ' more commas. For example, a 40-character reply
                                                ' starting "0,1," that contains 17 commas ends here
                                                ' with no CR or ACK.
                                                If Not bBuffEnded AndAlso
                                                        m_bTranasction AndAlso
                                                        Available = 0 AndAlso
                                                        szCurrString.Length >= 5 AndAlso
                                                        Mid(szCurrString, 3, 1) = "1" Then
                                                    Dim lCount As Integer = 0
                                                    For Each chChar In szCurrString
                                                        If chChar = "," Then lCount = lCount + 1
                                                    Next
                                                    If lCount >= 17 Then
                                                        bDetectedEol = True
                                                        bBuffEnded = True
                                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Counted: ", CStr(lCount), " Commas On Port: ", CStr(m_iPort)))
                                                    End If
                                                End If

                                            End If
                                            If Not bBuffEnded Then
                                                Threading.Thread.Sleep(0)
                                            End If
                                        End If
                                        If bDetectedEol Then
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher ExitPacket On Port: ", m_iPort))
                                            Exit While
                                        End If
                                    End If


                                    ' Read again so that the PushOnNoData test and the wait at the
                                    ' top of this loop both see the bytes still pending. A
                                    ' positive value skips the wait and reads at once.
                                    lAvail = Available

                                    If lAvail <> 0 Then
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Bytes Still Available ", CStr(lAvail), " On Port: ", CStr(m_iPort)))
                                    End If

                                    ' With PushOnNoData the packet ends as soon as a read leaves
                                    ' nothing pending. A packet is therefore whatever arrives in
                                    ' one unbroken burst, and a pause between two bursts splits
                                    ' them into two packets.
                                    If PushOnNoData AndAlso lAvail = 0 Then
                                        If szCurrString.Length > 0 Then
                                            bDetectedEol = True
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher PushOnNoData On Port: ", m_iPort))
                                            Exit While
                                        End If
                                    End If
                                Else
                                    If Not m_bConnected Then
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher m_bConnected = false On Port: ", m_iPort))
                                        Exit While
                                    End If
                                    If Not IsConnected Then
                                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher IsConnected = false On Port: ", m_iPort))
                                        Exit While
                                    End If
                                End If
                                If Not m_bConnected Then
                                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher m_bConnected2 = false On Port: ", m_iPort))
                                    Exit While
                                End If
                                If Not IsConnected Then
                                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher IsConnected2 = false On Port: ", m_iPort))
                                    Exit While
                                End If
                            End While
                            ' szCurrString now holds either a complete packet or a partial one, if
                            ' the window ran out or the connection dropped.
                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("GOT STRING REPLY FROM PORT: ", CStr(m_iPort), " DATA: ", szCurrString))
                            If m_iPort = 25000 Then
                                Threading.Thread.Sleep(0)
                            End If
                            If szCurrString.Length > 0 Then

                                If Port = 25000 Then
                                    Threading.Thread.Sleep(0)
                                End If

                                ' Under the default rules, LF and ACK are removed before delivery
                                ' but CR is kept. For example, "OK" followed by CR, LF and ACK is
                                ' delivered as "OK" followed by CR.
                                If Not PushOnNoData AndAlso m_arrPacketTerminators.Count = 0 Then

                                    Dim iPos As Integer
                                    Do
                                        iPos = szCurrString.IndexOf(Convert.ToChar(10))
                                        If iPos > -1 Then szCurrString = szCurrString.Remove(iPos, 1)
                                    Loop Until iPos = -1
                                    Do
                                        iPos = szCurrString.IndexOf(Convert.ToChar(vbAck))
                                        If iPos > -1 Then szCurrString = szCurrString.Remove(iPos, 1)
                                    Loop Until iPos = -1
                                End If

                                ' A packet made only of LF and ACK characters is now empty and is
                                ' neither counted nor delivered. A bare ACK has still set
                                ' m_bGotReplyChar above.
                                If szCurrString.Length > 0 Then
                                    ' Delivering a packet moves the idle deadline out by
                                    ' TimeOutSeconds.
                                    m_dtLastPacketTime = Date.Now.AddSeconds(TimeOutSeconds)
                                    lPacketCount += 1
                                    If TriggerEvents Then
                                        Dim objArgs As ChipPinEventArgs = Nothing
                                        If m_bTranasction Then
                                            objArgs = New ChipPinEventArgs(m_bDirectLink, m_bTranasction, Me.m_iPort, szCurrString, lPacketCount)
                                            ' Handlers run on this watcher thread. The args are
                                            ' passed ByRef so a handler can set DisConnect, which
                                            ' is read back below.
                                            RaiseEvent onTransactionDataRecieved(Me, objArgs)
                                            ' Waits 200 ms after each transaction packet before
                                            ' the watcher looks for the next one.
                                            Threading.Thread.Sleep(200)
                                            ' The buffers are cleared only when an event was
                                            ' raised. With TriggerEvents False the packet stays in
                                            ' szCurrString until new data arrives or the idle
                                            ' deadline passes.
                                            szCurrString = String.Empty
                                            arrStringData = Nothing
                                        Else
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("In Event 2 On Port", m_iPort))
                                            objArgs = New ChipPinEventArgs(m_bDirectLink, m_bTranasction, Me.m_iPort, szCurrString, lPacketCount)
                                            RaiseEvent onStatusDataRecieved(Me, objArgs)
                                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("Out Event 2 On Port", m_iPort))
                                            szCurrString = String.Empty
                                            arrStringData = Nothing
                                        End If
                                        If Not objArgs Is Nothing Then
                                            bDisconnected = objArgs.DisConnect
                                        End If
                                    End If
                                End If

                            End If
                        End If
                        ' A handler's DisConnect request ends the loop, and DisconnectProc then
                        ' closes the socket.
                        If bDisconnected Then
                            cLog.Log(m_szAppPath, m_eLogType, String.Concat("bDisconnect On Port ", m_iPort))
                            Exit While
                        End If
                    Else

                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("Not Connected1 EXIT Loop On Port ", m_iPort))
                        Exit While
                    End If


                Else

                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("Not Connected2 EXIT Loop On Port ", m_iPort))
                    Exit While
                End If
            End While
        Catch ex As Exception
            cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Exception On Port ", CStr(m_iPort), ": ", ex.Message))
            bDisconnected = True
        End Try
        ' The socket is closed here only when a handler asked for it or an exception ended the
        ' loop. Other exits leave it to the owner.
        If bDisconnected Then
            DisconnectProc()
        End If


    End Sub
    ''' <summary>
    ''' When True, the watcher and ReadString skip the terminator, CR, ACK and comma tests and end a
    ''' packet once nothing is pending. The watcher then also keeps LF and ACK in the delivered
    ''' data.
    ''' </summary>
    Property PushOnNoData() As Boolean
        Get
            Return m_bPushOnNoData
        End Get
        Set(ByVal value As Boolean)
            m_bPushOnNoData = value
        End Set
    End Property
    ''' <summary>
    ''' Connect reads this to decide whether to start the watcher, and WriteTCPData and
    ''' WriteTCPData2 read it to choose how to wait for an acknowledgement. StartEventWatcher sets
    ''' it True. Changing it after Connect does not start or stop a thread.
    ''' </summary>
    Property EnableEvents() As Boolean
        Get
            Return m_bEnableEvents
        End Get
        Set(ByVal value As Boolean)
            m_bEnableEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Reads chunks of up to iBytesToRead bytes, or 60001 bytes when iBytesToRead is 0 or less,
    ''' until the text contains a CR or ACK, and returns it with every CR and LF removed. With
    ''' iBytesToRead = 1, a reply that is a lone ACK comes back as Data equal to vbAck, which the
    ''' command methods compare against.
    ''' </summary>
    Function GetReplyString(ByVal iBytesToRead As Integer, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRet As New TCP_REPLY_STRUCT

        objRet.Data = String.Empty

        Dim dtTimeOutEnd As Date
        Dim lReceived As Long
        Dim arrBuff(60000) As Byte
        Dim bTimedOut As Boolean = False

        If iBytesToRead > 0 Then ReDim arrBuff(iBytesToRead - 1)

        While Not bTimedOut
            ' The deadline restarts on every pass, so lTimeOut is the longest gap allowed between
            ' chunks, not a limit on the whole call.
            dtTimeOutEnd = Date.Now.AddSeconds(lTimeOut)
            ' With no socket, the call returns at once with eSocketClosed and Data "Disconnected".
            If m_objSocket Is Nothing Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Return objRet
            End If
            If Not IsConnected Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Exit While
            End If
            Try
                While Available = 0
                    If Date.Now > dtTimeOutEnd Then
                        bTimedOut = True
                        Exit While
                    End If

                    If Not IsConnected Then
                        objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRet.Data = "Disconnected"
                        Exit While
                    End If
                    If (Available >= 1) Then Exit While
                    Threading.Thread.Sleep(1)
                    If (bTimedOut) Then Exit While
                End While
            Catch ex As Exception


            End Try
            lReceived = 0
            ' On silence the error becomes eTimeOut and Data is replaced by "Timeout", dropping
            ' any text already gathered, while m_arrBytes keeps the raw bytes. If a disconnect was
            ' seen in the wait, eSocketClosed is kept instead.
            If Available < 1 Then
                If objRet.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRet.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRet.Data = "Timeout"
                End If
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.eErrorCode = eTCPErrorCodes.eException
                objRet.Data = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                Dim SzData As String = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotEndChars As Boolean = False
                ' CR and ACK are both end marks and are found anywhere in the text. ACK stays in
                ' Data, while CR and LF are stripped.
                If SzData.IndexOf(Convert.ToChar(13)) > -1 Then bGotEndChars = True
                If SzData.IndexOf(vbAck) > -1 Then bGotEndChars = True
                SzData = SzData.Replace(Convert.ToChar(13), String.Empty)
                SzData = SzData.Replace(Convert.ToChar(10), String.Empty)
                objRet.Data = SzData
                If bGotEndChars Then Exit While
            End If
        End While
        Return objRet

    End Function
    ''' <summary>
    ''' Same loop and end rules as GetReplyString, but with a one-byte buffer. The CR/ACK test
    ''' therefore runs after every byte, and bytes after the end mark stay in the socket for the
    ''' next read.
    ''' </summary>
    Function GetReplyChar(ByVal iChar As Integer, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRet As New TCP_REPLY_STRUCT

        objRet.Data = String.Empty

        Dim dtTimeOutEnd As Date
        Dim lReceived As Long
        Dim arrBuff(0) As Byte
        Dim bTimedOut As Boolean = False
        While Not bTimedOut
            dtTimeOutEnd = Date.Now.AddSeconds(lTimeOut)
            If m_objSocket Is Nothing Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Return objRet
            End If
            If Not IsConnected Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Exit While
            End If
            Try
                While Available = 0
                    If Date.Now > dtTimeOutEnd Then
                        bTimedOut = True
                        Exit While
                    End If

                    If Not IsConnected Then
                        objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRet.Data = "Disconnected"
                        Exit While
                    End If
                    If (Available >= 1) Then Exit While
                    Threading.Thread.Sleep(1)
                    If (bTimedOut) Then Exit While
                End While
            Catch ex As Exception


            End Try
            lReceived = 0
            If Available < 1 Then
                If objRet.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRet.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRet.Data = "Timeout"
                End If
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.eErrorCode = eTCPErrorCodes.eException
                objRet.Data = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                Dim SzData As String = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotEndChars As Boolean = False
                If SzData.IndexOf(Convert.ToChar(13)) > -1 Then bGotEndChars = True
                If SzData.IndexOf(vbAck) > -1 Then bGotEndChars = True
                SzData = SzData.Replace(Convert.ToChar(13), String.Empty)
                SzData = SzData.Replace(Convert.ToChar(10), String.Empty)
                objRet.Data = SzData
                If bGotEndChars Then Exit While
            End If
        End While
        Return objRet

    End Function
    ''' <summary>
    ''' Same CR/ACK end rule and CR/LF stripping as GetReplyString, but with a 60001-byte buffer.
    ''' Bytes that follow the end mark in the same Receive are returned in Data too, so a reply and
    ''' the data after it can arrive as one string.
    ''' </summary>
    Function GetReply(ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRet As New TCP_REPLY_STRUCT

        objRet.Data = String.Empty

        Dim dtTimeOutEnd As Date
        Dim lReceived As Long
        Dim arrBuff(60000) As Byte
        Dim bTimedOut As Boolean = False
        While Not bTimedOut
            dtTimeOutEnd = Date.Now.AddSeconds(lTimeOut)
            If m_objSocket Is Nothing Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Return objRet
            End If
            If Not IsConnected Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Exit While
            End If
            Try
                While Available = 0
                    If Date.Now > dtTimeOutEnd Then
                        bTimedOut = True
                        Exit While
                    End If

                    If Not IsConnected Then
                        objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRet.Data = "Disconnected"
                        Exit While
                    End If
                    If (Available >= 1) Then Exit While
                    Threading.Thread.Sleep(1)
                    If (bTimedOut) Then Exit While
                End While
            Catch ex As Exception


            End Try
            lReceived = 0
            If Available < 1 Then
                If objRet.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRet.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRet.Data = "Timeout"
                End If
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.eErrorCode = eTCPErrorCodes.eException
                objRet.Data = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                Dim SzData As String = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotEndChars As Boolean = False
                If SzData.IndexOf(Convert.ToChar(13)) > -1 Then bGotEndChars = True
                If SzData.IndexOf(vbAck) > -1 Then bGotEndChars = True
                SzData = SzData.Replace(Convert.ToChar(13), String.Empty)
                SzData = SzData.Replace(Convert.ToChar(10), String.Empty)
                objRet.Data = SzData
                If bGotEndChars Then Exit While
            End If
        End While
        Return objRet

    End Function

    ''' <summary>
    ''' Returns the decoded text as received, with no CR or LF stripping. With markers, it stops
    ''' when the whole text ends with any of them, case-sensitive. With arrEndMarkers Nothing, it
    ''' stops once 500 ms pass after a chunk with nothing more arriving. An empty list matches
    ''' nothing, so the call runs until silence and then returns "Timeout".
    ''' </summary>
    Function GetReply(ByVal lTimeOut As Integer, ByVal arrEndMarkers As ArrayList) As TCP_REPLY_STRUCT
        Dim objRet As New TCP_REPLY_STRUCT

        objRet.Data = String.Empty

        Dim dtTimeOutEnd As Date
        Dim lReceived As Long
        Dim arrBuff(60000) As Byte
        Dim bTimedOut As Boolean = False
        While Not bTimedOut
            dtTimeOutEnd = Date.Now.AddSeconds(lTimeOut)
            If m_objSocket Is Nothing Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Return objRet
            End If
            If Not IsConnected Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Exit While
            End If
            Try
                While Available = 0
                    If Date.Now > dtTimeOutEnd Then
                        bTimedOut = True
                        Exit While
                    End If

                    If Not IsConnected Then
                        objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRet.Data = "Disconnected"
                        Exit While
                    End If
                    If (Available >= 1) Then Exit While
                    Threading.Thread.Sleep(1)
                    If (bTimedOut) Then Exit While
                End While
            Catch ex As Exception


            End Try
            lReceived = 0
            If Available < 1 Then
                If objRet.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRet.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRet.Data = "Timeout"
                End If
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.eErrorCode = eTCPErrorCodes.eException
                objRet.Data = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                objRet.Data = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotEndChars As Boolean = False
                If Not arrEndMarkers Is Nothing Then
                    For Each szEndChara As String In arrEndMarkers
                        If objRet.Data.EndsWith(szEndChara) Then
                            bGotEndChars = True
                            Dim iAvail As Integer = Available
                        End If

                    Next
                Else
                    ' Silence-based end: if 500 ms after a chunk nothing more is pending, the
                    ' reply is treated as complete.
                    Threading.Thread.Sleep(500)
                    If Available = 0 Then bGotEndChars = True
                End If

                If bGotEndChars Then Exit While
            End If
        End While
        Return objRet

    End Function
    ''' <summary>
    ''' Joins the items with an LF between each pair and none after the last, so the items "A" and
    ''' "B" are sent as A, LF, B. The result goes out through WriteString, with no poll and no
    ''' acknowledgement wait.
    ''' </summary>
    Function SendRequest(arrReq As ArrayList) As Boolean
        Dim szSendData As String = String.Empty
        For Each szReq As String In arrReq
            If szSendData.Length > 0 Then szSendData &= vbLf
            szSendData &= szReq
        Next
        Return WriteString(szSendData)
    End Function
    ''' <summary>
    ''' Converts the text at one byte per character and sends it with no connection poll and no
    ''' acknowledgement wait. It returns True only when Send reports the whole array written. With
    ''' no socket nothing is sent and lSent stays 0.
    ''' </summary>
    Function WriteString(szData As String) As Boolean
        Dim objRet As TCP_REPLY_STRUCT
        objRet = New TCP_REPLY_STRUCT
        objRet.Data = String.Empty
        Dim lSent As Integer
        lSent = 0
        Dim arrSend() As Byte

        arrSend = ConvertStringToByteArray(szData)
        If arrSend Is Nothing Then Return False

        Dim bConnected As Boolean = IsConnected

        If m_objSocket Is Nothing Then
        Else
            Try
                lSent = m_objSocket.Send(arrSend, 0, arrSend.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lSent = -1
            End Try
        End If


        If lSent = arrSend.Length Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Like the end-marker overload of GetReply, but the caller sizes the buffer (60001 bytes when
    ''' iRecieveBuffLen is below 1) and there is no silence rule. An empty terminator list therefore
    ''' reads until timeout. A match also sets m_bGotReplyChar. arrTerminators must not be Nothing,
    ''' because its Count is read outside any Try.
    ''' </summary>
    Function GetReply(arrTerminators As ArrayList, ByVal lTimeOut As Integer, iRecieveBuffLen As Integer) As TCP_REPLY_STRUCT


        Dim objRet As New TCP_REPLY_STRUCT
        objRet.Data = String.Empty
        If iRecieveBuffLen < 1 Then iRecieveBuffLen = 60001

        Dim dtTimeOutEnd As Date
        Dim lReceived As Long
        Dim arrBuff(iRecieveBuffLen - 1) As Byte
        Dim bTimedOut As Boolean = False
        While Not bTimedOut
            dtTimeOutEnd = Date.Now.AddSeconds(lTimeOut)
            If m_objSocket Is Nothing Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Return objRet
            End If
            If Not IsConnected Then
                objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRet.Data = "Disconnected"
                Exit While
            End If
            Try
                While Available = 0
                    If Date.Now > dtTimeOutEnd Then
                        bTimedOut = True
                        Exit While
                    End If

                    If Not IsConnected Then
                        objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRet.Data = "Disconnected"
                        Exit While
                    End If
                    If (Available >= 1) Then Exit While
                    Threading.Thread.Sleep(1)
                    If (bTimedOut) Then Exit While
                End While
            Catch ex As Exception


            End Try
            lReceived = 0
            If Available < 1 Then
                If objRet.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRet.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRet.Data = "Timeout"
                End If
                Exit While
            End If
            arrBuff.Initialize()
            Try
                lReceived = m_objSocket.Receive(arrBuff, 0, arrBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lReceived = -1
                objRet.eErrorCode = eTCPErrorCodes.eException
                objRet.Data = ex.Message
                Exit While
            End Try
            If (lReceived > 0) Then
                AddToArray(arrBuff, objRet.m_arrBytes, lReceived)
                Dim SzData As String = System.Text.Encoding.Default.GetString(objRet.m_arrBytes, 0, objRet.m_arrBytes.Length)
                Dim bGotTerm As Boolean = False
                If arrTerminators.Count > 0 Then
                    For Each szTerm As String In arrTerminators
                        If SzData.EndsWith(szTerm) Then
                            m_bGotReplyChar = True
                            bGotTerm = True
                            Exit For
                        End If
                        Threading.Thread.Sleep(0)
                    Next
                End If

                objRet.Data = SzData
                If bGotTerm Then Exit While
            End If
        End While
        Return objRet

    End Function

    ''' <summary>
    ''' Sends raw bytes with the same all-or-nothing success rule as WriteString, with no poll and
    ''' no wait.
    ''' </summary>
    Function Write(arrSendBuff() As Byte) As Boolean
        Dim lSent As Integer

        lSent = 0

        Dim bConnected As Boolean = IsConnected

        If m_objSocket Is Nothing Then
        Else
            Try
                lSent = m_objSocket.Send(arrSendBuff, 0, arrSendBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lSent = -1
            End Try
        End If


        If lSent = arrSendBuff.Length Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks the link with ConnectedWithPoll, which calls Disconnect (closing the socket and
    ''' stopping the watcher) if the peer has gone, then sends the whole buffer. When
    ''' bWaitForReplyChar is True, the acknowledgement is awaited in one of two ways. With the
    ''' watcher running, it polls m_bGotReplyChar for up to 10 seconds; without it, GetReplyChar
    ''' reads the reply directly, allowing 20 seconds of silence. m_szError holds the failure text,
    ''' or stays empty on success.
    ''' </summary>
    Private Function WriteTCPData(ByVal arrSendBuff As System.Array, bWaitForReplyChar As Boolean) As cWriteTCPDataResult
        Dim objRet As New cWriteTCPDataResult
        objRet.m_bOk = False
        objRet.m_szError = String.Empty
        Dim lSent As Integer
        lSent = 0
        If arrSendBuff Is Nothing Then
            objRet.m_bOk = False
            objRet.m_szError = "No Buffer"
            Return objRet
        End If
        ' Cleared before sending, so only an ACK or terminator seen after this point counts as the
        ' reply.
        m_bGotReplyChar = False

        If ConnectedWithPoll() Then

            If m_objSocket Is Nothing Then
            Else

                Try
                    lSent = m_objSocket.Send(CType(arrSendBuff, Byte()), 0, arrSendBuff.Length, Sockets.SocketFlags.None)
                Catch ex As Exception
                    lSent = -1
                    objRet.m_szError = "Send Ex: " & ex.Message
                End Try
            End If
            If lSent = arrSendBuff.Length Then
                If bWaitForReplyChar Then
                    ' Watcher mode: this thread does not touch the socket and only waits for the
                    ' flag the watcher sets, leaving the reply bytes for the watcher to read.
                    Dim dtStop As Date = Date.Now.AddSeconds(10)
                    If EnableEvents Then
                        While Not m_bGotReplyChar AndAlso Now < dtStop
                            If m_bGotReplyChar Then
                                objRet.m_bOk = True
                                Exit While
                            End If
                            Threading.Thread.Sleep(1)
                        End While
                        If m_bGotReplyChar Then
                            objRet.m_bOk = True
                        Else
                            If Not objRet.m_bOk Then
                                objRet.m_szError = "TimeOut Waiting For Reply"
                            End If
                        End If
                    Else
                        Dim Reply As TCP_REPLY_STRUCT
                        ' Direct mode: the reply counts only if, after CR and LF are stripped, it
                        ' is exactly one ACK character.
                        Reply = GetReplyChar(6, 20) 'vbAck
                        If Reply.eErrorCode = eTCPErrorCodes.eNOERROR AndAlso
                            Reply.Data = vbAck Then
                            m_bGotReplyChar = True
                        End If
                        objRet.m_bOk = m_bGotReplyChar
                    End If

                Else
                    ' When no wait was asked for, a complete send counts as success.
                    objRet.m_bOk = True
                End If
            Else
                objRet.m_bOk = False
                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = "Failed To Send All Data"
                End If
            End If
        Else
            objRet.m_bOk = False
            objRet.m_szError = "No Connected"
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Sends without a connection poll and always waits for an acknowledgement. In watcher mode it
    ''' waits up to 10 seconds for m_bGotReplyChar and returns a result with no error code set, so
    ''' the caller learns only whether the send completed. Otherwise it pauses 500 ms and returns
    ''' the result of GetReply(20) as it stands, setting m_bGotReplyChar when that reply is a lone
    ''' ACK. A short send returns eSocketClosed.
    ''' </summary>
    Private Function WriteTCPData2(ByVal arrSendBuff As System.Array) As TCP_REPLY_STRUCT
        Dim lSent As Integer = 0
        Dim objRet As New TCP_REPLY_STRUCT
        ' A Nothing buffer returns the default result without sending anything.
        If arrSendBuff Is Nothing Then Return objRet

        m_bGotReplyChar = False
        Dim bConnected As Boolean = IsConnected

        If m_objSocket Is Nothing Then
        Else
            Try
                lSent = m_objSocket.Send(CType(arrSendBuff, Byte()), 0, arrSendBuff.Length, Sockets.SocketFlags.None)
            Catch ex As Exception
                lSent = -1
            End Try
        End If
        If lSent = arrSendBuff.Length Then
            Dim dtStop As Date = Date.Now.AddSeconds(10)
            If EnableEvents Then
                While Not m_bGotReplyChar AndAlso Now < dtStop
                    If m_bGotReplyChar Then Exit While
                    Threading.Thread.Sleep(1)
                End While
            Else
                Threading.Thread.Sleep(500)
                objRet = GetReply(20)
                If objRet.eErrorCode = eTCPErrorCodes.eNOERROR AndAlso objRet.Data = vbAck Then
                    m_bGotReplyChar = True
                End If


            End If

        Else
            objRet.eErrorCode = eTCPErrorCodes.eSocketClosed
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Produces exactly one byte per character: Asc maps each character through the current code
    ''' page and CByte stores the code. An empty string gives an empty array, which sends as zero
    ''' bytes.
    ''' </summary>
    Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
        Dim arrBytes(stringToConvert.Length - 1) As Byte
        Dim chBytes As Char
        Dim lCurrByte As Long = 0

        For Each chBytes In stringToConvert

            arrBytes(CInt(lCurrByte)) = CByte(Asc(chBytes))
            lCurrByte += 1
        Next

        Return arrBytes
    End Function
    ''' <summary>
    ''' This overload logs the outgoing length and the result at eLogType.
    ''' </summary>
    Function SendTCPData(ByVal szData As String, ByVal bWaitForReplyChar As Boolean, eLogType As cLog.eLogType) As Boolean

        Dim arrSendData() As Byte
        arrSendData = ConvertStringToByteArray(szData)

        ' Goes through WriteTCPData, so the connection is polled first and, with bWaitForReplyChar
        ' True, the acknowledgement wait described there applies.
        Dim objResult As cWriteTCPDataResult = WriteTCPData(arrSendData, bWaitForReplyChar)
        ' szData.Length equals the number of bytes sent, because the conversion makes one byte per
        ' character.
        cLog.Log(m_szAppPath, eLogType, "SEND ->> " & szData.Length & " bytes Result: " & objResult.m_bOk & " Wait: " & bWaitForReplyChar & " " & objResult.m_szError)
        Return objResult.m_bOk

    End Function
    ''' <summary>
    ''' Converts the text and returns the result of WriteTCPData2 unchanged, including its always-on
    ''' acknowledgement wait.
    ''' </summary>
    Function SendTCPData2(ByVal szData As String) As TCP_REPLY_STRUCT

        Dim arrSendData() As Byte
        arrSendData = ConvertStringToByteArray(szData)

        Return WriteTCPData2(arrSendData)

    End Function

    ''' <summary>
    ''' Sends through WriteTCPData without an ACK wait, then, if bWaitForReply, reads the reply with
    ''' the end-marker overload of GetReply. A Nothing arrEndMarkers therefore ends the reply after
    ''' 500 ms of quiet. A failed send, including a failed connection poll, is reported as
    ''' eSocketClosed.
    ''' </summary>
    Function SendTCPData(ByVal szData As String, ByVal iTimeOutSeconds As Integer, arrEndMarkers As ArrayList, ByVal bWaitForReply As Boolean, ByVal bLog As Boolean) As TCP_REPLY_STRUCT
        Dim arrSend() As Byte
        Dim objReply As New TCP_REPLY_STRUCT

        arrSend = ConvertStringToByteArray(szData)

        If WriteTCPData(arrSend, False).m_bOk Then
            If bLog Then cLog.Log(m_szAppPath, m_eLogType, "Sent: " & szData)

            If bWaitForReply Then
                objReply = GetReply(iTimeOutSeconds, arrEndMarkers)
                If bLog Then
                    If objReply.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                        cLog.Log(m_szAppPath, m_eLogType, "Error On Get: " & objReply.ErrorText)
                    Else
                        cLog.Log(m_szAppPath, m_eLogType, "Got: " & objReply.Data)
                    End If

                End If
            End If

        Else
            objReply.eErrorCode = eTCPErrorCodes.eSocketClosed
        End If
        Return objReply
    End Function

    ''' <summary>
    ''' Set by SendTransaction and SendTransactionDirectLink after a send that counts as accepted.
    ''' The public setter lets callers clear it between transactions.
    ''' </summary>
    Public Property TransactionSent() As Boolean
        Get
            Return m_bTransactionSent
        End Get
        Set(ByVal value As Boolean)
            m_bTransactionSent = value
        End Set
    End Property
    Public Property TransactionCancelled() As Boolean
        Get
            Return m_bTransactionCancelled
        End Get
        Set(ByVal value As Boolean)
            m_bTransactionCancelled = value
        End Set
    End Property
    ''' <summary>
    ''' These command flags have no setter and the class never clears them, so once set True they
    ''' stay True for the life of the instance.
    ''' </summary>
    ReadOnly Property OffLineCommandSent() As Boolean
        Get
            Return m_bOffLineCommandSent
        End Get
    End Property
    ReadOnly Property LogoutCommandSent() As Boolean
        Get
            Return m_bLogoutCommandSent
        End Get
    End Property
    ReadOnly Property ReportCommandSent() As Boolean
        Get
            Return m_bReportCommandSent
        End Get
    End Property
    ReadOnly Property InfoCommandSent() As Boolean
        Get
            Return m_bInfoCommandSent
        End Get
    End Property
    ReadOnly Property IntegrationCommandsSent() As Boolean
        Get
            Return m_bIntegrationCommandsSent
        End Get
    End Property
    ''' <summary>
    ''' Clamps iMins to the range 0..99 and sends "STAYOFFLINE," followed by the number and CRLF, so
    ''' 150 is sent as "STAYOFFLINE,99". The send itself does not wait. With bWait, GetReplyString
    ''' reads one reply, and only a lone ACK sets OffLineCommandSent. Any other reply text is
    ''' returned in Data without an error code being set.
    ''' </summary>
    Function SendOffLineCommand(ByVal iMins As Integer, ByVal bWait As Boolean) As TCP_REPLY_STRUCT
        Dim szCommand As String = "STAYOFFLINE,"
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        If iMins > 99 Then iMins = 99
        If iMins < 0 Then iMins = 0
        szCommand = szCommand & CStr(iMins)
        m_bDirectLink = True
        If SendTCPData(szCommand + vbCrLf, False, m_eLogType) Then
            If bWait Then
                Dim Reply As TCP_REPLY_STRUCT
                Reply = GetReplyString(1, 20)
                If Reply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                    If Reply.Data = vbAck Then
                        m_bOffLineCommandSent = True
                    Else
                        objReply.Data = Reply.Data
                    End If
                Else
                    objReply.eErrorCode = Reply.eErrorCode
                    objReply.Data = Reply.Data
                End If
            Else
                m_bOffLineCommandSent = True
            End If
        Else
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
            objReply.Data = "Failed To Send Data To Ocius"
        End If
        Return objReply
    End Function

    ''' <summary>
    ''' Sends "O,0" with CRLF and marks LogoutCommandSent as soon as the send succeeds, without
    ''' reading any reply.
    ''' </summary>
    Function SendLogoutCommand() As TCP_REPLY_STRUCT
        Dim szCommand As String = "O,0"
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty

        m_bDirectLink = True
        If SendTCPData(szCommand + vbCrLf, False, m_eLogType) Then
            m_bLogoutCommandSent = True
        Else
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
            objReply.Data = "Failed To Send Data To Ocius"
        End If
        Return objReply
    End Function

    ''' <summary>
    ''' Sends "REP," followed by the enum's integer value and CRLF; an enum member with value 3
    ''' gives "REP,3". The bWait handling matches SendOffLineCommand.
    ''' </summary>
    Function SendReportCommand(eReport As EposDatabase.FunctionFlags.cOciusReport.eOciusReports, ByVal bWait As Boolean) As TCP_REPLY_STRUCT
        Dim szCommand As String = "REP,"
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        szCommand = szCommand & CInt(eReport)
        m_bDirectLink = True
        If SendTCPData(szCommand + vbCrLf, False, m_eLogType) Then
            If bWait Then
                Dim Reply As TCP_REPLY_STRUCT
                Reply = GetReplyString(1, 20)
                If Reply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                    If Reply.Data = vbAck Then
                        m_bReportCommandSent = True
                    Else
                        objReply.Data = Reply.Data
                    End If
                Else
                    objReply.eErrorCode = Reply.eErrorCode
                    objReply.Data = Reply.Data
                End If
            Else
                m_bReportCommandSent = True
            End If
        Else
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
            objReply.Data = "Failed To Send Data To Ocius"
        End If
        Return objReply
    End Function

    ''' <summary>
    ''' Sends "REQINFO,1" through "REQINFO,6" in turn, each followed by CRLF. With bWAit, each
    ''' command must be answered by a lone ACK, after which one more reply is read with GetReply(20)
    ''' and added to arrErrorCodes. A non-ACK reply puts its text in Data and the loop continues, so
    ''' a later one can overwrite it. A read error or a send failure stops the loop and is returned.
    ''' </summary>
    Function SendRequestInfoCommand(bWAit As Boolean) As TCP_REPLY_STRUCT
        Dim szCommand As String = String.Empty
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        Dim arrErrorCodes As New ArrayList()
        Dim szReply As String = String.Empty

        m_bDirectLink = True
        For iCount As Integer = 1 To 6
            szCommand = "REQINFO,"
            Select Case iCount
                Case 1
                    szCommand = szCommand & iCount
                Case 2
                    szCommand = szCommand & iCount
                Case 3
                    szCommand = szCommand & iCount
                Case 4
                    szCommand = szCommand & iCount
                Case 5
                    szCommand = szCommand & iCount
                Case 6
                    szCommand = szCommand & iCount
            End Select
            If SendTCPData(szCommand + vbCrLf, False, m_eLogType) Then
                If bWAit Then
                    Dim Reply As TCP_REPLY_STRUCT
                    Reply = GetReplyString(1, 20)
                    If Reply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                        If Reply.Data = vbAck Then
                            m_bInfoCommandSent = True
                            Dim objErrorCodeReply As TCP_REPLY_STRUCT
                            objErrorCodeReply = GetReply(20)
                            arrErrorCodes.Add(objErrorCodeReply)
                        Else
                            objReply.Data = Reply.Data
                        End If
                    Else
                        objReply.eErrorCode = Reply.eErrorCode
                        objReply.Data = Reply.Data
                        Exit For
                    End If
                Else
                    m_bInfoCommandSent = True
                End If
            Else
                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                objReply.Data = "Failed To Send Data To Ocius"
                Exit For
            End If
        Next
        Return objReply
    End Function
    ''' <summary>
    ''' Sends the caller's command unchanged with CRLF appended. The acknowledgement handling
    ''' matches SendOffLineCommand.
    ''' </summary>
    Function SendIntegrationCommand(ByVal szCommand As String, ByVal bWait As Boolean) As TCP_REPLY_STRUCT
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        m_bDirectLink = True

        If SendTCPData(szCommand + vbCrLf, False, m_eLogType) Then
            If bWait Then
                Dim Reply As TCP_REPLY_STRUCT
                Reply = GetReplyString(1, 20)
                If Reply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                    If Reply.Data = vbAck Then
                        m_bIntegrationCommandsSent = True
                    Else
                        objReply.Data = Reply.Data
                    End If
                Else
                    objReply.eErrorCode = Reply.eErrorCode
                    objReply.Data = Reply.Data
                End If
            Else
                m_bIntegrationCommandsSent = True
            End If
        Else
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
            objReply.Data = "Failed To Send Data To Ocius"
        End If
        Return objReply
    End Function

    ''' <summary>
    ''' Sends the login record's string and reads one reply with GetReply(20). A reply other than a
    ''' lone ACK is passed to the record's DecodeReply, so the login outcome ends up in the record.
    ''' The returned structure carries an error only for a Nothing record or a failed send.
    ''' </summary>
    Function SendLogon(objOciusLoginRecord As cOciusLoginRecord, ByRef objDevice As cEFTDeviceRec) As TCP_REPLY_STRUCT
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        ' A Nothing record returns eSpecificError with empty Data and sends nothing.
        If objOciusLoginRecord Is Nothing Then
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
        Else
            If SendTCPData(objOciusLoginRecord.SendString(True, objDevice), False, m_eLogType) Then
                Dim LoginReply As TCP_REPLY_STRUCT
                LoginReply = GetReply(20)
                If LoginReply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                    If LoginReply.Data <> vbAck Then
                        objOciusLoginRecord.DecodeReply(LoginReply.Data)
                    End If

                End If

            Else
                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                objReply.Data = "Failed To Send Data To Ocius"

            End If
        End If
        Return objReply

    End Function

    ''' <summary>
    ''' Fills the transaction record from the global ECR options and the arguments, then sends it
    ''' and waits for an acknowledgement. m_bTransactionSent is set on success. A non-empty
    ''' szPayToken replaces the eCNPTelephoneOrder modifier set by bCNP with eCNPAccountOnFile.
    ''' szPayToken must not be Nothing, because its Length is read.
    ''' </summary>
    Function SendTransaction(dValue As Double, szRef As String, ByRef objTRec As cOciusTRecord, objDevice As cEFTDeviceRec, bCNP As Boolean, szPayToken As String) As TCP_REPLY_STRUCT
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        objTRec.m_AccountNumber = gblOptions.cThisECR.OciusAccountNo
        objTRec.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
        objTRec.m_dTransactionValue = dValue
        objTRec.m_AccountID = gblOptions.cThisECR.OciusAccountID
        objTRec.MerchantReferenceNumberInvoice = szRef
        If bCNP Then
            objTRec.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPTelephoneOrder
        End If
        If szPayToken.Length > 0 Then
            objTRec.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPAccountOnFile
            objTRec.TokenID = szPayToken
            objTRec.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eDoNotRegister
        End If
        ' Passing True makes WriteTCPData wait for the ACK: up to 10 seconds on the watcher flag,
        ' or through GetReplyChar when events are off.
        If SendTCPData(objTRec.SendString(True, objDevice, objDevice.PromptForCashBack, objDevice.m_bPromptForGratuityOnPOS, objDevice.m_bPromptForGratuityOnPED), True, m_eLogType) Then
            m_bTransactionSent = True
        Else
            objReply.eErrorCode = eTCPErrorCodes.eSpecificError
            objReply.Data = "Failed To Send Data To Ocius"
        End If
        Return objReply

    End Function

    ''' <summary>
    ''' Fills the record, works out the credentials and sends the transaction, with a separate reply
    ''' branch per EFT system. An empty device UserID or PIN falls back to the global ECR value. If
    ''' the device has logged in before with different credentials, a log-off record is sent. When
    ''' that send succeeds, the call returns a "Logoff" error and does not send the transaction,
    ''' which then has to go in a later call.
    ''' </summary>
    Function SendTransactionDirectLink(dValue As Double, szRef As String,
                                       ByRef objTRec As cOciusTRecord, ByRef objDevice As cEFTDeviceRec, bCNP As Boolean, objGotCardDetails As cCreditCardDetails, bPromptForCashBack As Boolean, bPromptForGratuity As Boolean,
                                       bSuppressGratuityPrompt As Boolean, bSuppressCharitableDonation As Boolean,
                                       bPromptForGratuityOnPED As Boolean) As TCP_REPLY_STRUCT
        Dim objReply As New TCP_REPLY_STRUCT
        objReply.Data = String.Empty
        objReply.eErrorCode = eTCPErrorCodes.eNOERROR
        objTRec.m_AccountNumber = gblOptions.cThisECR.OciusAccountNo
        objTRec.m_dTransactionValue = dValue
        objTRec.m_AccountID = gblOptions.cThisECR.OciusAccountID
        objTRec.MerchantReferenceNumberInvoice = szRef
        objTRec.SuppressGratuityPrompt = bSuppressGratuityPrompt
        objTRec.SuppressCharitableDonation = bSuppressCharitableDonation
        ' Unlike SendTransaction, the modifier is not reset first, so a record passed in keeps its
        ' earlier modifier unless bCNP or card details set a new one.
        If bCNP Then
            objTRec.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPTelephoneOrder
        End If
        ' Card details replace any eCNPTelephoneOrder modifier with eCNPAccountOnFile and supply
        ' the token.
        If objGotCardDetails IsNot Nothing Then
            objTRec.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPAccountOnFile
            objTRec.TokenID = objGotCardDetails.Token
        End If
        m_bDirectLink = True
        Dim DeviceUserID As String = objDevice.UserID
        If DeviceUserID.Length = 0 Then
            DeviceUserID = gblOptions.cThisECR.OciusUserID
        End If

        Dim DevicePassword As String = objDevice.PIN
        If DevicePassword.Length = 0 Then
            DevicePassword = gblOptions.cThisECR.OciusUserPin
        End If

        If objDevice IsNot Nothing Then

            Dim bHasLoggedIn As Boolean = False
            ' Either stored value being non-empty counts as an earlier login. For example, a last
            ' user "A" against a new user "B" triggers the log-off.
            If objDevice.LastLoggedInUser.Length > 0 Then bHasLoggedIn = True
            If objDevice.LastLoggedInPass.Length > 0 Then bHasLoggedIn = True
            If bHasLoggedIn Then

                Dim bNewLogin As Boolean = False
                If objDevice.LastLoggedInUser <> DeviceUserID Then
                    'Relogin
                    bNewLogin = True
                End If
                If objDevice.LastLoggedInPass <> DevicePassword Then
                    'Relogin
                    bNewLogin = True

                End If
                If bNewLogin Then
                    Dim ObjLogOff As New cOciusLogOffRecord
                    ' If the log-off send fails, objReply keeps eNOERROR and the transaction is
                    ' still sent below.
                    If SendTCPData(ObjLogOff.SendString, False, m_eLogType) Then
                        objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                        objReply.Data = "Logoff"
                    End If
                End If
            End If
        End If

        If objReply.eErrorCode = eTCPErrorCodes.eNOERROR Then
            Dim szDataToSend As String = String.Empty

            ' Online-payments devices use the record's plain SendString, with the gratuity prompt
            ' suppressed unless bPromptForGratuityOnPED is set. Other systems pass the device and
            ' the three prompt flags.
            If objDevice.m_eEftSystem = cEFTDevices.eEFTSystem.eOnlinePayments Then
                objTRec.SuppressGratuityPrompt = Not bPromptForGratuityOnPED
                szDataToSend = objTRec.SendString
            Else
                szDataToSend = objTRec.SendString(True, objDevice, bPromptForCashBack, bPromptForGratuity, bPromptForGratuityOnPED)
            End If
            If gblOptions.szAppPath IsNot Nothing Then cLog.Log(gblOptions.szAppPath, Me.m_eLogType, "SEND: " & szDataToSend.Length & " bytes")
            If SendTCPData(szDataToSend, False, m_eLogType) Then
                ' For the first two systems, a successful send alone marks the transaction as sent
                ' and no reply is read here. Every other system reads one reply, allowing 10
                ' seconds of silence.
                Select Case objDevice.m_eEftSystem

                    Case cEFTDevices.eEFTSystem.eOnlinePayments
                        m_bTransactionSent = True
                    Case cEFTDevices.eEFTSystem.eIngenicoBlueMini
                        m_bTransactionSent = True
                    Case Else


                        Dim Reply As TCP_REPLY_STRUCT

                        Reply = GetReply(10)
                        Select Case Reply.eErrorCode
                            Case eTCPErrorCodes.eNOERROR
                                ' A lone ACK marks the transaction as sent, and any other reply is
                                ' decoded into the record.
                                If Reply.Data = vbAck Then
                                    m_bTransactionSent = True
                                Else
                                    objTRec.DecodeReply(Reply.Data)
                                End If
                                ' On any error-free reply, ACK or not, the credentials used are
                                ' saved through cEFTDevices.SetUserPass and copied to the device,
                                ' so the next call compares against them.
                                If objDevice IsNot Nothing Then
                                    Dim objDev As New EposDatabase.cEFTDevices
                                    objDev.SetUserPass(objDevice.m_EFTNo, DeviceUserID, DevicePassword)
                                    objDevice.LastLoggedInUser = DeviceUserID
                                    objDevice.LastLoggedInPass = DevicePassword
                                End If

                            ' Each reply error becomes eSpecificError with a fixed text. For
                            ' eSpecificError and unlisted codes, the reply's own ErrorText is used
                            ' instead.
                            Case eTCPErrorCodes.eException
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = "Exception In GetReply"

                            Case eTCPErrorCodes.eNotLoggedOn
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = "Not Logged On"

                            Case eTCPErrorCodes.eSocketClosed
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = "Socket Closed"

                            Case eTCPErrorCodes.eSpecificError
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = Reply.ErrorText

                            Case eTCPErrorCodes.eTimeOut
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = "TimeOut In GetReply"

                            Case Else
                                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                                objReply.Data = Reply.ErrorText


                        End Select
                End Select
            Else
                objReply.eErrorCode = eTCPErrorCodes.eSpecificError
                objReply.Data = "Failed To Send Data To Ocius"

            End If
        End If

        Return objReply

    End Function

    ''' <summary>
    ''' Clearing m_bConnected first tells the watcher loop to stop, and with events enabled the 300
    ''' ms pause gives it time to notice before the socket goes away. Shutdown and Disconnect run
    ''' only while the socket still reports connected, but Close always runs and the field is then
    ''' set to Nothing. Exceptions from each step are swallowed so the later steps still run, and
    ''' later reads see Available as -1.
    ''' </summary>
    Private Sub DisconnectProc()
        SyncLock m_objDisconLock



            If Me.m_bConnected Then
                Me.m_bConnected = False
            End If


            If Not m_objSocket Is Nothing Then

                If IsConnected Then
                    If m_bEnableEvents Then
                        Threading.Thread.Sleep(300)
                    End If

                    Try

                        m_objSocket.Shutdown(Sockets.SocketShutdown.Both)
                    Catch ex As Exception
                    End Try
                    If Not m_objSocket Is Nothing Then


                        Try
                            m_objSocket.Disconnect(False)

                        Catch ex As Exception
                        End Try

                    End If

                End If
                If Not m_objSocket Is Nothing Then
                    Try
                        m_objSocket.Close()

                    Catch ex As Exception
                    End Try


                    m_objSocket = Nothing
                End If
            End If
        End SyncLock

    End Sub
    ''' <summary>
    ''' Closes the socket before stopping the watcher thread, so the watcher has already been told
    ''' to stop through m_bConnected.
    ''' </summary>
    Sub Disconnect()
        Me.DisconnectProc()
        Me.StopEventWatcher()
    End Sub
    ''' <summary>
    ''' Reconnects to the port and IP stored by the last Connect, with a fixed 5-second connect
    ''' timeout. Since StartEventWatcher left EnableEvents True, a watcher that was running is
    ''' started again.
    ''' </summary>
    Function Reconnect() As Boolean
        Me.Disconnect()
        Dim iPort As Integer = Me.m_iPort
        Dim szIP As String = Me.m_szIp


        Return Me.Connect(iPort, szIP, 5)

    End Function
    ReadOnly Property PortString As String
        Get
            If m_szIp.Length > 0 Then
                Return m_szIp & ":" & m_iPort
            End If
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Uses the standard socket test: if Poll for read returns True within 1 ms while Available is
    ''' 0, the peer has closed the connection. It reports False in that case, when no socket exists,
    ''' or when polling throws. Only the peer-closed case also calls Disconnect, which stops the
    ''' watcher.
    ''' </summary>
    Function ConnectedWithPoll() As Boolean
        Dim bStatus As Boolean = False
        Try
            Dim s As Boolean = False, h As Boolean = False
            If Not m_objSocket Is Nothing Then
                s = m_objSocket.Poll(1000, SelectMode.SelectRead)
                h = (m_objSocket.Available = 0)
                If ((s = True) AndAlso (h = True)) Then
                    bStatus = False
                Else
                    bStatus = True
                End If
            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        End Try
        If Not bStatus Then
            'Disconnected
            Disconnect()
            Threading.Thread.Sleep(0)
        End If
        Return bStatus
    End Function
    ''' <summary>
    ''' Mirrors Socket.Connected, which reflects the outcome of the last operation rather than
    ''' probing the link; ConnectedWithPoll does the probing. With no socket it returns False.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get

            Dim bConnected As Boolean = False
            If Me.m_objSocket Is Nothing Then
            Else

                Try
                    bConnected = m_objSocket.Connected
                Catch ex As Exception
                End Try


            End If
            Return bConnected
        End Get
    End Property

    Property IP() As String
        Get
            If m_szIp Is Nothing Then Return String.Empty
            Return m_szIp
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = String.Empty
            If value.Length = 0 Then value = "127.0.0.1"
            m_szIp = value
        End Set
    End Property
    ''' <summary>
    ''' A plain field. It appears in the watcher thread name and log lines, and Connect overwrites
    ''' it.
    ''' </summary>
    Property Port() As Integer
        Get
            Return m_iPort
        End Get
        Set(ByVal value As Integer)
            m_iPort = value
        End Set
    End Property
    Public Function Connect(ByVal iPort As Integer, ByVal szIP As String, ByVal iTimeOutSeconds As Integer) As Boolean

        If szIP.Length = 0 Then szIP = "127.0.0.1"

        m_iPort = iPort
        m_szIp = szIP


        Dim objConnect As New cTCPTimeoutConnect(m_objSocket, iTimeOutSeconds, szIP, iPort)
        objConnect.Connect()
        m_bConnected = Me.IsConnected
        If Not m_bConnected Then Disconnect()

        If (m_bConnected And m_bEnableEvents) Then
            If Not StartEventWatcher() Then
                Disconnect()
            End If
        End If
        ' With events off, any watcher thread left over from an earlier connection is stopped.
        If (m_bConnected AndAlso (m_bEnableEvents = False)) Then
            StopEventWatcher()
        End If
        Return m_bConnected
    End Function

    ''' <summary>
    ''' Discards pending input in 501-byte reads. It sleeps 700 ms after each read that returns
    ''' data, so bytes still in flight arrive before the next Available check. With no socket,
    ''' Available is -1 and nothing happens.
    ''' </summary>
    Sub Flush()
        Dim arrBuff() As Byte
        ReDim arrBuff(500)
        While Available > 0
            arrBuff.Initialize()
            If Read(arrBuff, 0, arrBuff.Length) > 0 Then
                Threading.Thread.Sleep(700)
            End If

        End While
    End Sub
    ''' <summary>
    ''' Passes the thread to cUtilities.AbortThread but keeps the reference, so StartEventWatcher
    ''' later finds a started thread rather than Nothing.
    ''' </summary>
    Private Sub StopEventWatcher()

        If Not m_objEventThread Is Nothing Then
            cUtilities.AbortThread(m_objEventThread)
        End If


    End Sub

    ''' <summary>
    ''' Sets EnableEvents to True and starts the watcher thread. A Thread object can be started only
    ''' once, so a new one is created when the previous one was already started. A failed start is
    ''' reported as False, with EnableEvents reset.
    ''' </summary>
    Function StartEventWatcher() As Boolean

        Dim bConnected As Boolean = Me.m_bConnected
        Dim dResult As Boolean = False
        ' Any earlier watcher is stopped before a new thread is made and started.
        StopEventWatcher()

        If Not m_objEventThread Is Nothing Then
            Dim xState As System.Threading.ThreadState
            xState = m_objEventThread.ThreadState
        End If
        Me.m_bEnableEvents = True

        Try

            If m_objEventThread Is Nothing OrElse (m_objEventThread.ThreadState And System.Threading.ThreadState.Unstarted) = 0 Then
                m_objEventThread = New System.Threading.Thread(AddressOf Me.DataEventWatcher)
                m_objEventThread.Name = "cTCP EventThread Port " & Me.Port
            End If
            m_objEventThread.Start()
            dResult = True
        Catch ex As Exception
            Me.m_bEnableEvents = False
            dResult = False
        End Try
        Return dResult

    End Function
    ''' <summary>
    ''' Blocking counterpart to the watcher's assembly step. It reads one byte per Receive and
    ''' applies the same terminator, CR, ACK and comma rules, including setting m_bGotReplyChar. If
    ''' nothing is pending at the start, it returns an empty string at once. When bytes run out
    ''' before an end mark, it waits 400 ms once and, if none arrive, returns the partial text.
    ''' Unlike the watcher, it does not strip LF or ACK.
    ''' </summary>
    Function ReadString(ByVal lTimeOut As Integer) As String
        Dim iGotBytes As Integer
        Dim bOneChar(0) As Byte
        Dim szData As String = String.Empty
        Dim lDatabytes As Integer
        Dim arrStringData() As Byte = Nothing
        Dim bDetectedEol As Boolean
        Dim bBuffEnded As Boolean
        While Available > 0
            iGotBytes = Available
            If iGotBytes > 0 Then

                cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Is Reading ", CStr(iGotBytes), " Bytes To Read On Port: ", CStr(m_iPort)))
                bOneChar.Initialize()
                lDatabytes = Read(bOneChar, 0, bOneChar.Length)

                If lDatabytes > 0 Then

                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Has Read ", CStr(lDatabytes), " Bytes To Read On Port: ", CStr(m_iPort)))

                    AddToArray(bOneChar, arrStringData, lDatabytes)
                    szData = System.Text.Encoding.Default.GetString(arrStringData, 0, arrStringData.Length)
                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Current String Data Is: ", cUtilities.StringToHex(szData), " On Port: ", CStr(m_iPort)))
                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Current String Data Is: ", szData, " On Port: ", CStr(m_iPort)))
                    bDetectedEol = False
                    bBuffEnded = False

                    If Not PushOnNoData Then
                        If m_arrPacketTerminators.Count > 0 Then
                            For Each szTerm As String In m_arrPacketTerminators
                                If szData.EndsWith(szTerm) Then
                                    m_bGotReplyChar = True
                                    bDetectedEol = True
                                    bBuffEnded = True
                                    Exit For
                                End If
                                Threading.Thread.Sleep(0)
                            Next
                        Else

                            If szData.IndexOf(Convert.ToChar(13)) <> -1 Then
                                bDetectedEol = True
                                bBuffEnded = True
                            End If
                            If szData.IndexOf(vbAck) <> -1 Then
                                m_bGotReplyChar = True
                                bBuffEnded = True
                                bDetectedEol = True
                            End If

                            If Not bBuffEnded AndAlso
                                    m_bTranasction AndAlso
                                    Available = 0 AndAlso
                                    szData.Length >= 5 AndAlso
                                    Mid(szData, 3, 1) = "1" Then
                                Dim lCount As Integer = 0
                                For Each chChar In szData
                                    If chChar = "," Then lCount = lCount + 1
                                Next
                                If lCount >= 17 Then
                                    bDetectedEol = True
                                    bBuffEnded = True
                                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher Counted: ", CStr(lCount), " Commas On Port: ", CStr(m_iPort)))
                                End If
                            End If
                        End If
                        If Not bBuffEnded Then
                            Threading.Thread.Sleep(0)
                        End If
                    End If
                    If bDetectedEol Then
                        Exit While
                    End If
                End If
                iGotBytes = Available

                If Not bDetectedEol Then
                    If iGotBytes = 0 Then
                        Threading.Thread.Sleep(400)
                        iGotBytes = Available
                    End If
                End If

                If PushOnNoData AndAlso iGotBytes = 0 Then
                    If szData.Length > 0 Then
                        bDetectedEol = True
                        cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher PushOnNoData On Port: ", m_iPort))
                        Exit While
                    End If
                End If

            Else
                If Not m_bConnected Then
                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher m_bConnected = false On Port: ", m_iPort))
                    Exit While
                End If
                If Not IsConnected Then
                    cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher IsConnected = false On Port: ", m_iPort))
                    Exit While
                End If

            End If

            If Not m_bConnected Then
                cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher m_bConnected2 = false On Port: ", m_iPort))
                Exit While
            End If
            If Not IsConnected Then
                cLog.Log(m_szAppPath, m_eLogType, String.Concat("DataEventWatcher IsConnected2 = false On Port: ", m_iPort))
                Exit While
            End If
        End While
        If Not arrStringData Is Nothing Then
            szData = System.Text.Encoding.Default.GetString(arrStringData, 0, arrStringData.Length)
        End If
        Return szData
    End Function

    ''' <summary>
    ''' Thin wrapper over Socket.Receive. It returns the byte count on success, 0 when the peer has
    ''' closed, and -1 on any exception, including when no socket exists.
    ''' </summary>
    Function Read(ByVal buffer() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Integer
        Dim iReadbytes As Integer = -1

        Try
            iReadbytes = m_objSocket.Receive(buffer, Offset, Size, Sockets.SocketFlags.None)
        Catch ex As Exception
            iReadbytes = -1
        End Try
        Return iReadbytes
    End Function
    ''' <summary>
    ''' Sets a 3-second receive timeout on the socket, which stays in force for all later receives,
    ''' then maps each received byte to a character with Chr. buffer must hold at least Offset +
    ''' Size characters, because the copy loop runs over all Size bytes.
    ''' </summary>
    Function Read(ByRef buffer() As Char, ByVal Offset As Integer, ByVal Size As Integer) As Integer

        Dim iReadbytes As Integer = -1
        Dim arrByte(Size - 1) As Byte


        m_objSocket.ReceiveTimeout = 3000


        Try

            iReadbytes = m_objSocket.Receive(arrByte, 0, Size, Sockets.SocketFlags.None)
        Catch ex As Exception
            iReadbytes = -1
        End Try
        If iReadbytes > 0 Then

            For lLoop As Integer = 0 To arrByte.Length - 1
                buffer(Offset + lLoop) = Chr(arrByte(lLoop))
            Next
        End If

        Return iReadbytes
    End Function

    ''' <summary>
    ''' Returns -1 instead of throwing when there is no socket or the query fails. Most loops here
    ''' treat any value below 1 as no data, and the watcher's idle wait treats -1 as a reason to
    ''' leave.
    ''' </summary>
    Public ReadOnly Property Available() As Integer
        Get
            Dim iRet As Integer = -1
            If Not m_objSocket Is Nothing Then
                Try
                    iRet = m_objSocket.Available
                Catch ex As Exception
                    iRet = -1
                End Try

            End If
            Return iRet
        End Get
    End Property

    ''' <summary>
    ''' Carries one delivered packet and its context from the watcher to the event handlers.
    ''' Everything is fixed at construction except DisConnect, which a handler sets to make the
    ''' watcher close the connection after the event returns.
    ''' </summary>
    Public Class ChipPinEventArgs
        Inherits System.EventArgs

        Private ReadOnly m_bDirectLink As Boolean
        Private ReadOnly m_bTranasction As Boolean
        Private ReadOnly m_iPort As Integer
        Private ReadOnly m_szData As String
        Private m_lPacketCount As Long
        Private m_bDisconnect As Boolean

        Public Property DisConnect As Boolean
            Get
                Return m_bDisconnect
            End Get
            Set(value As Boolean)
                m_bDisconnect = value
            End Set
        End Property
        ReadOnly Property DirectLink As Boolean
            Get
                Return m_bDirectLink
            End Get
        End Property
        ReadOnly Property Tranasction As Boolean
            Get
                Return m_bTranasction
            End Get
        End Property

        ReadOnly Property Port As Integer
            Get
                Return m_iPort
            End Get
        End Property
        ''' <summary>
        ''' Number of packets delivered so far in this watcher run, counting this one. Idle-timeout
        ''' events repeat the last count.
        ''' </summary>
        ReadOnly Property PacketCount As Long
            Get
                Return m_lPacketCount
            End Get
        End Property

        ReadOnly Property Data As String
            Get
                If m_szData Is Nothing Then Return String.Empty
                Return m_szData
            End Get
        End Property


        Public Sub New(bDirectLink As Boolean, bTranasction As Boolean, ByVal iPort As Integer, ByVal szData As String, lPacketCount As Long)
            m_bDirectLink = bDirectLink
            m_bTranasction = bTranasction
            m_iPort = iPort
            m_szData = szData
            m_lPacketCount = lPacketCount

        End Sub

    End Class
    ''' <summary>
    ''' Private result of WriteTCPData. m_bOk reports success, and m_szError holds the failure text
    ''' or stays empty on success.
    ''' </summary>
    Private Class cWriteTCPDataResult

        Public m_bOk As Boolean
        Public m_szError As String
        Public Sub New()

        End Sub

    End Class
    ''' <summary>
    ''' Polls every 200 ms for up to iTimeOutSec seconds and returns the number of pending bytes,
    ''' without reading any. It returns 0 after a quiet timeout, or -1 when there is no socket.
    ''' </summary>
    Public Function WaitForData(iTimeOutSec As Integer) As Integer
        Dim dtTimeOutEnd As Date = Date.Now.AddSeconds(iTimeOutSec)
        While Date.Now < dtTimeOutEnd
            If Available > 0 Then Return Available
            Threading.Thread.Sleep(200)
        End While
        Return Available
    End Function

    ''' <summary>
    ''' Creates an instance of the cTCP class
    ''' </summary>
    Public Sub New(bTranasction As Boolean, szAppPath As String, Optional eLogType As cLog.eLogType = cLog.eLogType.TCPComms)
        ' bTranasction is fixed for the life of the instance and chooses which event the watcher
        ' raises; szAppPath and eLogType go to every log call. Nothing connects here: set
        ' EnableEvents first if the watcher is wanted, then call Connect.
        m_bTranasction = bTranasction
        m_szAppPath = szAppPath
        m_eLogType = eLogType
    End Sub
End Class
