''' <summary>
''' A TCP client for packets framed by a start byte (0: none) and an end byte: Send writes text,
''' GetPacket reads one packet, SendAndGetReply does both with this client's own markers.
''' </summary>
Public Class cSimpleTCPClient

    Public Event OnRecieveData(ByVal sender As Object, ByVal e As cSimpleTCPServer.TCPServerEventArgs)

    Private m_objClient As TcpClient = Nothing
    ''' <summary>
    ''' Holds bytes already read from the socket but not yet returned as a packet. GetPacket appends
    ''' to it and keeps whatever follows a packet's end marker, and Close empties it.
    ''' </summary>
    Private m_objPending As New IO.MemoryStream

    Public StartMarker As Integer
    ''' <summary>
    ''' The framing that SendAndGetReply uses: 10 (line feed) ends a reply, and the StartMarker
    ''' default of 0 means a reply has no start byte.
    ''' </summary>
    Public EndMarker As Integer = 10
    Public Encoding As cSimpleTCPServer.eEncodingMethod = cSimpleTCPServer.eEncodingMethod.eASCII
    ''' <summary>While GetPacket waits, a connection the other side closed ends the wait.</summary>
    Public CheckConnectedWithPoll As Boolean

    Public Class ConnectResult
        Public m_bError As Boolean
        Public m_szError As String
    End Class

    Public Class cConnectResult
        Inherits ConnectResult
    End Class

    Public Class cGetPacketResult
        ''' <summary>
        ''' Starts as eTimeOut, so a result that is never filled in reports a time out rather than
        ''' success.
        ''' </summary>
        Public m_eErrorCode As cSimpleTCPClient.eErrorCode = eErrorCode.eTimeOut
        Public Data As String = String.Empty
        Public ErrorMessage As String = String.Empty

        ''' <summary>The packet without its carriage returns and line feeds.</summary>
        Public ReadOnly Property DataNoCR() As String
            Get
                Return Data.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Several names share 0, so a test against any of them detects success.
    ''' </summary>
    Public Enum eErrorCode
        eNOError = 0
        eNone = 0
        eSuccess = 0
        NoError = 0
        None = 0
        eConnectFailed = 1
        eDisconnected = 2
        eNotConnected = 3
        eTimeOut = 4
    End Enum

    Public Function Connect(ByVal szIP As String, ByVal iPort As Integer) As cConnectResult
        Dim objResult As New cConnectResult
        ' Drops any earlier connection and its pending bytes before a new attempt.
        Close()
        Try
            m_objClient = New TcpClient()
            m_objClient.Connect(szIP, iPort)
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
            Close()
        End Try
        Return objResult
    End Function

    Public ReadOnly Property Connected() As Boolean
        Get
            Return m_objClient IsNot Nothing AndAlso m_objClient.Connected
        End Get
    End Property

    ''' <summary>Connected, and the other side has not closed the connection.</summary>
    Public ReadOnly Property ConnectedWithPoll() As Boolean
        Get
            If Not Connected Then Return False
            Try
                ' A socket that is readable but has no bytes waiting means the other side has
                ' closed; readable with bytes waiting still counts as connected.
                Return Not (m_objClient.Client.Poll(0, SelectMode.SelectRead) AndAlso m_objClient.Client.Available = 0)
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property Available() As Integer
        Get
            If Not Connected Then Return 0
            ' Counts the pending bytes too, because they may already hold a whole packet that
            ' GetPacket can return without reading the socket.
            Return m_objClient.Available + CInt(m_objPending.Length)
        End Get
    End Property

    Public Sub Close()
        If m_objClient IsNot Nothing Then
            Try
                m_objClient.Close()
            Catch ex As Exception
            End Try
            m_objClient = Nothing
        End If
        m_objPending.SetLength(0)
    End Sub

    ''' <summary>Bytes written, or 0 when not connected or the send failed.</summary>
    Public Function Send(ByVal szData As String) As Integer
        If Not Connected Then Return 0
        Try
            Dim arrBytes() As Byte = cSimpleTCPServer.GetEncoding(Encoding).GetBytes(szData)
            m_objClient.GetStream().Write(arrBytes, 0, arrBytes.Length)
            Return arrBytes.Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads one packet between iStartMarker (0: none) and iEndMarker, waiting up to
    ''' iTimeOutSeconds. Bytes after the packet are kept for the next call.
    ''' </summary>
    Public Function GetPacket(ByVal iTimeOutSeconds As Integer, ByVal iStartMarker As Integer, ByVal iEndMarker As Integer) As cGetPacketResult
        Dim objResult As New cGetPacketResult
        If Not Connected Then
            objResult.m_eErrorCode = eErrorCode.eNotConnected
            objResult.ErrorMessage = "Not Connected"
            Return objResult
        End If

        Dim objWatch As Stopwatch = Stopwatch.StartNew()
        Try
            Do
                Dim arrPending() As Byte = m_objPending.ToArray()
                ' IndexOf gives -1 when the start marker is missing, so iStart becomes 0 and the
                ' next test treats that as not found. For pending bytes {2,65,66,3} with start 2
                ' and end 3, iStart is 1.
                Dim iStart As Integer = If(iStartMarker = 0, 0, Array.IndexOf(arrPending, CByte(iStartMarker)) + 1)
                If iStartMarker = 0 OrElse iStart > 0 Then
                    Dim iEnd As Integer = Array.IndexOf(arrPending, CByte(iEndMarker), iStart)
                    If iEnd >= 0 Then
                        ' The upper bound iEnd - iStart - 1 makes the packet the bytes between the
                        ' markers; in the example iEnd is 3, giving 2 bytes, "AB". An end marker
                        ' right after the start gives an empty packet.
                        Dim arrPacket(iEnd - iStart - 1) As Byte
                        Array.Copy(arrPending, iStart, arrPacket, 0, arrPacket.Length)
                        m_objPending.SetLength(0)
                        ' Everything up to and including the end marker is discarded, including
                        ' any bytes before the start marker; the rest stays for the next call.
                        m_objPending.Write(arrPending, iEnd + 1, arrPending.Length - iEnd - 1)
                        objResult.Data = cSimpleTCPServer.GetEncoding(Encoding).GetString(arrPacket)
                        objResult.m_eErrorCode = eErrorCode.eNOError
                        ' Handlers run on the caller's thread before the packet is returned; the
                        ' thread ID 0 and empty client IP mark it as coming from this client.
                        RaiseEvent OnRecieveData(Me, New cSimpleTCPServer.TCPServerEventArgs(0, String.Empty, objResult.Data, False, arrPacket))
                        Return objResult
                    End If
                End If

                ' Reads whatever is waiting in one go, then loops back to look for a packet in the
                ' grown buffer. The timeout is only checked when nothing is waiting, so a steady
                ' stream with no end marker keeps the loop reading.
                If m_objClient.Available > 0 Then
                    Dim arrBuffer(m_objClient.Available - 1) As Byte
                    Dim iRead As Integer = m_objClient.GetStream().Read(arrBuffer, 0, arrBuffer.Length)
                    m_objPending.Seek(0, IO.SeekOrigin.End)
                    m_objPending.Write(arrBuffer, 0, iRead)
                ElseIf objWatch.Elapsed.TotalSeconds >= iTimeOutSeconds Then
                    objResult.m_eErrorCode = eErrorCode.eTimeOut
                    objResult.ErrorMessage = "Timed Out"
                    Return objResult
                ElseIf CheckConnectedWithPoll AndAlso Not ConnectedWithPoll Then
                    objResult.m_eErrorCode = eErrorCode.eDisconnected
                    objResult.ErrorMessage = "Disconnected"
                    Return objResult
                Else
                    ' Waits briefly so the empty-socket loop does not spin the CPU.
                    Thread.Sleep(10)
                End If
            Loop
        Catch ex As Exception
            ' Read or poll failures are reported as a disconnection; the pending bytes are left as
            ' they were.
            objResult.m_eErrorCode = eErrorCode.eDisconnected
            objResult.ErrorMessage = ex.Message
            Return objResult
        End Try
    End Function

    Public Function SendAndGetReply(ByVal szData As String, ByVal iTimeOutSeconds As Integer) As cGetPacketResult
        ' An empty szData also encodes to 0 bytes, so it is reported as a failed send.
        If Send(szData) = 0 Then
            Dim objResult As New cGetPacketResult
            objResult.m_eErrorCode = If(Connected, eErrorCode.eDisconnected, eErrorCode.eNotConnected)
            objResult.ErrorMessage = "Send Failed"
            Return objResult
        End If
        Return GetPacket(iTimeOutSeconds, StartMarker, EndMarker)
    End Function

End Class
