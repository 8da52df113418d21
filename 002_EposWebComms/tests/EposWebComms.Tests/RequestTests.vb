' Runs cWebRequest against a LocalServer on a fresh port and checks the result object each call
' returns: status and error codes, error text, body, response headers and flags. Each test builds
' its own request object over a new temporary folder from NewAppPath, so no test sees another's
' files or logs. Tests that touch the process-wide ServicePointManager settings restore them in a
' Finally, because every test shares one process and they run one after another. The Codes alias
' shortens the nested error-code enum used in the asserts.
Imports Codes = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes

''' <summary>
''' The plain requests (GET, POST, PUT, PATCH, DELETE), the 301 rule and the error paths that every
''' request shares.
''' </summary>
Public Class RequestTests

    ''' <summary>
    ''' Each call makes a new GUID-named folder under the temp path. The trailing separator is there
    ''' because callers append names directly, as FileTests does with Downloads.
    ''' </summary>
    Friend Shared Function NewAppPath() As String
        Dim szPath As String = Path.Combine(Path.GetTempPath(), "EposWebComms.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(szPath)
        Return szPath & Path.DirectorySeparatorChar
    End Function

    <Fact>
    Public Sub DoGETRequest_SendsHeadersAndPosDetails_AndReadsUtf8Body()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                c.Response.Headers.Add("X-Served-By", "test")
                ' The reply echoes the method, the custom header, X-Pos-Details, the user agent
                ' and Accept, then adds a non-ASCII word. One string therefore checks both what
                ' was sent and how the reply was decoded.
                LocalServer.Reply(c, 200, "text/plain; charset=utf-8", c.Request.HttpMethod & "|" & c.Request.Headers("X-Name") & "|" & c.Request.Headers("X-Pos-Details") & "|" & c.Request.UserAgent & "|" & c.Request.Headers("Accept") & "|Café")
            End Sub)
            ' CompanyCode and Terminal are expected back joined as C1:3 in X-Pos-Details, and the
            ' version string is expected at the end of the User-Agent.
            Dim objReq As New cWebRequest(NewAppPath(), "1.0") With {.CompanyCode = "C1", .Terminal = 3}
            Dim objHeaders As New cWebRequest.cHeaderInfo
            objHeaders.AddHeader("X-Name", "Alice")

            ' The fourth argument is expected to arrive as the Accept header. The second call
            ' passes an empty one.
            Dim objRes As cWebRequest.cWebRequestResult = objReq.DoGETRequest(objServer.BaseUrl & "item", objHeaders, String.Empty, "text/plain")

            Assert.Equal(Codes.eNoError, objRes.m_eErrorCode)
            Assert.Equal(HttpStatusCode.OK, objRes.m_iStatusCode)
            Assert.Equal("GET|Alice|C1:3|PosLink 1.0|text/plain|Café", objRes.m_szData)
            ' m_szResponseContent is expected to hold only the charset taken from the reply's
            ' content type, not the whole type.
            Assert.Equal("utf-8", objRes.m_szResponseContent)
            ' The server sent X-Served-By, so finding it under a lower-case name shows that
            ' GetHeader matching ignores case.
            Assert.Equal("test", objRes.m_objResponseHeaders.GetHeader("x-served-by").HeaderValue)
            Assert.True(objRes.m_bHeadersOK)

            ' A header that HttpWebRequest keeps to itself is refused, and the request still goes.
            objHeaders.AddHeader("User-Agent", "other")
            objRes = objReq.DoGETRequest(objServer.BaseUrl & "item", objHeaders, String.Empty, String.Empty)
            Assert.False(objRes.m_bHeadersOK)
            Assert.Equal(Codes.eNoError, objRes.m_eErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub DoPostRequest_SendsUtf8BodyWithItsByteLength()
        ' 17 is the UTF-8 length of the body: {"name":"Soupé"} has 16 characters, but é takes two
        ' bytes.
        Using objServer As New LocalServer(Sub(c, szBody) LocalServer.Reply(c, 201, "text/plain; charset=utf-8", c.Request.HttpMethod & "|" & c.Request.ContentLength64 & "|" & c.Request.ContentType & "|" & szBody))
            Dim objRes As cWebRequest.cWebRequestResult = New cWebRequest(NewAppPath(), "1.0").DoPostRequest(objServer.BaseUrl & "plu", Nothing, "{""name"":""Soupé""}", "application/json", "application/json")

            Assert.Equal(Codes.eNoError, objRes.m_eErrorCode)
            Assert.Equal(HttpStatusCode.Created, objRes.m_iStatusCode)
            Assert.Equal("POST|17|application/json|{""name"":""Soupé""}", objRes.m_szData)
        End Using
    End Sub

    <Fact>
    Public Sub DoPUTPATCHDELETERequest_SendTheirVerbAndBody()
        Using objServer As New LocalServer(Sub(c, szBody) LocalServer.Reply(c, 200, "text/plain", c.Request.HttpMethod & " " & c.Request.Url.AbsolutePath & " " & szBody))
            Dim objReq As New cWebRequest(NewAppPath(), "1.0")

            Assert.Equal("PUT /plu/1 price=3.75", objReq.DoPUTRequest(objServer.BaseUrl & "plu/1", Nothing, "price=3.75", "application/x-www-form-urlencoded", String.Empty).m_szData)
            Assert.Equal("PATCH /plu/1 qty=2", objReq.DoPATCHRequest(objServer.BaseUrl & "plu/1", Nothing, "qty=2", "application/x-www-form-urlencoded", String.Empty).m_szData)
            ' DELETE carries no body, so the expected text ends in a space where the empty body
            ' follows the path.
            Assert.Equal("DELETE /plu/1 ", objReq.DoDELETERequest(objServer.BaseUrl & "plu/1", Nothing, String.Empty, String.Empty).m_szData)
        End Using
    End Sub

    <Fact>
    Public Sub MovedPermanently_WithRedirectsOff_IsRepeatedAtItsLocation()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                Select Case c.Request.Url.AbsolutePath
                    Case "/old"
                        ' GetLeftPart(Authority) gives scheme, host and port, so the Location is
                        ' an absolute URL on the same server.
                        c.Response.RedirectLocation = c.Request.Url.GetLeftPart(UriPartial.Authority) & "/new"
                        LocalServer.Reply(c, 301, String.Empty, String.Empty)
                    Case "/gone"
                        LocalServer.Reply(c, 301, String.Empty, String.Empty)
                    Case Else
                        LocalServer.Reply(c, 200, "text/plain", c.Request.HttpMethod & " at " & c.Request.Url.AbsolutePath & " " & szBody)
                End Select
            End Sub)
            ' With DisableRedirect set, the test expects the 301 to be repeated at its Location,
            ' the POST still carrying its body, and m_szURLUsed to show the new URL.
            Dim objReq As New cWebRequest(NewAppPath(), "1.0") With {.DisableRedirect = True}

            Dim objRes As cWebRequest.cWebRequestResult = objReq.DoPostRequest(objServer.BaseUrl & "old", Nothing, "a=1", "application/x-www-form-urlencoded", String.Empty)
            Assert.Equal("POST at /new a=1", objRes.m_szData)
            Assert.Equal(objServer.BaseUrl & "new", objRes.m_szURLUsed)

            objRes = objReq.DoGETRequest(objServer.BaseUrl & "gone", Nothing, String.Empty, String.Empty)
            ' A 301 with no Location header cannot be followed and is expected to come back as an
            ' error with its own text.
            Assert.Equal(Codes.eError, objRes.m_eErrorCode)
            Assert.Equal("URL Moved But No Location", objRes.m_szError)
        End Using
    End Sub

    <Fact>
    Public Sub MovedPermanently_BackToItself_StopsAtTheRequestsRedirectLimit()
        ' The server sends the request back to itself 60 times before it answers, so a client
        ' that follows without a limit ends with that answer instead of running on for ever.
        Dim iRequests As Integer = 0
        Using objServer As New LocalServer(
            Sub(c, szBody)
                ' Handlers run on pool threads, so the counter is raised with Interlocked.
                If Threading.Interlocked.Increment(iRequests) <= 60 Then
                    c.Response.RedirectLocation = c.Request.Url.ToString()
                    LocalServer.Reply(c, 301, String.Empty, String.Empty)
                Else
                    LocalServer.Reply(c, 200, "text/plain", "answered")
                End If
            End Sub)
            Dim objReq As New cWebRequest(NewAppPath(), "1.0") With {.DisableRedirect = True}

            Dim objRes As cWebRequest.cWebRequestResult = objReq.DoPostRequest(objServer.BaseUrl & "loop", Nothing, "a=1", "application/x-www-form-urlencoded", String.Empty)

            Assert.Equal(Codes.eError, objRes.m_eErrorCode)
            Assert.Equal(HttpStatusCode.MovedPermanently, objRes.m_iStatusCode)
            Assert.Equal("Too many automatic redirections were attempted.", objRes.m_szError)
            ' The count is 51: the first request plus 50 repeats. The call then stops with the 301
            ' status and the redirection-limit message, before the server's answer after 60
            ' repeats is ever requested.
            Assert.Equal(51, iRequests)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorStatus_GivesTheBodyText_OrTheExceptionMessageWithoutABody()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                If c.Request.Url.AbsolutePath = "/page" Then
                    ' The body text is expected with the outer HTML stripped, while tags inside
                    ' the body stay. The BODY tag is in capitals here, so it must be matched
                    ' whatever its case.
                    LocalServer.Reply(c, 404, "text/html", "<html>" & vbCrLf & "<BODY>No such <b>PLU</b></BODY></html>")
                ElseIf c.Request.Url.AbsolutePath = "/cut" Then
                    ' This body has no closing tags, and the text after <body> is still expected
                    ' as the error.
                    LocalServer.Reply(c, 404, "text/html", "<html><body>No such PLU")
                Else
                    ' With no body to read, the test expects the exception message, which contains
                    ' the status code in brackets.
                    LocalServer.Reply(c, 500, String.Empty, String.Empty)
                End If
            End Sub)
            Dim objReq As New cWebRequest(NewAppPath(), "1.0")

            Dim objRes As cWebRequest.cWebRequestResult = objReq.DoGETRequest(objServer.BaseUrl & "page", Nothing, String.Empty, String.Empty)
            Assert.Equal(Codes.eError, objRes.m_eErrorCode)
            Assert.Equal(HttpStatusCode.NotFound, objRes.m_iStatusCode)
            Assert.Equal("No such <b>PLU</b>", objRes.m_szError)
            Assert.Equal(String.Empty, objRes.m_szData)

            objRes = objReq.DoGETRequest(objServer.BaseUrl & "cut", Nothing, String.Empty, String.Empty)
            Assert.Equal("No such PLU", objRes.m_szError)

            objRes = objReq.DoGETRequest(objServer.BaseUrl & "empty", Nothing, String.Empty, String.Empty)
            Assert.Equal(Codes.eError, objRes.m_eErrorCode)
            Assert.Equal(HttpStatusCode.InternalServerError, objRes.m_iStatusCode)
            Assert.Contains("(500)", objRes.m_szError)
        End Using
    End Sub

    <Fact>
    Public Sub ClosedPort_GivesTheConnectionError()
        ' FreePort's port is released before the call, so the connection is refused. No response
        ' means m_iStatusCode stays 0.
        Dim objRes As cWebRequest.cWebRequestResult = New cWebRequest(NewAppPath(), "1.0").DoGETRequest("http://127.0.0.1:" & LocalServer.FreePort() & "/", Nothing, String.Empty, String.Empty)

        Assert.Equal(Codes.eError, objRes.m_eErrorCode)
        Assert.Equal(0, CInt(objRes.m_iStatusCode))
        Assert.Contains("refused", objRes.m_szError)
    End Sub

    <Fact>
    Public Sub SlowServer_PastTimeOutSeconds_SetsTheTimeoutFlag()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                Threading.Thread.Sleep(4000)
                LocalServer.Reply(c, 200, "text/plain", "late")
            End Sub)
            Dim objReq As New cWebRequest(NewAppPath(), "1.0") With {.MinTimeout = 1, .TimeOutSeconds = 1}

            Dim objRes As cWebRequest.cWebRequestResult = objReq.DoGETRequest(objServer.BaseUrl, Nothing, String.Empty, String.Empty)

            Assert.Equal(Codes.eError, objRes.m_eErrorCode)
            Assert.True(objRes.m_bTimeOut)
            ' The 3.5 second bound sits under the 4 second server delay, so passing means the
            ' client gave up on its timeout instead of waiting for the late reply.
            Assert.True(objRes.m_dSeconds < 3.5)
        End Using
    End Sub

    <Fact>
    Public Sub SecureChannelErrorTexts_SetTheTLSAndSSLFlags()
        ' ServicePointManager settings are process-wide, so the protocols and the certificate
        ' callback are put back to the state later tests expect.
        Dim lProtocols As SecurityProtocolType = ServicePointManager.SecurityProtocol
        Try
            Using objServer As New LocalServer(
                Sub(c, szBody)
                    ' A gateway passes on the error text of its own failed call.
                    If c.Request.Url.AbsolutePath = "/tls" Then
                        ' The flags come from the error text alone, with no real TLS failure. This
                        ' wording is expected to set only the TLS flag and the next only the SSL
                        ' flag, and TLSorSSLError is true for either.
                        LocalServer.Reply(c, 502, "text/plain", "The underlying connection was closed: An unexpected error occurred on a send.")
                    Else
                        LocalServer.Reply(c, 502, "text/plain", "Could not establish trust relationship for the SSL/TLS secure channel.")
                    End If
                End Sub)
                Dim objReq As New cWebRequest(NewAppPath(), "1.0")

                Dim objRes As cWebRequest.cWebRequestResult = objReq.DoGETRequest(objServer.BaseUrl & "tls", Nothing, String.Empty, String.Empty)
                Assert.True(objRes.m_bTLSError)
                Assert.False(objRes.m_bSSLError)
                Assert.True(objRes.TLSorSSLError)

                objRes = objReq.DoGETRequest(objServer.BaseUrl & "ssl", Nothing, String.Empty, String.Empty)
                Assert.True(objRes.m_bSSLError)
                Assert.False(objRes.m_bTLSError)
                Assert.True(objRes.TLSorSSLError)
            End Using
        Finally
            ServicePointManager.SecurityProtocol = lProtocols
            ServicePointManager.ServerCertificateValidationCallback = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub DontHandleTLS_AfterHandleTLS_GivesBackTheProtocolsItFound()
        Dim lProtocols As SecurityProtocolType = ServicePointManager.SecurityProtocol
        Try
            ' Calling DontHandleTLS first clears anything an earlier test left behind, so
            ' HandleTLS then starts from the SystemDefault set on the next line.
            cHttpsCerts.DontHandleTLS()
            ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault
            cHttpsCerts.HandleTLS()
            ' From SystemDefault, HandleTLS is expected to set exactly Tls12 Or Tls11.
            Assert.Equal(SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11, ServicePointManager.SecurityProtocol)
            cHttpsCerts.DontHandleTLS()
            ' DontHandleTLS is expected to give back the value in place when HandleTLS ran,
            ' SystemDefault here, and not some fixed value.
            Assert.Equal(SecurityProtocolType.SystemDefault, ServicePointManager.SecurityProtocol)
        Finally
            ServicePointManager.SecurityProtocol = lProtocols
        End Try
    End Sub

End Class
