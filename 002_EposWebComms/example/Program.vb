''' <summary>
''' Example: runs each request that EposWebComms offers against a small HTTP server that this program
''' starts on 127.0.0.1, and prints what each result holds. GetDirections names a fixed outside host:
''' run with http_proxy=http://127.0.0.1:PORT/ and this program answers as that proxy, on that port,
''' with directions XML.
''' </summary>
Module Program

    ''' <summary>
    ''' Files the server offers under /files/, mapped from name to content. The listing's sizes are
    ''' the UTF-8 byte counts of these strings: menu.txt is 9 + 2 + 10 + 2 = 23 bytes and prices.csv
    ''' is 11 + 8 + 8 + 9 = 36.
    ''' </summary>
    Private ReadOnly m_objFiles As New Dictionary(Of String, String) From {
        {"menu.txt", "Soup 3.50" & vbCrLf & "Bread 1.20" & vbCrLf},
        {"prices.csv", "PLU,Price" & vbCrLf & "1,3.50" & vbCrLf & "2,1.20" & vbCrLf & "3,12.00" & vbCrLf}}
    ''' <summary>
    ''' One fixed timestamp is shown for every entry in the listing, so GetFiles should report the
    ''' same time for both files.
    ''' </summary>
    Private ReadOnly m_dtFiles As New Date(2024, 3, 13, 15, 4, 0)

    Sub Main()
        ' FreePort asks the system for an unused loopback port. The prefix ends in a slash, which
        ' HttpListener requires.
        Dim iPort As Integer = FreePort()
        Dim szBase As String = "http://127.0.0.1:" & iPort & "/"
        Dim objListener As New HttpListener
        objListener.Prefixes.Add(szBase)
        objListener.Start()
        ' The server runs on a background thread, so it does not keep the process alive once Main
        ' returns.
        Dim objServer As New Threading.Thread(Sub() Serve(objListener)) With {.IsBackground = True}
        objServer.Start()
        Console.WriteLine("Server on " & szBase)

        Dim szAppPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "EposWebCommsExample") & IO.Path.DirectorySeparatorChar
        If IO.Directory.Exists(szAppPath) Then IO.Directory.Delete(szAppPath, True)
        ' A fresh folder is made for each run. The library writes its logs below it, and the
        ' thread log is counted near the end.
        IO.Directory.CreateDirectory(szAppPath)

        Dim objReq As New cWebRequest(szAppPath, "1.0")
        objReq.CompanyCode = "C1"
        objReq.Location = "Bar"
        objReq.Terminal = 3

        Dim objHeaders As New cWebRequest.cHeaderInfo
        objHeaders.AddHeader("X-Name", "Alice")
        ' The echo page sends back the method, the path and query, the X-Name and X-Pos-Details
        ' headers, the content type and the body with its byte length. Each printout therefore
        ' shows what the library sent.
        Show("DoGETRequest (with header X-Name)", objReq.DoGETRequest(szBase & "echo?table=12", objHeaders, String.Empty, "text/plain"))
        Show("DoPostRequest", objReq.DoPostRequest(szBase & "echo", Nothing, "{""plu"":1,""qty"":2}", "application/json", "application/json"))
        Show("DoPUTRequest", objReq.DoPUTRequest(szBase & "echo/plu/1", Nothing, "price=3.75", "application/x-www-form-urlencoded", String.Empty))
        ' The body holds a non-ASCII letter, so the byte count echoed back shows how the library
        ' encoded it.
        Show("DoPATCHRequest", objReq.DoPATCHRequest(szBase & "echo/plu/1", Nothing, "{""name"":""Soupé""}", "application/json", String.Empty))
        Show("DoDELETERequest", objReq.DoDELETERequest(szBase & "echo/plu/1", Nothing, String.Empty, String.Empty))

        Console.WriteLine("== SendSOAPAction (form a=2&b=3; 002 itself writes the XML it loaded):")
        ' The server parses the form body and answers with XML, here 2 + 3 = 5 in <sum>, which
        ' GetXMLValue then reads from the returned document.
        Dim objSoapForm As cWebRequest.cWebRequestResult = objReq.SendSOAPAction(szBase & "soap-form", "a=2&b=3")
        Console.WriteLine("   error code " & objSoapForm.m_eErrorCode.ToString() & ", <sum> = " & objReq.GetXMLValue(objSoapForm.m_objXML, "sum"))

        Dim objSoap As New cWebRequest.cSoapRequest(szAppPath, 10, szBase & "soap", "urn:Greet", EposDatabase.cLog.eLogType.eSoapProcessing, "1.0")
        ' The envelope is added line by line. The server upper-cases the text of m:Name and
        ' appends the SOAPAction header it received, so the result shows that both arrived.
        objSoap.AddSoapXMLLine("<?xml version=""1.0"" encoding=""utf-8""?>")
        objSoap.AddSoapXMLLine("<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:m=""urn:example"">")
        objSoap.AddSoapXMLLine("<soap:Body><m:Greet><m:Name>Alice</m:Name></m:Greet></soap:Body></soap:Envelope>")
        Dim objSoapRes As cWebRequest.cSoapRequest.cSoapResult = objSoap.DoSoapRequest()
        Console.WriteLine("== cSoapRequest.DoSoapRequest: error " & objSoapRes.m_bError & ", <m:GreetResult> = " & objReq.GetXMLValue(objSoapRes.m_XMLDoc, "m:GreetResult"))

        Dim szDownloads As String = IO.Path.Combine(szAppPath, "Downloads")
        IO.Directory.CreateDirectory(szDownloads)
        ' The saved copy is read back from Downloads, so the printed size and lines show what
        ' GetFile wrote to disk.
        Dim objFile As cWebRequest.cWebRequestResult = objReq.GetFile(szBase & "files", "prices.csv", szDownloads, Nothing, String.Empty)
        Dim szSaved As String = IO.Path.Combine(szDownloads, "prices.csv")
        Console.WriteLine("== GetFile prices.csv into " & szDownloads & ": error code " & objFile.m_eErrorCode.ToString() & ", saved " & New IO.FileInfo(szSaved).Length & " bytes, lines: " & String.Join(" | ", IO.File.ReadAllLines(szSaved)))

        ' Only the exact path /files/ returns the listing, so the URL keeps its trailing slash.
        Dim objFiles As cWebRequest.cGetFilesResult = objReq.GetFiles(szBase & "files/")
        Console.WriteLine("== GetFiles: error " & objFiles.m_bError & ", " & objFiles.m_arrFiles.Length & " files")
        For Each objInfo As cWebRequest.cFileInfo In objFiles.m_arrFiles
            Console.WriteLine("   " & objInfo.m_szFileName & "  " & objInfo.m_lSize & " bytes  " & objInfo.m_dtDateTime.ToString("yyyy-MM-dd HH:mm"))
        Next

        ' The server draws a w by h PNG with a red top-left pixel, so this should print 40x20.
        ' GetPixel returns an unnamed colour, whose Name is its ARGB hex.
        Dim objImage As cWebRequest.cGetImageResult = objReq.GetImage(szBase & "image.png?w=40&h=20")
        Console.WriteLine("== GetImage: error " & objImage.m_bError & ", image " & objImage.m_objImage.Width & "x" & objImage.m_objImage.Height & ", top-left pixel " & CType(objImage.m_objImage, Drawing.Bitmap).GetPixel(0, 0).Name)

        ' The server grants a token only to the password grant with the expected password. The
        ' token is "tok-" plus the user name plus the client id, with expires_in 3600, so about 60
        ' minutes are printed.
        Dim objToken As cWebRequest.cGetOauthAccessTokenResult = objReq.GetOauthAccessToken(szBase & "token", "alice", "secret", "till-app", "app-secret")
        Console.WriteLine("== GetOauthAccessToken: error " & objToken.m_bError & ", token " & objToken.m_szToken & ", expires in " & Math.Round((objToken.m_dtExpireDate - Now).TotalMinutes) & " min")

        ' Each queued request is stored under its key, and GetWebRequestThreadResult finds the
        ' result by that key after DoThreadWork.
        objReq.AddThreadRequest(szBase & "echo?n=1", Nothing, String.Empty, String.Empty, "first", EposDatabase.cLog.eLogType.eWebRequest)
        objReq.AddThreadRequest(szBase & "echo?n=2", objHeaders, String.Empty, String.Empty, "second", EposDatabase.cLog.eLogType.eWebRequest)
        objReq.AddThreadRequest(szBase & "echo", Nothing, "text/plain", String.Empty, "third", EposDatabase.cLog.eLogType.eWebRequest, "posted from a thread", False)
        Dim arrThreads As Hashtable = objReq.DoThreadWork(15, 10, szAppPath, "1.0")
        Console.WriteLine("== DoThreadWork: " & arrThreads.Count & " requests")
        For Each szKey As String In New String() {"first", "second", "third"}
            Dim objRes As cWebRequest.cWebRequestResult = objReq.GetWebRequestThreadResult(szKey)
            Console.WriteLine("   " & szKey & ": status " & CInt(objRes.m_iStatusCode) & ", data: " & objRes.m_szData)
        Next
        ' The file read here is eWebRequest.log under LogFiles, which matches the log type passed
        ' with each queued request.
        Console.WriteLine("   log " & szAppPath & "LogFiles: eWebRequest.log has " & IO.File.ReadAllLines(IO.Path.Combine(szAppPath, "LogFiles", "eWebRequest.log")).Length & " lines")

        ' No branch serves /missing, so the server answers 404 with an HTML page.
        Show("DoGETRequest of a missing page (fails)", objReq.DoGETRequest(szBase & "missing", Nothing, String.Empty, String.Empty))
        ' Nothing listens on the port FreePort returns once it has stopped, so this request cannot
        ' connect.
        Dim objClosed As cWebRequest.cWebRequestResult = objReq.DoGETRequest("http://127.0.0.1:" & FreePort() & "/", Nothing, String.Empty, String.Empty)
        Show("DoGETRequest of a closed port (fails)", objClosed)

        Dim iProxyPort As Integer = StartDirectionsProxy()
        Console.WriteLine("== GetDirections Leeds to York" & If(iProxyPort > 0, " (answered by this program as http_proxy on port " & iProxyPort & ")", " (no 127.0.0.1 http_proxy set)") & ":")
        Dim objDirections As cWebRequest.cGetDirectionsResult = objReq.GetDirections("Leeds", "York")
        Console.WriteLine("   error code " & objDirections.m_eErrorCode.ToString() & ", status " & objDirections.Status & If(objDirections.ErrorMessage.Length > 0, ", error: " & objDirections.ErrorMessage, String.Empty))
        ' m_arrDirections can be Nothing, so it is checked before the steps are listed.
        If objDirections.m_arrDirections IsNot Nothing Then
            For Each objStep As cWebRequest.cGetDirectionsResult.cDirectionResult In objDirections.m_arrDirections
                Console.WriteLine("   " & String.Join(" / ", objStep.m_szInstructions) & "  (" & objStep.Miles & " miles, " & objStep.Mins & " mins, " & objStep.m_szTravelMode & ")")
            Next
        End If
        Console.WriteLine("   total " & objDirections.TotalMiles & " miles, " & objDirections.TotalMins & " mins")
    End Sub

    Private Sub Show(ByVal szWhat As String, ByVal objRes As cWebRequest.cWebRequestResult)
        Console.WriteLine("== " & szWhat & ": " & objRes.m_szMethodUsed & " " & objRes.m_szURLUsed)
        Console.WriteLine("   error code " & objRes.m_eErrorCode.ToString() & ", status " & CInt(objRes.m_iStatusCode) & ", charset " & objRes.m_szResponseContent & ", " & objRes.m_dSeconds & " s")
        If objRes.m_szData.Length > 0 Then Console.WriteLine("   data: " & objRes.m_szData)
        If objRes.m_szError.Length > 0 Then Console.WriteLine("   error: " & objRes.m_szError & " (connect error " & objRes.m_bConnectError & ", timeout " & objRes.m_bTimeOut & ")")
    End Sub

    Private Function FreePort() As Integer
        Dim objTcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        objTcp.Start()
        ' Port 0 lets the system choose. The listener is stopped at once so the port is free for
        ' the caller to bind.
        Dim iPort As Integer = CType(objTcp.LocalEndpoint, IPEndPoint).Port
        objTcp.Stop()
        Return iPort
    End Function

    Private Sub Serve(ByVal objListener As HttpListener)
        While objListener.IsListening
            ' GetContext blocks until a request arrives. Each request is answered on a pool
            ' thread, so a slow answer does not hold up the next one.
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(objContext))
        End While
    End Sub

    ''' <summary>
    ''' The server's answers are worked out from each request, so every printed result shows the
    ''' round trip.
    ''' </summary>
    Private Sub Answer(ByVal objContext As HttpListenerContext)
        Dim objIn As HttpListenerRequest = objContext.Request
        ' The body is read as UTF-8 whatever charset the request names.
        Dim szBody As String = New IO.StreamReader(objIn.InputStream, Encoding.UTF8).ReadToEnd()
        Dim szPath As String = objIn.Url.AbsolutePath
        ' This is the last path segment; for example, /files/prices.csv gives prices.csv, which
        ' the file lookup below uses.
        Dim szName As String = szPath.Substring(szPath.LastIndexOf("/"c) + 1)
        Dim iStatus As Integer = 200
        Dim szType As String = "text/plain; charset=utf-8"
        Dim szOut As String = String.Empty
        Dim arrOut As Byte() = Nothing

        ' StartsWith lets both /echo and /echo/plu/1 reach this branch.
        If szPath.StartsWith("/echo") Then
            szOut = objIn.HttpMethod & " " & objIn.Url.PathAndQuery & " X-Name=" & objIn.Headers("X-Name") & " X-Pos-Details=" & objIn.Headers("X-Pos-Details") &
                " Content-Type=" & objIn.ContentType & " body " & objIn.ContentLength64 & " bytes: " & szBody
        ElseIf szPath = "/soap-form" Then
            Dim objForm = Web.HttpUtility.ParseQueryString(szBody)
            szType = "text/xml"
            szOut = "<?xml version=""1.0""?><SumResponse><sum>" & (CInt(objForm("a")) + CInt(objForm("b"))) & "</sum></SumResponse>"
        ElseIf szPath = "/soap" Then
            Dim objDoc As New Xml.XmlDocument
            objDoc.LoadXml(szBody)
            szType = "text/xml; charset=utf-8"
            szOut = "<?xml version=""1.0""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:m=""urn:example""><soap:Body><m:GreetResponse><m:GreetResult>Hello " &
                objDoc.GetElementsByTagName("m:Name")(0).InnerText.ToUpper() & " (SOAPAction " & objIn.Headers("SOAPAction") & ")</m:GreetResult></m:GreetResponse></soap:Body></soap:Envelope>"
        ElseIf szPath = "/files/" Then
            ' A directory listing in the web server's usual form: date, time, size, link, <br>.
            szType = "text/html"
            szOut = "<html><body><pre><A HREF=""/"">[To Parent Directory]</A><br><br>"
            For Each objEntry As KeyValuePair(Of String, String) In m_objFiles
                ' InvariantCulture keeps the AM/PM marker and digits the same on any machine. The
                ' leading space and padding give the listing its column layout.
                szOut &= m_dtFiles.ToString(" M/d/yyyy  h:mm tt", Globalization.CultureInfo.InvariantCulture) & "        " & Encoding.UTF8.GetByteCount(objEntry.Value) & " <A HREF=""/files/" & objEntry.Key & """>" & objEntry.Key & "</A><br>"
            Next
            szOut &= "</pre></body></html>"
        ElseIf szPath.StartsWith("/files/") AndAlso m_objFiles.ContainsKey(szName) Then
            szOut = m_objFiles(szName)
        ElseIf szPath = "/image.png" Then
            ' Width and height come from the query values w and h.
            Using objBitmap As New Drawing.Bitmap(CInt(objIn.QueryString("w")), CInt(objIn.QueryString("h")))
                objBitmap.SetPixel(0, 0, Drawing.Color.Red)
                Using objPng As New IO.MemoryStream
                    objBitmap.Save(objPng, Drawing.Imaging.ImageFormat.Png)
                    arrOut = objPng.ToArray()
                End Using
            End Using
            szType = "image/png"
        ElseIf szPath = "/token" Then
            Dim objForm = Web.HttpUtility.ParseQueryString(szBody)
            ' Substring(6) drops the six characters of the Basic scheme word and its space. The
            ' decoded id:password pair is split at the colon, and only the client id is kept.
            Dim szApp As String = Encoding.UTF8.GetString(Convert.FromBase64String(objIn.Headers("Authorization").Substring(6)))
            szType = "application/json"
            If objForm("grant_type") = "password" AndAlso objForm("password") = "secret" Then
                szOut = "{""access_token"":""tok-" & objForm("username") & "-" & szApp.Split(":"c)(0) & """,""token_type"":""bearer"",""expires_in"":3600}"
            Else
                ' Any other grant or password is refused with status 400 and invalid_grant.
                iStatus = 400
                szOut = "{""error"":""invalid_grant""}"
            End If
        Else
            iStatus = 404
            szType = "text/html"
            szOut = "<html><body>No page at " & szPath & "</body></html>"
        End If

        ' Only the image branch fills arrOut; every text answer is encoded here as UTF-8.
        If arrOut Is Nothing Then arrOut = Encoding.UTF8.GetBytes(szOut)
        objContext.Response.StatusCode = iStatus
        objContext.Response.ContentType = szType
        objContext.Response.Headers.Add("X-Served-By", "example")
        ' ContentLength64 has to be set before the body is written, because the headers go out
        ' with the first bytes.
        objContext.Response.ContentLength64 = arrOut.Length
        objContext.Response.OutputStream.Write(arrOut, 0, arrOut.Length)
        objContext.Response.Close()
    End Sub

    ''' <summary>
    ''' Mono's HttpListener on 127.0.0.1 turns away a request whose host is another name, so the
    ''' proxy that GetDirections goes through is a plain socket on 127.0.0.1 at http_proxy's port.
    ''' It answers every request with directions XML for the origin and destination asked for.
    ''' Returns 0 when http_proxy does not name 127.0.0.1.
    ''' </summary>
    Private Function StartDirectionsProxy() As Integer
        Dim szProxy As String = Environment.GetEnvironmentVariable("http_proxy")
        If String.IsNullOrEmpty(szProxy) OrElse New Uri(szProxy).Host <> "127.0.0.1" Then Return 0
        Dim objTcp As New Sockets.TcpListener(IPAddress.Loopback, New Uri(szProxy).Port)
        objTcp.Start()
        Dim objThread As New Threading.Thread(
            Sub()
                While True
                    ' Each connection carries one request, and the answer says Connection: close,
                    ' so the client and stream are disposed after one reply.
                    Using objClient As Sockets.TcpClient = objTcp.AcceptTcpClient(), objStream As Sockets.NetworkStream = objClient.GetStream()
                        Dim objReader As New IO.StreamReader(objStream, Encoding.ASCII)
                        ' A request sent to a proxy names the full URL in its request line, so the
                        ' second word is parsed as a Uri.
                        Dim objAsked As New Uri(objReader.ReadLine().Split(" "c)(1))
                        ' Header lines are read and discarded up to the blank line that ends them.
                        While objReader.ReadLine() <> String.Empty
                        End While
                        Dim objQuery = Web.HttpUtility.ParseQueryString(objAsked.Query)
                        Dim arrBody As Byte() = Encoding.UTF8.GetBytes(DirectionsXml(objQuery("origin"), objQuery("destination")))
                        ' Content-Length is the byte count of the UTF-8 body, not its character
                        ' count.
                        Dim arrHead As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: application/xml; charset=UTF-8" & vbCrLf & "Content-Length: " & arrBody.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                        objStream.Write(arrHead, 0, arrHead.Length)
                        objStream.Write(arrBody, 0, arrBody.Length)
                    End Using
                End While
            End Sub) With {.IsBackground = True}
        objThread.Start()
        Return New Uri(szProxy).Port
    End Function

    ''' <summary>
    ''' Two steps, each with its meters and seconds, and the leg's totals as their sums.
    ''' </summary>
    Private Function DirectionsXml(ByVal szOrigin As String, ByVal szDestination As String) As String
        ' Each row holds the instruction as escaped HTML, then meters, then seconds, then the
        ' maneuver; the first step has no maneuver.
        Dim arrSteps As String(,) = {{"Head &lt;b&gt;north&lt;/b&gt; from &lt;b&gt;" & szOrigin & "&lt;/b&gt;", "4828", "420", ""},
                                    {"Turn &lt;b&gt;right&lt;/b&gt; onto A64&lt;div style=""font-size:0.9em""&gt;" & szDestination & " will be on the left&lt;/div&gt;", "33796", "1680", "turn-right"}}
        Dim szSteps As String = String.Empty
        Dim lMeters As Long = 0
        Dim lSeconds As Long = 0
        For i As Integer = 0 To arrSteps.GetUpperBound(0)
            ' The duration text is whole minutes, 420 \ 60 = 7 and 1680 \ 60 = 28, while the
            ' distance text is a fixed km label.
            szSteps &= "<step><travel_mode>DRIVING</travel_mode><duration><value>" & arrSteps(i, 2) & "</value><text>" & CLng(arrSteps(i, 2)) \ 60 & " mins</text></duration>" &
                "<html_instructions>" & arrSteps(i, 0) & "</html_instructions><distance><value>" & arrSteps(i, 1) & "</value><text>km</text></distance><maneuver>" & arrSteps(i, 3) & "</maneuver></step>"
            lMeters += CLng(arrSteps(i, 1))
            lSeconds += CLng(arrSteps(i, 2))
        Next
        ' The leg totals are the sums of the steps: 4828 + 33796 = 38624 meters and 420 + 1680 =
        ' 2100 seconds, which is 35 minutes.
        Return "<?xml version=""1.0"" encoding=""UTF-8""?><DirectionsResponse><status>OK</status><route><summary>A64</summary><leg>" & szSteps &
            "<duration><value>" & lSeconds & "</value></duration><distance><value>" & lMeters & "</value></distance></leg></route></DirectionsResponse>"
    End Function

End Module
