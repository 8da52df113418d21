''' <summary>
''' GetOauthAccessToken, the background requests and GetDirections.
''' </summary>
Public Class ServiceTests

    <Fact>
    Public Sub GetOauthAccessToken_SendsThePasswordGrant_AndReadsTokenAndExpiry()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                ' The handler reads the form body and decodes the Basic Authorization header, then
                ' echoes the decoded client id and secret inside the token.
                Dim objForm = Web.HttpUtility.ParseQueryString(szBody)
                Dim szApp As String = Encoding.UTF8.GetString(Convert.FromBase64String(c.Request.Headers("Authorization").Substring("Basic ".Length)))
                ' The user name and password contain a space, &, = and +, so they only match here
                ' if the client URL-encodes the form.
                If objForm("grant_type") = "password" AndAlso objForm("username") = "al ice&co" AndAlso objForm("password") = "p=w+d" Then
                    LocalServer.Reply(c, 200, "application/json", "{""access_token"":""tok-" & szApp & """,""expires_in"":3600}")
                Else
                    LocalServer.Reply(c, 400, "application/json", "{""error"":""invalid_grant""}")
                End If
            End Sub)
            Dim objReq As New cWebRequest(RequestTests.NewAppPath(), "1.0")
            Dim dtBefore As Date = Now

            Dim objRes As cWebRequest.cGetOauthAccessTokenResult = objReq.GetOauthAccessToken(objServer.BaseUrl & "token", "al ice&co", "p=w+d", "till", "s3cret")

            Assert.False(objRes.m_bError)
            Assert.Equal("tok-till:s3cret", objRes.m_szToken)
            ' The expiry must lie 3600 seconds after a moment between the start and end of the
            ' call, so it is worked out from the expires_in value and the local clock.
            Assert.InRange(objRes.m_dtExpireDate, dtBefore.AddSeconds(3600), Now.AddSeconds(3600))

            ' A wrong password gets a 400 with a JSON error. The test expects its error value as
            ' m_szError and an empty token, not Nothing.
            objRes = objReq.GetOauthAccessToken(objServer.BaseUrl & "token", "al ice&co", "wrong", "till", "s3cret")
            Assert.True(objRes.m_bError)
            Assert.Equal("invalid_grant", objRes.m_szError)
            Assert.Equal(String.Empty, objRes.m_szToken)
        End Using
    End Sub

    <Fact>
    Public Sub ThreadRequests_RunTogether_AndLogEachRequestAndResponse()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                ' Each handler waits one second before replying, echoing the method, path with
                ' query, and body.
                Threading.Thread.Sleep(1000)
                LocalServer.Reply(c, 200, "text/plain", c.Request.HttpMethod & " " & c.Request.Url.PathAndQuery & " " & szBody)
            End Sub)
            Dim szAppPath As String = RequestTests.NewAppPath()
            Dim objReq As New cWebRequest(szAppPath, "1.0")
            objReq.AddThreadRequest(objServer.BaseUrl & "a?n=1", Nothing, String.Empty, String.Empty, "one", EposDatabase.cLog.eLogType.eWebRequest)
            ' The request keyed two carries the body posted and is expected to go as a POST. The
            ' other two have no body and go as GET.
            objReq.AddThreadRequest(objServer.BaseUrl & "b", Nothing, "text/plain", String.Empty, "two", EposDatabase.cLog.eLogType.eWebRequest, "posted", False)
            objReq.AddThreadRequest(objServer.BaseUrl & "c", Nothing, String.Empty, String.Empty, "three", EposDatabase.cLog.eLogType.eWebRequest)
            ' Before DoThreadWork runs, a known key has no result yet and gives Nothing.
            Assert.Null(objReq.GetWebRequestThreadResult("one"))

            Dim dtStart As Date = Now
            ' The returned table is expected to hold one entry per queued key, three here.
            Dim arrResults As Hashtable = objReq.DoThreadWork(20, 10, szAppPath, "1.0")

            Assert.True((Now - dtStart).TotalSeconds < 4, "the three requests run side by side")
            Assert.Equal(3, arrResults.Count)
            Assert.Equal("GET /a?n=1 ", objReq.GetWebRequestThreadResult("one").m_szData)
            Assert.Equal("POST /b posted", objReq.GetWebRequestThreadResult("two").m_szData)
            Assert.Equal("GET /c ", objReq.GetWebRequestThreadResult("three").m_szData)
            Assert.True(objReq.GetThreadResult("two").m_bComplete)
            ' A key that was never queued gives Nothing, not an error.
            Assert.Null(objReq.GetWebRequestThreadResult("four"))

            ' The log goes under LogFiles in the folder passed in, in a file named after the log
            ' type.
            Dim arrLog As String() = File.ReadAllLines(Path.Combine(szAppPath, "LogFiles", "eWebRequest.log"))
            ' Six lines is one request line and one response line for each of the three requests.
            Assert.Equal(6, arrLog.Length)
            Assert.Contains(arrLog, Function(szLine) szLine.EndsWith(" POST -> " & objServer.BaseUrl & "b DATA -> posted"))
            ' Each line starts with a timestamp to the millisecond, in year-month-day order.
            Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3} ", arrLog(0))
        End Using
    End Sub

    ''' <summary>
    ''' The instructions are HTML escaped inside the XML. After XML decoding, the first reads Head
    ''' &lt;b&gt;north&lt;/b&gt; &amp;amp; east, and the test expects the tags removed and the
    ''' entity decoded once more. The div in the second step splits it into two instruction lines.
    ''' </summary>
    Private Const DIRECTIONS_XML As String =
        "<?xml version=""1.0"" encoding=""UTF-8""?><DirectionsResponse><status>OK</status><route><summary>A64</summary><leg>" &
        "<step><travel_mode>DRIVING</travel_mode><duration><value>90</value><text>2 mins</text></duration><html_instructions>Head &lt;b&gt;north&lt;/b&gt; &amp;amp; east</html_instructions>" &
        "<distance><value>1609</value><text>1.0 mi</text></distance><maneuver/></step>" &
        "<step><travel_mode>DRIVING</travel_mode><duration><value>600</value></duration><html_instructions>Turn right&lt;div style=""x""&gt;Destination on right&lt;/div&gt;</html_instructions>" &
        "<distance><value>8047</value></distance><maneuver>turn-right</maneuver></step>" &
        "<duration><value>690</value></duration><distance><value>9656</value></distance></leg></route></DirectionsResponse>"

    <Fact>
    Public Sub GetDirections_ThroughTheProxy_ReadsStepsAndTotals()
        ' DefaultWebProxy is process-wide, so it is saved here and put back in the Finally.
        Dim objDefault As IWebProxy = WebRequest.DefaultWebProxy
        Try
            Using objProxy As New LocalProxy(DIRECTIONS_XML)
                ' GetDirections is expected to go through the default proxy, so the proxy sees a
                ' request line carrying the full outside URL, with origin and destination as its
                ' first query values.
                WebRequest.DefaultWebProxy = New WebProxy(objProxy.Url)

                Dim objRes As cWebRequest.cGetDirectionsResult = New cWebRequest(RequestTests.NewAppPath(), "1.0").GetDirections("LS1", "YO1")

                Assert.StartsWith("GET http://maps.googleapis.com/maps/api/directions/xml?origin=LS1&destination=YO1&", objProxy.RequestLine)
                Assert.Equal(cWebRequest.cGetDirectionsResult.eNumErrorCodes.eNoError, objRes.m_eErrorCode)
                Assert.Equal("OK", objRes.Status)
                Assert.Equal(2, objRes.m_arrDirections.Length)
                Assert.Equal({"Head north & east"}, objRes.m_arrDirections(0).m_szInstructions)
                Assert.Equal(1.0, objRes.m_arrDirections(0).Miles)
                ' Minutes are the seconds over 60: 90 gives 1.5, and the 690 total gives 11.5.
                Assert.Equal(1.5, objRes.m_arrDirections(0).Mins)
                Assert.Equal({"Turn right", "Destination on right"}, objRes.m_arrDirections(1).m_szInstructions)
                Assert.Equal("turn-right", objRes.m_arrDirections(1).m_szManeuver)
                ' The 9656 metres of the leg give 6.0 miles, just as the step's 1609 metres give
                ' 1.0.
                Assert.Equal(6.0, objRes.TotalMiles)
                Assert.Equal(11.5, objRes.TotalMins)
            End Using

            ' This answer stops right after the status start tag, so the XML cannot be parsed.
            Using objProxy As New LocalProxy("<DirectionsResponse><status>OK")
                WebRequest.DefaultWebProxy = New WebProxy(objProxy.Url)

                Dim objRes As cWebRequest.cGetDirectionsResult = New cWebRequest(RequestTests.NewAppPath(), "1.0").GetDirections("LS1", "YO1")

                ' An answer that does not parse gives no steps, yet no error.
                Assert.Equal(cWebRequest.cGetDirectionsResult.eNumErrorCodes.eNoError, objRes.m_eErrorCode)
                Assert.Null(objRes.m_arrDirections)
                Assert.Equal(String.Empty, objRes.Status)
            End Using
        Finally
            ' The default proxy is restored even when an assert fails, since later tests make real
            ' requests through it.
            WebRequest.DefaultWebProxy = objDefault
        End Try
    End Sub

End Class
