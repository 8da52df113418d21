''' <summary>
''' A named web-socket connection to one of the till's services (web orders, stock, drinks
''' exchange, card terminals); raises onOpen, onMsg and onClose as the connection opens, receives and
''' closes.
''' </summary>
Public Class cWebSocket

    Public Class WebStocketEventArgs
        Inherits EventArgs
        Public m_bFromError As Boolean
        Public m_szData As String = String.Empty
        Public m_objReader As EposDatabase.cSimpleJSONRead
    End Class

    Public Class WebSocketErrorArgs
        Inherits EventArgs
        ''' <summary>Why the connection closed; empty for a close asked for.</summary>
        Public m_szError As String = String.Empty
    End Class

    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>The outcome of a send.</summary>
    Public Class cSocketRequest
        Public m_bError As Boolean
        Public ResponseMsg As String = String.Empty
    End Class

    ''' <summary>
    ''' The connection state a service reports as JSON.
    ''' </summary>
    Public Class SocketStatus
        Public Property IsConnected As Boolean
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Event onOpen(ByVal sender As Object, ByVal e As WebSocketErrorArgs)
    Public Event onMsg(ByVal sender As Object, ByVal e As WebStocketEventArgs)
    Public Event onClose(ByVal sender As Object, ByVal e As WebSocketErrorArgs)

    Private ReadOnly m_szName As String = String.Empty
    Private m_objSocket As System.Net.WebSockets.ClientWebSocket
    Private m_objCancel As System.Threading.CancellationTokenSource
    Private m_szAppPath As String = String.Empty
    Private m_eLogType As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.eWebSocket
    Private m_bForceReconnect As Boolean
    Private ReadOnly m_objSendLock As New Object

    ''' <summary>The ws:// or wss:// address Connect opens.</summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>An address told (by a GET, over https) when the connection is closed; empty for none.</summary>
    Public Property DisConnectionString As String = String.Empty
    ''' <summary>Seconds Connect waits for the connection.</summary>
    Public Property TimeOut As Integer = 30
    ''' <summary>Keeps the link alive with pings while idle.</summary>
    Public Property KeepAlive As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' szName names the service this connection serves.
    ''' </summary>
    Public Sub New(ByVal szName As String)
        m_szName = szName
    End Sub

    ''' <summary>
    ''' The query that names this till to a socket service: its token, company, location, terminal
    ''' and the rest, each escaped.
    ''' </summary>
    Public Shared Function CreateTokenParams(ByVal szToken As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal lEcrLocation As Long, ByVal szPosVersion As String, ByVal szDescription As String, ByVal bIsMaster As Boolean, ByVal szIPAddress As String, ByVal szTerminalID As String, ByVal szSessionID As String) As String
        Dim arrParams As New List(Of String) From {
            "token=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szToken)),
            "company=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szCompanyCode)),
            "location=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szLocation)),
            "terminal=" & iEcrNo,
            "ecrlocation=" & lEcrLocation,
            "version=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szPosVersion)),
            "description=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szDescription)),
            "master=" & If(bIsMaster, "1", "0"),
            "ip=" & Uri.EscapeDataString(EposDatabase.cUtilities.StringtoString(szIPAddress))}
        If Not String.IsNullOrEmpty(szTerminalID) Then arrParams.Add("tid=" & Uri.EscapeDataString(szTerminalID))
        If Not String.IsNullOrEmpty(szSessionID) Then arrParams.Add("sessionid=" & Uri.EscapeDataString(szSessionID))
        Return String.Join("&", arrParams)
    End Function

    ''' <summary>
    ''' The socket address of a handler beside a web service, the service's URL taken as its folder
    ''' as SetupService takes it: http(s)://host/dir with "Handler" gives ws(s)://host/dir/Handler.ashx,
    ''' with szQuery (if any) after it.
    ''' </summary>
    Public Shared Function ConnectionStringFromURL(ByVal szServiceURL As String, ByVal szHandler As String, ByVal szQuery As String) As String
        Dim objUri As Uri = Nothing
        If Not Uri.TryCreate(EposDatabase.cUtilities.StringtoString(szServiceURL), UriKind.Absolute, objUri) Then Return String.Empty
        Dim szPath As String = objUri.AbsolutePath
        If Not szPath.EndsWith("/") Then szPath &= "/"
        Dim szURL As String = If(objUri.Scheme = Uri.UriSchemeHttps, "wss", "ws") & "://" & objUri.Authority & szPath & szHandler & ".ashx"
        If Not String.IsNullOrEmpty(szQuery) Then szURL &= "?" & szQuery
        Return szURL
    End Function

    Public ReadOnly Property Connected As Boolean
        Get
            Dim objSocket As System.Net.WebSockets.ClientWebSocket = m_objSocket
            Return Not m_bForceReconnect AndAlso objSocket IsNot Nothing AndAlso objSocket.State = System.Net.WebSockets.WebSocketState.Open
        End Get
    End Property

    ''' <summary>
    ''' Opens the connection and starts reading messages (each raised as onMsg); onOpen follows a
    ''' good connect.
    ''' </summary>
    Public Function Connect(ByVal szAppPath As String, ByVal eLogType As EposDatabase.cLog.eLogType) As cResult
        Dim objResult As New cResult
        m_szAppPath = szAppPath
        m_eLogType = eLogType
        CloseSocket(False)
        m_bForceReconnect = False
        Dim objUri As Uri = Nothing
        If Not Uri.TryCreate(ConnectionString, UriKind.Absolute, objUri) Then
            objResult.m_bError = True
            objResult.m_szError = "Invalid URL"
            Return objResult
        End If
        Dim objSocket As New System.Net.WebSockets.ClientWebSocket
        If KeepAlive Then objSocket.Options.KeepAliveInterval = TimeSpan.FromSeconds(30) Else objSocket.Options.KeepAliveInterval = TimeSpan.Zero
        Dim objCancel As New System.Threading.CancellationTokenSource
        Try
            Using objTimeout As New System.Threading.CancellationTokenSource(TimeSpan.FromSeconds(Math.Max(TimeOut, 1)))
                objSocket.ConnectAsync(objUri, objTimeout.Token).Wait()
            End Using
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = If(ex.InnerException, ex).Message
            EposDatabase.cLog.Log(m_szAppPath, m_eLogType, m_szName & " WebSocket Connect Error: " & objResult.m_szError)
            objSocket.Dispose()
            Return objResult
        End Try
        m_objSocket = objSocket
        m_objCancel = objCancel
        EposDatabase.cLog.Log(m_szAppPath, m_eLogType, m_szName & " WebSocket Connected")
        Dim objThread As New System.Threading.Thread(Sub() ReadLoop(objSocket, objCancel.Token))
        objThread.IsBackground = True
        objThread.Name = m_szName & " WebSocket"
        objThread.Start()
        RaiseEvent onOpen(Me, New WebSocketErrorArgs)
        Return objResult
    End Function

    Private Sub ReadLoop(ByVal objSocket As System.Net.WebSockets.ClientWebSocket, ByVal objToken As System.Threading.CancellationToken)
        Dim szError As String = String.Empty
        Dim arrBuffer(8191) As Byte
        Dim objMessage As New IO.MemoryStream
        Try
            Do While objSocket.State = System.Net.WebSockets.WebSocketState.Open AndAlso Not objToken.IsCancellationRequested
                Dim objRead As System.Net.WebSockets.WebSocketReceiveResult = objSocket.ReceiveAsync(New ArraySegment(Of Byte)(arrBuffer), objToken).Result
                If objRead.MessageType = System.Net.WebSockets.WebSocketMessageType.Close Then
                    szError = If(objRead.CloseStatusDescription, String.Empty)
                    Exit Do
                End If
                objMessage.Write(arrBuffer, 0, objRead.Count)
                If objRead.EndOfMessage Then
                    Dim szData As String = Text.Encoding.UTF8.GetString(objMessage.ToArray())
                    objMessage.SetLength(0)
                    RaiseMessage(szData)
                End If
            Loop
        Catch ex As Exception
            If Not objToken.IsCancellationRequested Then szError = If(ex.InnerException, ex).Message
        End Try
        If Not objToken.IsCancellationRequested Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogType, m_szName & " WebSocket Closed " & szError)
            RaiseEvent onClose(Me, New WebSocketErrorArgs With {.m_szError = szError})
        End If
    End Sub

    ''' <summary>A message that isn't JSON is raised with m_bFromError set and no reader.</summary>
    Private Sub RaiseMessage(ByVal szData As String)
        Dim e As New WebStocketEventArgs With {.m_szData = szData}
        Try
            Newtonsoft.Json.Linq.JToken.Parse(szData)
            e.m_objReader = New EposDatabase.cSimpleJSONRead(szData)
        Catch ex As Exception
            e.m_bFromError = True
        End Try
        RaiseEvent onMsg(Me, e)
    End Sub

    Public Function SendMessage(ByVal szMessage As String) As cSocketRequest
        Dim objResult As New cSocketRequest
        Dim objSocket As System.Net.WebSockets.ClientWebSocket = m_objSocket
        If objSocket Is Nothing OrElse objSocket.State <> System.Net.WebSockets.WebSocketState.Open Then
            objResult.m_bError = True
            objResult.ResponseMsg = "Not Connected"
            Return objResult
        End If
        Try
            Dim arrBytes() As Byte = Text.Encoding.UTF8.GetBytes(EposDatabase.cUtilities.StringtoString(szMessage))
            SyncLock m_objSendLock
                objSocket.SendAsync(New ArraySegment(Of Byte)(arrBytes), System.Net.WebSockets.WebSocketMessageType.Text, True, System.Threading.CancellationToken.None).Wait()
            End SyncLock
            objResult.ResponseMsg = "OK"
        Catch ex As Exception
            objResult.m_bError = True
            objResult.ResponseMsg = If(ex.InnerException, ex).Message
        End Try
        Return objResult
    End Function

    ''' <summary>
    ''' Marks the connection for remaking: Connected reads False from now, so the owner's next
    ''' check connects again.
    ''' </summary>
    Public Sub SetForceReconnect(ByVal bForce As Boolean, ByVal szCaller As String)
        m_bForceReconnect = bForce
        EposDatabase.cLog.Log(m_szAppPath, m_eLogType, m_szName & " WebSocket Force Reconnect " & bForce & " From " & szCaller)
    End Sub

    ''' <summary>Closes the connection politely and tells the disconnect address, if one is set.</summary>
    Public Sub Close()
        CloseSocket(True)
        If DisConnectionString.Length > 0 AndAlso m_szAppPath.Length > 0 Then
            Dim szURL As String = If(DisConnectionString.StartsWith("://"), "https" & DisConnectionString, DisConnectionString)
            Dim objRequest As New EposWebComms.cWebRequest(m_szAppPath, String.Empty)
            objRequest.DoGETRequest(szURL, New EposWebComms.cWebRequest.cHeaderInfo, String.Empty, String.Empty)
        End If
    End Sub

    ''' <summary>Drops the connection at once, without the closing handshake.</summary>
    Public Sub Abort()
        CloseSocket(False)
    End Sub

    Private Sub CloseSocket(ByVal bPolite As Boolean)
        Dim objSocket As System.Net.WebSockets.ClientWebSocket = m_objSocket
        Dim objCancel As System.Threading.CancellationTokenSource = m_objCancel
        m_objSocket = Nothing
        m_objCancel = Nothing
        If objCancel IsNot Nothing Then objCancel.Cancel()
        If objSocket Is Nothing Then Exit Sub
        Try
            If bPolite AndAlso objSocket.State = System.Net.WebSockets.WebSocketState.Open Then
                objSocket.CloseOutputAsync(System.Net.WebSockets.WebSocketCloseStatus.NormalClosure, String.Empty, System.Threading.CancellationToken.None).Wait(2000)
            Else
                objSocket.Abort()
            End If
        Catch ex As Exception
        End Try
        objSocket.Dispose()
    End Sub

End Class
