' The tests change process-wide settings (the default proxy, TLS handling), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' An HTTP server on 127.0.0.1 at a free port. Every request is answered by the test's handler,
''' which gets the request body already read.
''' </summary>
Public NotInheritable Class LocalServer
    Implements IDisposable

    ''' <summary>
    ''' The handler writes the status and body but must not close the response, because the pool
    ''' work item closes it once the handler returns.
    ''' </summary>
    Public Delegate Sub Handler(ByVal objContext As HttpListenerContext, ByVal szBody As String)

    Private ReadOnly m_objListener As New HttpListener
    Public ReadOnly BaseUrl As String

    Public Sub New(ByVal objHandler As Handler)
        ' HttpListener only accepts prefixes that end with a slash, and the tests build URLs by
        ' appending paths straight onto BaseUrl.
        BaseUrl = "http://127.0.0.1:" & FreePort() & "/"
        m_objListener.Prefixes.Add(BaseUrl)
        m_objListener.Start()
        ' A background thread accepts requests one after another and queues each one to the thread
        ' pool, so a slow handler does not hold up the next request. The thread-request test needs
        ' this to see its requests overlap.
        Dim objThread As New Threading.Thread(
            Sub()
                While m_objListener.IsListening
                    Dim objContext As HttpListenerContext
                    Try
                        ' GetContext throws once Dispose closes the listener, and returning here
                        ' ends the accept thread.
                        objContext = m_objListener.GetContext()
                    Catch ex As Exception
                        Return
                    End Try
                    Threading.ThreadPool.QueueUserWorkItem(
                        Sub()
                            Try
                                ' The request body is read in full as UTF-8 before the handler
                                ' runs. Any exception from the handler or the close is swallowed,
                                ' so a broken handler shows up only as a bad or missing response.
                                objHandler(objContext, New StreamReader(objContext.Request.InputStream, Encoding.UTF8).ReadToEnd())
                                objContext.Response.Close()
                            Catch ex As Exception
                            End Try
                        End Sub)
                End While
            End Sub) With {.IsBackground = True}
        objThread.Start()
    End Sub

    Public Shared Sub Reply(ByVal objContext As HttpListenerContext, ByVal iStatus As Integer, ByVal szContentType As String, ByVal szText As String)
        ' Content-Length is the UTF-8 byte count, not the character count: Café is four characters
        ' but five bytes.
        Dim arrBytes As Byte() = Encoding.UTF8.GetBytes(szText)
        objContext.Response.StatusCode = iStatus
        ' An empty content type leaves the header unset, as in the bare 301 and 500 replies in
        ' RequestTests.
        If szContentType.Length > 0 Then objContext.Response.ContentType = szContentType
        objContext.Response.ContentLength64 = arrBytes.Length
        objContext.Response.OutputStream.Write(arrBytes, 0, arrBytes.Length)
    End Sub

    Public Shared Function FreePort() As Integer
        ' Port 0 makes the system pick a free port, which is read back and then released. Nothing
        ' listens there afterwards, and the closed-port test relies on that.
        Dim objTcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        objTcp.Start()
        Dim iPort As Integer = CType(objTcp.LocalEndpoint, IPEndPoint).Port
        objTcp.Stop()
        Return iPort
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objListener.Close()
    End Sub

End Class

''' <summary>
''' An HTTP proxy on 127.0.0.1 that answers every request with one fixed body and keeps the
''' request line. A plain socket, because Mono's HttpListener on 127.0.0.1 turns away a request
''' for another host name, and GetDirections names a fixed outside host.
''' </summary>
Public NotInheritable Class LocalProxy
    Implements IDisposable

    Private ReadOnly m_objTcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
    Public RequestLine As String = String.Empty

    Public Sub New(ByVal szBody As String)
        m_objTcp.Start()
        Dim objThread As New Threading.Thread(
            Sub()
                Try
                    While True
                        Using objClient As Sockets.TcpClient = m_objTcp.AcceptTcpClient(), objStream As Sockets.NetworkStream = objClient.GetStream()
                            Dim objReader As New StreamReader(objStream, Encoding.ASCII)
                            ' RequestLine keeps only the latest request line. It is written on
                            ' this thread and read by the test after its call has returned.
                            RequestLine = objReader.ReadLine()
                            ' ReadLine gives Nothing at the end of the stream, and VB compares
                            ' Nothing as equal to an empty string, so a closed connection also
                            ' ends this header skip.
                            While objReader.ReadLine() <> String.Empty
                            End While
                            Dim arrBody As Byte() = Encoding.UTF8.GetBytes(szBody)
                            ' An exact byte count plus Connection: close lets the client read the
                            ' whole body and end the exchange; the Using then closes the socket.
                            Dim arrHead As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: application/xml; charset=UTF-8" & vbCrLf & "Content-Length: " & arrBody.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                            objStream.Write(arrHead, 0, arrHead.Length)
                            objStream.Write(arrBody, 0, arrBody.Length)
                        End Using
                    End While
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        objThread.Start()
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & CType(m_objTcp.LocalEndpoint, IPEndPoint).Port & "/"
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes AcceptTcpClient throw, and the outer Catch ends the thread.
        m_objTcp.Stop()
    End Sub

End Class
