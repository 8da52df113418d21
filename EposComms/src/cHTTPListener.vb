''' <summary>
''' A small HTTP server for kiosk and ordering interfaces. StartServer listens on a port; each
''' request is handed to OnData, whose handler fills in the reply (StatusCode, ContentType and
''' DataBits) on the same event arguments. With an SSL name the server listens for https, and the
''' user name and password of a Basic Authorization header are passed on for the handler to check.
''' </summary>
Public Class cHTTPListener

    Public Event OnData(ByVal sender As Object, ByRef e As HttpListenerEventArgs)

    Private m_objListener As HttpListener = Nothing
    Private m_objListenThread As Thread = Nothing

    Public Class HttpListenerEventArgs
        Inherits EventArgs

        ''' <summary>The path and query of the request, e.g. "/clerk?id=4".</summary>
        Public URL As String = String.Empty
        Public Method As String = String.Empty
        Public DataString As String = String.Empty
        Public IP As String = String.Empty
        Public UserName As String = String.Empty
        Public Password As String = String.Empty

        ''' <summary>The reply: 200 with an empty body unless the handler says otherwise.</summary>
        Public StatusCode As Integer = 200
        Public ContentType As String = String.Empty
        Public DataBits As String = String.Empty
    End Class

    Public Class cStartResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Function StartServer(ByVal iPort As Integer, ByVal szSslFriendlyName As String) As cStartResult
        Dim objResult As New cStartResult

        StopServer()

        Try
            Dim szScheme As String = If(String.IsNullOrEmpty(szSslFriendlyName), "http", "https")

            m_objListener = New HttpListener()
            m_objListener.Prefixes.Add(szScheme & "://+:" & iPort.ToString() & "/")
            m_objListener.Start()

            m_objListenThread = New Thread(AddressOf ListenLoop)
            m_objListenThread.IsBackground = True
            m_objListenThread.Name = "cHTTPListener " & iPort.ToString()
            m_objListenThread.Start()
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
            StopServer()
        End Try

        Return objResult
    End Function

    Public Sub StopServer()
        Dim objListener As HttpListener = m_objListener
        m_objListener = Nothing

        If objListener IsNot Nothing Then
            Try
                objListener.Close()
            Catch ex As Exception
            End Try
        End If

        If m_objListenThread IsNot Nothing Then
            m_objListenThread.Join(1000)
            m_objListenThread = Nothing
        End If
    End Sub

    Private Sub ListenLoop()
        Do
            Dim objListener As HttpListener = m_objListener
            If objListener Is Nothing OrElse Not objListener.IsListening Then Exit Do

            Dim objContext As HttpListenerContext
            Try
                objContext = objListener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try

            Try
                HandleRequest(objContext)
            Catch ex As Exception
                Try
                    objContext.Response.Abort()
                Catch ex2 As Exception
                End Try
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' One request: read it into the event arguments, let the handler answer, write the answer.
    ''' </summary>
    Private Sub HandleRequest(ByVal objContext As HttpListenerContext)
        Dim objRequest As HttpListenerRequest = objContext.Request
        Dim e As New HttpListenerEventArgs

        e.URL = objRequest.RawUrl
        e.Method = objRequest.HttpMethod
        If objRequest.RemoteEndPoint IsNot Nothing Then
            e.IP = objRequest.RemoteEndPoint.Address.ToString()
        End If

        If objRequest.HasEntityBody Then
            Using objReader As New IO.StreamReader(objRequest.InputStream, If(objRequest.ContentEncoding, Text.Encoding.UTF8))
                e.DataString = objReader.ReadToEnd()
            End Using
        End If

        ReadBasicCredentials(objRequest.Headers("Authorization"), e)

        RaiseEvent OnData(Me, e)

        Dim arrReply() As Byte = Text.Encoding.UTF8.GetBytes(If(e.DataBits, String.Empty))
        Dim objResponse As HttpListenerResponse = objContext.Response
        objResponse.StatusCode = e.StatusCode
        If Not String.IsNullOrEmpty(e.ContentType) Then
            objResponse.ContentType = e.ContentType
        End If
        objResponse.ContentLength64 = arrReply.Length
        objResponse.OutputStream.Write(arrReply, 0, arrReply.Length)
        objResponse.OutputStream.Close()
    End Sub

    ''' <summary>
    ''' "Basic base64(user:password)" gives the user name and password; any other header leaves
    ''' both empty.
    ''' </summary>
    Private Shared Sub ReadBasicCredentials(ByVal szHeader As String, ByVal e As HttpListenerEventArgs)
        If String.IsNullOrEmpty(szHeader) Then Exit Sub
        If Not szHeader.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then Exit Sub

        Try
            Dim szPair As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(szHeader.Substring(6).Trim()))
            Dim iColon As Integer = szPair.IndexOf(":"c)
            If iColon >= 0 Then
                e.UserName = szPair.Substring(0, iColon)
                e.Password = szPair.Substring(iColon + 1)
            Else
                e.UserName = szPair
            End If
        Catch ex As FormatException
        End Try
    End Sub

End Class
