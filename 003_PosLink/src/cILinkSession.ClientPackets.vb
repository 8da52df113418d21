' Handles the socket side of a client session: reading data from the connected TcpClient into a
' ciLinkDataBuffer until it holds a whole packet, sending replies, closing the connection, saving
' a transaction to a file and reading it back to check it, and tidying receipt print text.
' GetClientPacket and GetClientPacket2 run the same loop: check the connection, wait in 100 ms
' steps for bytes until a timeout, receive them, and pass them to the buffer until it reports
' PacketComplete. The result goes back through objBuffer.Status. All of these methods share
' m_Client; once CloseConnection sets it to Nothing, reads report DISCONNECTED and CloseConnection
' itself exits early.
Imports System.Net.Sockets
Imports EposDatabase
Imports EposDatabase.cTransaction
Imports EposComms
Imports EposComms.cTCPServer2
Imports EposWebComms.cPosLinkServer
Imports EposDatabase.cFinanceProvider
Imports EposComms.BaseComms
Imports EposWebComms
Imports TcpClient = System.Net.Sockets.TcpClient

Partial Public Class cILinkSession

#Region "Member Variables"

#End Region

    ''' <summary>
    ''' Makes up to five attempts. An attempt succeeds only when Serialize returns a positive length
    ''' and Deserialize of the same file returns an object, so a file that was written but cannot be
    ''' read back is retried. A Nothing transaction returns False without any attempt.
    ''' </summary>
    Private Function SerializeWithVerify(szModule As String, objTrans As cTransaction, szFileNameForTrack As String) As Boolean

        Dim iAttempts As Integer
        Dim iLen As Long
        Dim szError As String = String.Empty
        Dim bSuccess As Boolean = False

        If objTrans IsNot Nothing Then

            For iAttempts = 1 To 5

                ' Cleared on each attempt so the log shows only that attempt's error text.
                szError = String.Empty

                iLen = objTrans.Serialize(szFileNameForTrack, szError)

                If iLen < 1 Then
                    cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " Serialize Error " & szError & " Len: " & iLen & " Try = " & iAttempts)
                Else

                    ' Reads back from the file, not from memory, so the check covers what actually
                    ' reached the file.
                    If cTransaction.Deserialize(szFileNameForTrack, False, Nothing) IsNot Nothing Then
                        bSuccess = True
                        Exit For
                    Else
                        cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " Deserialize Error On Verification Try = " & iAttempts)
                    End If

                End If

            Next

        Else
            cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " SerializeWithVerify NO TRANSACTION")
        End If

        If bSuccess = False Then
            cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " SerializeWithVerify Returns FALSE")
        End If
        Return bSuccess

    End Function
    ''' <summary>
    ''' Only eSocket mode sends; any other mode returns False without sending. True means Send
    ''' reported the whole byte count. A partial send or an exception returns False.
    ''' </summary>
    Private Function SendReply(szData As String, bAddCRLF As Boolean) As Boolean

        If bAddCRLF Then
            ' The quarter-second pause applies only when a terminator is added, so every
            ' line-style reply is delayed by 250 ms.
            System.Threading.Thread.Sleep(250)
            szData = szData & vbCrLf
        End If

        Select Case m_eCommsMode

            Case eCommsMode.eSocket

                Dim bArray() As Byte = ConvertStringToByteArray(szData)
                Dim iLenSent As Integer = 0

                Try
                    iLenSent = m_Client.Client.Send(bArray, 0, bArray.Length, SocketFlags.None)
                Catch ex As Exception
                    cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " Send Reply Exception: " & ex.Message)
                    ' -1 can never equal an array length, so an exception always ends in the False
                    ' branch below.
                    iLenSent = -1
                End Try

                If iLenSent = bArray.Length Then
                    cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " Sent Reply: " & szData)
                    Return True
                Else
                    Return False
                End If

            Case Else

                Return False

        End Select

    End Function
    ''' <summary>
    ''' Identical to GetClientPacket except that received bytes go to AddData2 instead of AddData.
    ''' Ends with Status set to PACKETOK, TIMEOUT or DISCONNECTED, except on the m_bEndSessions exit
    ''' described below.
    ''' </summary>
    Private Sub GetClientPacket2(objBuffer As ciLinkDataBuffer, Optional iTimeOutSecs As Integer = 0)

        Const iSleepTimeMS As Integer = 100
        Const iTimeOutSecsDefault As Integer = 30

        If m_Client Is Nothing Then
            objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
            Return
        End If

        Dim lRecvBufferSize As Long = 0

        Dim lLen As Long
        Dim bBuffer() As Byte
        Dim objTimer As EposComms.cWaitTimer
        Dim iAvai As Integer
        Dim bConnected As Boolean

        Dim lTotalBytesRec As Long

        Try
            lRecvBufferSize = m_Client.ReceiveBufferSize
        Catch ex As Exception
            lRecvBufferSize = 0
        End Try

        If lRecvBufferSize < 1 Then
            objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
            Return
        End If

        ' New Byte(n) makes n + 1 elements, so each Receive may take one byte more than
        ' ReceiveBufferSize.
        bBuffer = New Byte(lRecvBufferSize) {}

        objTimer = New EposComms.cWaitTimer(0)
        iAvai = 0
        bConnected = True
        lTotalBytesRec = 0

        ' Any timeout under 5 seconds, including the default 0, becomes 30. A caller passing 3
        ' waits up to 30 seconds.
        If iTimeOutSecs < 5 Then
            iTimeOutSecs = iTimeOutSecsDefault
        End If


        Do While True

            bConnected = IsConnected
            Try
                iAvai = m_Client.Client.Available
            Catch ex As Exception
                iAvai = 0
                bConnected = False
            End Try

            If Not bConnected Then
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End If


            objTimer.TimeOutSeconds = iTimeOutSecs

            ' Polls every 100 ms, so a 30-second timeout allows about 300 polls. It exits early
            ' when data arrives, the connection drops, or m_bEndSessions is set.
            Do While (iAvai < 1 AndAlso Not objTimer.TimerNowDue)

                If Not IsConnected Then
                    objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                    Return
                End If

                Try
                    iAvai = m_Client.Client.Available
                Catch ex As Exception
                    iAvai = 0
                    objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                    Return
                End Try

                If iAvai >= 1 Then
                    Exit Do
                Else
                    Threading.Thread.Sleep(iSleepTimeMS)
                    ' This return leaves objBuffer.Status as it was, so the caller sees the
                    ' buffer's previous status, not TIMEOUT or DISCONNECTED.
                    If m_bEndSessions Then Return
                End If

            Loop

            ' Read again after the wait to tell whether data arrived or the timer ran out.
            Try
                iAvai = m_Client.Client.Available
            Catch ex As Exception
                iAvai = 0
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End Try

            lLen = -1

            ' TIMEOUT is reported only when the timer expires with nothing to read. Bytes already
            ' added from earlier chunks stay in objBuffer.
            If iAvai < 1 Then
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.TIMEOUT
                Return
            End If

            bBuffer.Initialize()

            Try
                ' Available was at least 1 just before, so this call has data ready and should not
                ' wait on the peer.
                lLen = m_Client.Client.Receive(bBuffer, 0, bBuffer.Length, SocketFlags.None)
            Catch ex As Exception
                lLen = -1
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End Try

            If lLen <> -1 Then

                lTotalBytesRec += lLen
                ' Only the first lLen bytes are valid; the buffer decides the packet's boundaries,
                ' and this loop only asks whether it is complete.
                objBuffer.AddData2(bBuffer, CInt(lLen))

                If objBuffer.PacketComplete Then

                    Exit Do

                End If

            End If

        Loop

        ' Reached only through the PacketComplete exit; every other path has already returned.
        objBuffer.Status = ciLinkDataBuffer.StatusTypes.PACKETOK


    End Sub

    ''' <summary>
    ''' Same loop as GetClientPacket2; the only difference is the AddData call below.
    ''' </summary>
    Private Sub GetClientPacket(objBuffer As ciLinkDataBuffer, Optional iTimeOutSecs As Integer = 0)

        Const iSleepTimeMS As Integer = 100
        Const iTimeOutSecsDefault As Integer = 30

        If m_Client Is Nothing Then
            objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
            Return
        End If

        Dim lRecvBufferSize As Long = 0

        Dim lLen As Long
        Dim bBuffer() As Byte
        Dim objTimer As EposComms.cWaitTimer
        Dim iAvai As Integer
        Dim bConnected As Boolean

        Dim lTotalBytesRec As Long

        Try
            lRecvBufferSize = m_Client.ReceiveBufferSize
        Catch ex As Exception
            lRecvBufferSize = 0
        End Try

        If lRecvBufferSize < 1 Then
            objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
            Return
        End If

        bBuffer = New Byte(lRecvBufferSize) {}

        objTimer = New EposComms.cWaitTimer(0)
        iAvai = 0
        bConnected = True
        lTotalBytesRec = 0

        If iTimeOutSecs < 5 Then
            iTimeOutSecs = iTimeOutSecsDefault
        End If


        Do While True

            bConnected = IsConnected
            Try
                iAvai = m_Client.Client.Available
            Catch ex As Exception
                iAvai = 0
                bConnected = False
            End Try

            If Not bConnected Then
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End If


            objTimer.TimeOutSeconds = iTimeOutSecs

            Do While (iAvai < 1 AndAlso Not objTimer.TimerNowDue)

                If Not IsConnected Then
                    objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                    Return
                End If

                Try
                    iAvai = m_Client.Client.Available
                Catch ex As Exception
                    iAvai = 0
                    objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                    Return
                End Try

                If iAvai >= 1 Then
                    Exit Do
                Else
                    Threading.Thread.Sleep(iSleepTimeMS)
                    If m_bEndSessions Then Return
                End If

            Loop

            Try
                iAvai = m_Client.Client.Available
            Catch ex As Exception
                iAvai = 0
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End Try

            lLen = -1

            If iAvai < 1 Then
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.TIMEOUT
                Return
            End If

            bBuffer.Initialize()

            Try
                lLen = m_Client.Client.Receive(bBuffer, 0, bBuffer.Length, SocketFlags.None)
            Catch ex As Exception
                lLen = -1
                objBuffer.Status = ciLinkDataBuffer.StatusTypes.DISCONNECTED
                Return
            End Try

            If lLen <> -1 Then

                lTotalBytesRec += lLen
                ' AddData rather than AddData2 is the only difference from GetClientPacket2.
                objBuffer.AddData(bBuffer, CInt(lLen))

                If objBuffer.PacketComplete Then

                    Exit Do

                End If

            End If

        Loop

        objBuffer.Status = ciLinkDataBuffer.StatusTypes.PACKETOK

    End Sub

    ''' <summary>
    ''' False when m_Client or its socket is Nothing, or when reading them throws. Socket.Connected
    ''' reflects the last send or receive, so a peer that dropped silently can still read as
    ''' connected until an operation fails.
    ''' </summary>
    Private ReadOnly Property IsConnected As Boolean
        Get

            Dim bConnected As Boolean = False

            If m_Client IsNot Nothing Then
                Try
                    If m_Client.Client IsNot Nothing Then
                        bConnected = m_Client.Client.Connected
                    End If
                Catch ex As Exception
                    bConnected = False
                End Try

            End If

            Return bConnected

        End Get
    End Property


    ''' <summary>
    ''' Each step has its own Try so that one failure does not skip the rest. Disconnect runs only
    ''' while connected, then the socket and the client are closed, then m_Client is cleared.
    ''' bWasTimeOut is used only in the log line.
    ''' </summary>
    Private Sub CloseConnection(bWasTimeOut As Boolean)

        cLog.Log(m_szAppPath, cLog.eLogType.DebugMessage, ClientIP & " CloseConnection: Timeout = " & bWasTimeOut)

        ' Makes repeated calls harmless once m_Client has been cleared.
        If m_Client Is Nothing Then Exit Sub

        If IsConnected Then
            Try
                m_Client.Client.Disconnect(False)
            Catch ex As Exception
            End Try
        End If

        Try
            m_Client.Client.Close()
        Catch ex As Exception
        End Try

        Try
            m_Client.Close()
        Catch ex As Exception
        End Try

        m_Client = Nothing

    End Sub

    ''' <summary>
    ''' szPrintText must not be Nothing, because Split is called on it directly. Input is split on
    ''' LF, empty pieces are dropped, and each kept line ends in CRLF, with a " " line placed before
    ''' the first one. For example, "A" CR LF LF "B" gives " " CRLF "A" CRLF "B" CRLF. Input with no
    ''' non-empty lines returns an empty string.
    ''' </summary>
    Private Function CheckPrintText(szPrintText As String) As String

        Dim szFinal As String
        Dim arr() As String
        Dim sz As String

        arr = szPrintText.Split(vbLf)
        szFinal = String.Empty

        For Each sz In arr

            ' A piece holding only a CR is not empty here, so it comes out as a blank CRLF line.
            If sz IsNot Nothing AndAlso sz.Length > 0 Then

                If szFinal.Length = 0 Then
                    'Just for Retail Receipt
                    szFinal = szFinal & " " & vbCrLf
                End If

                'Speedpoint does not accept the £ symbol
                sz = sz.Replace(Chr(163), "")

                ' Split already removed every LF; removing the CR left from a CRLF ending stops
                ' the line from getting a doubled terminator when CRLF is appended below.
                sz = sz.Replace(vbLf, "")
                sz = sz.Replace(vbCr, "")

                szFinal = szFinal & sz & vbCrLf
            End If
        Next

        Return szFinal

    End Function

End Class
