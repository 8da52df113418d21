''' <summary>
''' A TCP listener for packets framed by a start byte (0: none) and an end byte. Each packet is
''' raised as OnPacketsRecieved; when replies are on, the ReplyData a handler leaves is sent back
''' on the same connection. A closed connection is raised as OnDisconnect.
''' </summary>
Public Class cSimpleTCPServer

    ''' <summary>The byte that ends a terminal's packet sent to the IRC listener.</summary>
    Public Const IRC_PACKET_END As Byte = 255

    Public Event OnPacketsRecieved(ByVal sender As Object, ByVal e As TCPServerEventArgs)
    Public Event OnDisconnect(ByVal sender As Object, ByVal e As TCPServerEventArgs)

    Private m_objListener As TcpListener = Nothing
    Private m_objThread As Thread = Nothing
    Private m_szAppPath As String = String.Empty
    Private m_bSendReply As Boolean
    Private m_iEndMarker As Integer
    Private m_iStartMarker As Integer
    Private m_eEncoding As eEncodingMethod
    ''' <summary>
    ''' Incremented with Interlocked, so each connection gets its own ID, starting at 1, even when
    ''' sessions start at the same time.
    ''' </summary>
    Private m_lNextThreadID As Long

    Public Class TCPServerEventArgs
        Inherits EventArgs

        Public ThreadID As Long
        Public ClientIP As String
        Public Message As String
        Public IsError As Boolean
        Public BytesRecieved As Byte()
        ''' <summary>Set by a handler: the answer to send back.</summary>
        Public ReplyData As String = String.Empty

        Public Sub New(ByVal lThreadID As Long, ByVal szClientIP As String, ByVal szMessage As String, ByVal bError As Boolean, ByVal arrBytes As Byte())
            ThreadID = lThreadID
            ClientIP = szClientIP
            Message = szMessage
            IsError = bError
            BytesRecieved = arrBytes
        End Sub
    End Class

    Public Enum eEncodingMethod
        eASCII
        eClearText
    End Enum

    Public ReadOnly Property IsListening() As Boolean
        Get
            Return m_objListener IsNot Nothing
        End Get
    End Property

    Friend Shared Function GetEncoding(ByVal eEncoding As eEncodingMethod) As Text.Encoding
        ' eClearText is read and written as UTF-8; every other value uses ASCII.
        If eEncoding = eEncodingMethod.eClearText Then Return Text.Encoding.UTF8
        Return Text.Encoding.ASCII
    End Function

    ''' <summary>
    ''' Starts listening on iPort on every address. False when the port can't be opened.
    ''' </summary>
    Public Function StartServer(ByVal iPort As Integer, ByVal szAppPath As String, ByVal bSendReply As Boolean, ByVal iEndMarker As Integer, ByVal iStartMarker As Integer, Optional ByVal eEncoding As eEncodingMethod = eEncodingMethod.eASCII) As Boolean
        ' Stops any running listener first, so a second call replaces it instead of opening
        ' another.
        StopServer()
        m_szAppPath = szAppPath
        m_bSendReply = bSendReply
        m_iEndMarker = iEndMarker
        m_iStartMarker = iStartMarker
        m_eEncoding = eEncoding
        Try
            m_objListener = New TcpListener(IPAddress.Any, iPort)
            m_objListener.Start()
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.eComms, "TCP Server Port " & iPort & " EX: " & ex.Message)
            m_objListener = Nothing
            Return False
        End Try
        m_objThread = New Thread(AddressOf Accept)
        m_objThread.IsBackground = True
        m_objThread.Name = "cSimpleTCPServer " & iPort
        m_objThread.Start()
        Return True
    End Function

    Public Sub StopServer()
        Dim objListener As TcpListener = m_objListener
        ' The field is cleared before Stop, so the Accept loop sees Nothing and leaves. Stop makes
        ' a blocked AcceptTcpClient throw, which also ends that loop.
        m_objListener = Nothing
        If objListener IsNot Nothing Then
            Try
                objListener.Stop()
            Catch ex As Exception
            End Try
        End If
        If m_objThread IsNot Nothing Then
            ' Waits at most one second for the accept thread. Sessions already open keep their own
            ' threads and connections.
            m_objThread.Join(1000)
            m_objThread = Nothing
        End If
    End Sub

    Private Sub Accept()
        Do
            Dim objListener As TcpListener = m_objListener
            If objListener Is Nothing Then Exit Do
            Dim objClient As TcpClient
            Try
                objClient = objListener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            ' Each connection is served on its own background thread, so a slow handler only holds
            ' up its own client.
            Dim objSession As New Thread(Sub() Serve(objClient))
            objSession.IsBackground = True
            objSession.Start()
        Loop
    End Sub

    ''' <summary>
    ''' Reads packets from one connection until it closes.
    ''' </summary>
    Private Sub Serve(ByVal objClient As TcpClient)
        Dim lThreadID As Long = Interlocked.Increment(m_lNextThreadID)
        Dim szClientIP As String = String.Empty
        Dim objPacket As New IO.MemoryStream
        ' With no start marker every byte belongs to a packet; otherwise bytes are ignored until
        ' the start marker arrives.
        Dim bInPacket As Boolean = (m_iStartMarker = 0)
        Dim objEncoding As Text.Encoding = GetEncoding(m_eEncoding)

        Try
            szClientIP = CType(objClient.Client.RemoteEndPoint, IPEndPoint).Address.ToString()
            Dim objStream As NetworkStream = objClient.GetStream()
            Dim arrBuffer(4095) As Byte
            Do
                Dim iRead As Integer = objStream.Read(arrBuffer, 0, arrBuffer.Length)
                ' A read of 0 means the other side closed the connection; any partial packet is
                ' dropped.
                If iRead <= 0 Then Exit Do
                For i As Integer = 0 To iRead - 1
                    Dim bByte As Byte = arrBuffer(i)
                    If Not bInPacket Then
                        ' The start marker itself is not stored. Once inside a packet, a further
                        ' start byte is kept as data.
                        If bByte = m_iStartMarker Then bInPacket = True
                    ElseIf bByte = m_iEndMarker Then
                        Dim arrBytes() As Byte = objPacket.ToArray()
                        objPacket.SetLength(0)
                        bInPacket = (m_iStartMarker = 0)
                        Dim e As New TCPServerEventArgs(lThreadID, szClientIP, objEncoding.GetString(arrBytes), False, arrBytes)
                        ' Handlers run on this session's thread. Any reply is written before the
                        ' next byte is looked at, so replies go out in packet order.
                        RaiseEvent OnPacketsRecieved(Me, e)
                        ' The reply is written as encoded text without start or end markers added.
                        If m_bSendReply AndAlso Not String.IsNullOrEmpty(e.ReplyData) Then
                            Dim arrReply() As Byte = objEncoding.GetBytes(e.ReplyData)
                            objStream.Write(arrReply, 0, arrReply.Length)
                        End If
                    Else
                        objPacket.WriteByte(bByte)
                    End If
                Next
            Loop
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eComms, "TCP Server Client " & szClientIP & " EX: " & ex.Message)
        End Try

        Try
            objClient.Close()
        Catch ex As Exception
        End Try
        ' Raised after every session ends, whether the other side closed or an error was logged.
        RaiseEvent OnDisconnect(Me, New TCPServerEventArgs(lThreadID, szClientIP, "Client Disconnected", False, Nothing))
    End Sub

End Class
