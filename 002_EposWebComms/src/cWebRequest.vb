' Builds and runs HTTP requests for the application and holds the result types they return.
' InitWebRequest creates an HttpWebRequest in m_objWebRequest and applies method, content type,
' accept and headers, plus SetTimeOut's timeouts, user agent and X-Pos-Details header. The request
' methods in the other partial files then send, read and close that request. Because there is a
' single m_objWebRequest, one instance works on one request at a time, and AbortRequests cancels
' that one. Background work goes through cMultiWebRequest entries keyed by caller-chosen strings,
' each running its own cWebRequest on its own thread. DoThreadWork starts them and polls until all
' finish or time runs out.
Imports System.Net
Imports System.Xml
Imports System.Text
Imports System.IO
Imports EposDatabase
Imports System.Drawing
Imports System.Threading

Public Class cWebRequest

    ''' <summary>
    ''' Background requests keyed by the caller's key; created on first use or by
    ''' ClearThradRequests.
    ''' </summary>
    Private m_arrThreadRequests As Hashtable = Nothing
    Private m_iTimeoutSeconds As Integer
    ''' <summary>
    ''' Floor for TimeOutSeconds, in seconds.
    ''' </summary>
    Private m_iMinTimeOut As Integer = 10
    Private m_szUserAgent As String
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_iTerminal As Integer
    ''' <summary>
    ''' Replaced by each InitWebRequest and set to Nothing when building fails. This is the request
    ''' AbortRequests cancels.
    ''' </summary>
    Private m_objWebRequest As HttpWebRequest = Nothing
    Private m_bDisableRedirect As Boolean = False
    Private m_szAppPath As String = String.Empty
    Private m_szVersionString As String = String.Empty

    Public Sub New(ByVal szAppPath As String, ByVal szVersionString As String)
        m_szAppPath = szAppPath
        m_szVersionString = szVersionString
    End Sub

    Public Property DisableRedirect() As Boolean
        Get
            Return m_bDisableRedirect
        End Get
        Set(ByVal value As Boolean)
            m_bDisableRedirect = value
        End Set
    End Property

    ''' <summary>
    ''' Optional bar driven by HandleResponseStream; Nothing turns progress reporting off.
    ''' </summary>
    Public Property ProgressBar As System.Windows.Forms.ProgressBar

    ''' <summary>
    ''' Asks a directions service for an XML route from szStart to szEnd, both inserted into the
    ''' query text exactly as passed. The reply bytes are loaded as XML. When they do not parse, the
    ''' result comes back with no steps, no status and no error code. Only a failed request sets
    ''' eError and ErrorMessage.
    ''' </summary>
    Public Function GetDirections(ByVal szStart As String, ByVal szEnd As String) As cGetDirectionsResult

        Dim objRet As New cGetDirectionsResult

        Dim szGetURL As String = "http://maps.googleapis.com/maps/api/directions/xml?origin=" + szStart + "&destination=" + szEnd + "&sensor=false&units=imperial"

        Dim objResp As cWebRequestResult = Me.DoGETRequest(szGetURL, Nothing, String.Empty, String.Empty)

        If objResp.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

            Dim objXMLDoc As XmlDocument = New XmlDocument
            objXMLDoc.XmlResolver = Nothing
            Dim bLoadXML As Boolean = False
            Dim objXMLStream As System.IO.MemoryStream = New System.IO.MemoryStream(objResp.m_arrBytes)
            Try
                objXMLDoc.Load(objXMLStream)
                bLoadXML = True
            Catch ex As Exception
                bLoadXML = False
            End Try
            cUtilities.CloseMemoryStream(objXMLStream)

            If bLoadXML Then

                ' Walks four levels: the document's nodes, their children, and two levels below
                ' those. A child named status gives Status. At the deepest level, step elements
                ' become directions, while duration and distance elements set the totals, with the
                ' last one found winning.
                For Each objCNode As Xml.XmlNode In objXMLDoc.ChildNodes

                    For Each objRoot As Xml.XmlNode In objCNode.ChildNodes

                        Select Case objRoot.Name.ToLower
                            Case "status"
                                ' For <status>OK</status> there is no child element named value,
                                ' so GetNodeVal falls back to the first child text and returns
                                ' "OK".
                                objRet.Status = Me.GetNodeVal(objRoot, "value")
                        End Select

                        For Each objNode As Xml.XmlNode In objRoot.ChildNodes

                            For Each objStep As Xml.XmlNode In objNode.ChildNodes

                                Select Case objStep.Name.ToLower

                                    Case "step"

                                        Dim objDirections As New cGetDirectionsResult.cDirectionResult
                                        objDirections.m_szTravelMode = Me.GetNodeVal(objStep, "travel_mode")
                                        ' GetNodeVal returns the text of the first child's first
                                        ' child. So a duration such as
                                        ' <duration><value>45</value>...</duration> yields "45",
                                        ' which is converted here to a Double.
                                        objDirections.m_dDurationSeconds = GetNodeVal(objStep, "duration")
                                        objDirections.m_szHTMLInstructions = GetNodeVal(objStep, "html_instructions")
                                        objDirections.m_dMeters = GetNodeVal(objStep, "distance")
                                        objDirections.m_szManeuver = GetNodeVal(objStep, "maneuver")

                                        objRet.AddDirection(objDirections)

                                    Case "duration"
                                        objRet.m_dTotalSeconds = GetNodeVal(objStep, "value")

                                    Case "distance"
                                        objRet.m_dTotalMeters = GetNodeVal(objStep, "value")

                                End Select
                            Next
                        Next
                    Next
                Next
            End If
        Else
            objRet.m_eErrorCode = cGetDirectionsResult.eNumErrorCodes.eError
            objRet.ErrorMessage = objResp.m_szError
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Calls Abort on the stored requests and then empties the table, or creates an empty table
    ''' when none exists yet. Errors from Abort are ignored.
    ''' </summary>
    Public Sub ClearThradRequests()

        If m_arrThreadRequests Is Nothing = False Then
            Try
                If m_arrThreadRequests.Count > 0 Then
                    For Each objReq As DictionaryEntry In m_arrThreadRequests
                        DirectCast(objReq.Value, cMultiWebRequest).Abort()
                    Next
                End If
            Catch ex As Exception

            End Try
            m_arrThreadRequests.Clear()
        Else
            m_arrThreadRequests = New Hashtable
        End If
    End Sub

    ''' <summary>
    ''' Registers or updates a GET request without starting it; DoThreadWork starts it. A key
    ''' already present reuses that entry and overwrites its URL, headers, content, accept and log
    ''' settings. Its type is set only when the entry is created, so a key first added as POST stays
    ''' POST. Omitting szKey uses the empty string as the key.
    ''' </summary>
    Public Sub AddThreadRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, Optional ByVal szContent As String = "", Optional ByVal szAccept As String = "", Optional ByVal szKey As String = "", Optional ByVal eLogID As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.eWebRequest)

        If m_arrThreadRequests Is Nothing Then
            m_arrThreadRequests = New Hashtable
        End If

        Dim objReq As cMultiWebRequest

        If m_arrThreadRequests.ContainsKey(szKey) Then
            objReq = CType(m_arrThreadRequests(szKey), cMultiWebRequest)
        Else
            objReq = New cMultiWebRequest
            objReq.m_szType = "GET"
            m_arrThreadRequests.Add(szKey, objReq)
        End If

        objReq.m_szKey = szKey
        objReq.m_szURL = sURL
        objReq.m_objHeaderInfo = objHeaderInfo
        objReq.m_szContent = szContent
        objReq.m_szAccept = szAccept
        objReq.m_eLogID = eLogID

    End Sub

    ''' <summary>
    ''' POST overload logged as web requests.
    ''' </summary>
    Public Sub AddThreadRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szContent As String, ByVal szAccept As String, ByVal szKey As String, ByVal szPostData As String, ByVal bInstantStart As Boolean)
        AddThreadRequest(sURL, objHeaderInfo, szContent, szAccept, szKey, EposDatabase.cLog.eLogType.eWebRequest, szPostData, bInstantStart)
    End Sub

    ''' <summary>
    ''' Works like the GET form, but also stores post data. With bInstantStart it starts an entry
    ''' that has neither completed nor started. The raw m_iTimeoutSeconds is passed; DoWork applies
    ''' it only when positive, otherwise the new request's own 10-second floor applies.
    ''' </summary>
    Public Sub AddThreadRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szContent As String, ByVal szAccept As String, ByVal szKey As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szPostData As String, ByVal bInstantStart As Boolean)

        If m_arrThreadRequests Is Nothing Then
            m_arrThreadRequests = New Hashtable
        End If

        Dim objReq As cMultiWebRequest

        If m_arrThreadRequests.ContainsKey(szKey) Then
            objReq = CType(m_arrThreadRequests(szKey), cMultiWebRequest)
        Else
            objReq = New cMultiWebRequest
            objReq.m_szType = "POST"
            m_arrThreadRequests.Add(szKey, objReq)
        End If

        objReq.m_szPostData = szPostData
        objReq.m_szKey = szKey
        objReq.m_szURL = sURL
        objReq.m_objHeaderInfo = objHeaderInfo
        objReq.m_szContent = szContent
        objReq.m_szAccept = szAccept
        objReq.m_eLogID = eLogID

        If bInstantStart AndAlso objReq.m_bComplete = False Then
            If objReq.ThreadStarted = False Then
                objReq.Start(Me.m_iTimeoutSeconds, m_szAppPath, m_szVersionString)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the entry for szKey, or Nothing when the table or the key is absent.
    ''' </summary>
    Public Function GetThreadResult(ByVal szKey As String) As cMultiWebRequest

        Dim objReq As cMultiWebRequest = Nothing

        If m_arrThreadRequests Is Nothing = False Then
            If m_arrThreadRequests.ContainsKey(szKey) Then
                objReq = CType(m_arrThreadRequests(szKey), cMultiWebRequest)
            End If
        End If

        Return objReq
    End Function

    ''' <summary>
    ''' Returns the entry's m_objResult, which stays Nothing until the request call on its thread
    ''' has returned.
    ''' </summary>
    Public Function GetWebRequestThreadResult(ByVal szKey As String) As cWebRequestResult

        If m_arrThreadRequests Is Nothing = False Then
            If m_arrThreadRequests.ContainsKey(szKey) Then
                Dim objReq As cMultiWebRequest = CType(m_arrThreadRequests(szKey), cMultiWebRequest)
                If objReq Is Nothing = False Then
                    Return objReq.m_objResult
                End If
            End If
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Starts every incomplete, unstarted entry with iWebCallTimeout. It then checks every 200 ms
    ''' until no entry is incomplete or iTimeOutSeconds have passed; with 5 seconds, that is at most
    ''' about 25 checks. The table is returned either way, so entries still running show m_bComplete
    ''' False.
    ''' </summary>
    Public Function DoThreadWork(ByVal iTimeOutSeconds As Integer, ByVal iWebCallTimeout As Integer, ByVal szAppPath As String, ByVal szVersionString As String) As Hashtable

        If m_arrThreadRequests Is Nothing = False Then

            If m_arrThreadRequests.Count > 0 Then

                Dim dtmEnd As DateTime

                For Each objReq As DictionaryEntry In m_arrThreadRequests
                    Dim objMultiRequest As cMultiWebRequest = CType(objReq.Value, cMultiWebRequest)
                    If objMultiRequest.m_bComplete = False Then
                        If objMultiRequest.ThreadStarted = False Then
                            objMultiRequest.Start(iWebCallTimeout, szAppPath, szVersionString)
                        End If
                    End If
                Next

                dtmEnd = DateTime.Now.AddSeconds(iTimeOutSeconds)
                While Date.Compare(DateTime.Now, dtmEnd) < 0

                    Dim iProcessing As Integer = 0

                    For Each objReq As DictionaryEntry In m_arrThreadRequests
                        Dim objMultiRequest As cMultiWebRequest = CType(objReq.Value, cMultiWebRequest)
                        ' Stopping at the first incomplete entry is enough, since the loop only
                        ' needs to know whether any remain.
                        If objMultiRequest.m_bComplete = False Then
                            iProcessing += 1
                            Exit For
                        End If
                    Next

                    If iProcessing = 0 Then
                        Exit While
                    End If

                    System.Threading.Thread.Sleep(200)

                End While

            End If

        End If

        Return m_arrThreadRequests

    End Function

    ''' <summary>
    ''' Looks for a child element named szfield. When found, it returns the value of that element's
    ''' first child's first child, or of its first child when that child has no children. Without
    ''' such an element, the same lookup runs on objInspectNode itself. It then falls back to the
    ''' node's Value, then its OuterXml, then an empty string.
    ''' </summary>
    Private Shared Function GetNodeVal(ByVal objInspectNode As XmlNode, ByVal szfield As String) As String

        Dim objElement As XmlElement = objInspectNode(szfield)

        If objElement Is Nothing = False Then
            If objElement.HasChildNodes Then
                Dim objChild As XmlNode = objElement.ChildNodes(0)
                If objChild Is Nothing = False Then
                    If objChild.HasChildNodes Then
                        Dim objSubChild As XmlNode = objChild.ChildNodes(0)
                        If objSubChild Is Nothing = False Then
                            Return objSubChild.Value
                        End If
                    Else
                        Return objChild.Value
                    End If
                End If
            ElseIf objElement.Value Is Nothing = False Then
                Return objElement.Value
            ElseIf objElement.OuterXml Is Nothing = False Then
                Return objElement.OuterXml
            End If
        Else
            If objInspectNode.HasChildNodes Then
                Dim objChild As XmlNode = objInspectNode.ChildNodes(0)
                If objChild Is Nothing = False Then
                    If objChild.HasChildNodes Then
                        Dim objSubChild As XmlNode = objChild.ChildNodes(0)
                        If objSubChild Is Nothing = False Then
                            Return objSubChild.Value
                        End If
                    Else
                        Return objChild.Value
                    End If
                End If
            ElseIf objInspectNode.Value Is Nothing = False Then
                Return objInspectNode.Value
            ElseIf objInspectNode.OuterXml Is Nothing = False Then
                Return objInspectNode.OuterXml
            End If
        End If

        Return String.Empty
    End Function

    Public Property Terminal() As Integer
        Get
            Return m_iTerminal
        End Get
        Set(ByVal value As Integer)
            m_iTerminal = value
        End Set
    End Property

    ''' <summary>
    ''' Never returns Nothing. Together with Location and Terminal it makes up the X-Pos-Details
    ''' header.
    ''' </summary>
    Public Property CompanyCode() As String
        Get
            If m_szCompanyCode Is Nothing Then
                Return String.Empty
            End If
            Return m_szCompanyCode
        End Get
        Set(ByVal value As String)
            m_szCompanyCode = value
        End Set
    End Property

    Public Property Location() As String
        Get
            If m_szLocation Is Nothing Then
                Return String.Empty
            End If
            Return m_szLocation
        End Get
        Set(ByVal value As String)
            m_szLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Close and Dispose each swallow their own errors. The ByRef parameter clears the caller's
    ''' variable, so a second call does nothing.
    ''' </summary>
    Private Sub CloseDataStream(ByRef dataStream As System.IO.Stream)
        If dataStream Is Nothing = False Then
            Try
                dataStream.Close()
            Catch ex As Exception

            End Try
            Try
                dataStream.Dispose()
            Catch ex As Exception

            End Try
            dataStream = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for a response: errors from Close are ignored and the caller's reference is
    ''' cleared.
    ''' </summary>
    Private Sub CloseChannels(ByRef resp As HttpWebResponse)
        If resp Is Nothing = False Then
            Try
                resp.Close()
            Catch ex As Exception

            End Try
            resp = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds a new HttpWebRequest in m_objWebRequest. Creation fails for a malformed URL, and also
    ''' when the scheme yields a request type that is not HttpWebRequest. Any failure here or while
    ''' setting properties records the error and leaves m_objWebRequest Nothing, which callers test
    ''' before sending. ContentLength is set only when a body array is given, and it must match the
    ''' bytes later written.
    ''' </summary>
    Private Sub InitWebRequest(ByVal szURL As String, ByVal szAccept As String, ByVal szContentType As String, ByVal objHeader As cHeaderInfo, ByVal byteArray As Byte(), ByVal szMethod As String, ByRef objRet As cWebRequestResult)

        Try
            m_objWebRequest = System.Net.WebRequest.Create(szURL)
        Catch ex As Exception
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
            m_objWebRequest = Nothing
        End Try

        If m_objWebRequest Is Nothing = False Then

            If DisableRedirect Then
                m_objWebRequest.AllowAutoRedirect = False
            End If

            Try
                m_objWebRequest.Headers.Set("Pragma", "no-cache")

                If szAccept Is Nothing = False Then
                    If szAccept.Length > 0 Then
                        m_objWebRequest.Accept = szAccept
                    End If
                End If

                If szContentType Is Nothing = False Then
                    If szContentType.Length > 0 Then
                        m_objWebRequest.ContentType = szContentType
                    End If
                End If

                ' Besides the timeouts, SetTimeOut sets the user agent and the X-Pos-Details
                ' header.
                SetTimeOut(m_objWebRequest)

                m_objWebRequest.Headers.Set("Cache-Control", "no-store,no-cache")

                If objHeader Is Nothing = False Then
                    ' A header that cannot be added clears m_bHeadersOK but does not stop the
                    ' request.
                    objRet.m_bHeadersOK = objHeader.InitHeaders(m_objWebRequest)
                Else
                    objRet.m_bHeadersOK = True
                End If

                If byteArray Is Nothing = False Then
                    m_objWebRequest.ContentLength = byteArray.Length
                End If

                m_objWebRequest.Method = szMethod

            Catch ex As Exception
                cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "InitWebRequest EX: " + ex.Message)
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
                m_objWebRequest = Nothing
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Reduces an HTML error page in m_szError to readable text. CR and LF are dropped, then the
    ''' text between a case-insensitive &lt;body&gt; and &lt;/body&gt; is kept, or everything after
    ''' &lt;body&gt; when there is no closing tag. Without a body it looks for a &lt;p xmlns=""&gt;
    ''' paragraph. With neither, the original m_szError, line breaks included, is left unchanged.
    ''' </summary>
    Private Sub DecodeXMLError(ByRef objRet As cWebRequestResult)

        If objRet.m_szError Is Nothing = False Then
            If objRet.m_szError.Length > 0 Then

                Dim szError As String = objRet.m_szError
                Dim szStartTag As String = "<body>"
                Dim szEndTag As String = "</body>"

                szError = szError.Replace(vbLf, "")
                szError = szError.Replace(vbCr, "")

                Dim iPos As Integer = szError.ToLower.IndexOf(szStartTag)

                If iPos > -1 Then
                    ' For "<html><body>Not found</body></html>" the tag is at 0-based 6, Mid from
                    ' 13 gives "Not found</body></html>", and the 9 characters before "</body>"
                    ' remain.
                    Dim szBody As String = Mid(szError, iPos + szStartTag.Length + 1)
                    iPos = szBody.ToLower.IndexOf(szEndTag)
                    If iPos = -1 Then
                        iPos = szBody.Length
                    End If
                    szError = Mid(szBody, 1, iPos)
                End If

                If iPos = -1 Then
                    Dim szCheck As String = szError
                    iPos = szCheck.ToLower.IndexOf("<p xmlns="""">")
                    If iPos > -1 Then
                        Dim szPara As String = Mid(szCheck, iPos + "<p xmlns="""">".Length + 1)
                        iPos = szPara.ToLower.IndexOf("</p>")
                        objRet.m_szError = Mid(szPara, 1, iPos)
                        Return
                    End If
                Else
                    objRet.m_szError = szError
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' ASCII decoding turns every byte above 127 into "?", so non-ASCII text survives only through
    ''' the UTF-8 variant below.
    ''' </summary>
    Public Function ConvertByteArrayToString(ByVal arrBytes As System.Array) As String
        If arrBytes Is Nothing = False Then
            Return New ASCIIEncoding().GetString(arrBytes, 0, arrBytes.Length)
        End If
        Return String.Empty
    End Function

    Public Function ConvertByteArrayToString_UTF8(ByVal arrBytes As System.Array) As String
        If arrBytes Is Nothing = False Then
            Return New UTF8Encoding().GetString(arrBytes, 0, arrBytes.Length)
        End If
        Return String.Empty
    End Function

    Public Property MinTimeout() As Integer
        Get
            Return m_iMinTimeOut
        End Get
        Set(ByVal value As Integer)
            m_iMinTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Never returns less than MinTimeout. With the default floor of 10, a stored 0 or 5 reads as
    ''' 10, and 30 reads as 30.
    ''' </summary>
    Public Property TimeOutSeconds() As Integer
        Get
            If m_iTimeoutSeconds < MinTimeout Then
                Return MinTimeout
            End If
            Return m_iTimeoutSeconds
        End Get
        Set(ByVal value As Integer)
            m_iTimeoutSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' An explicitly set value wins, even an empty one, which suppresses the header. When unset, it
    ''' is a fixed product prefix plus the version string, or empty when there is no version.
    ''' </summary>
    Public Property UserAgent() As String
        Get
            If m_szUserAgent Is Nothing Then
                If m_szVersionString Is Nothing = False AndAlso m_szVersionString.Length > 0 Then
                    Return "PosLink " + m_szVersionString
                End If
                Return String.Empty
            End If
            Return m_szUserAgent
        End Get
        Set(ByVal value As String)
            m_szUserAgent = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the timeout in milliseconds, so 10 seconds becomes 10000. Timeout covers GetResponse
    ''' and GetRequestStream; ReadWriteTimeout covers stream reads and writes. X-Pos-Details joins
    ''' the non-empty company code, the location and a positive terminal with colons: company "C1",
    ''' no location and terminal 3 give "C1:3".
    ''' </summary>
    Private Sub SetTimeOut(ByRef objReq As HttpWebRequest)

        If objReq Is Nothing = False Then

            Dim szDetails As String

            If TimeOutSeconds > 0 Then
                Try
                    objReq.Timeout = TimeOutSeconds * 1000
                Catch ex As Exception

                End Try
                Try
                    objReq.ReadWriteTimeout = TimeOutSeconds * 1000
                Catch ex As Exception

                End Try
            End If

            If UserAgent.Length > 0 Then
                Try
                    objReq.UserAgent = UserAgent
                Catch ex As Exception

                End Try
            End If

            szDetails = String.Empty

            If CompanyCode.Length > 0 Then
                If szDetails.Length > 0 Then
                    szDetails += ":"
                End If
                szDetails += CompanyCode
            End If

            If Location.Length > 0 Then
                If szDetails.Length > 0 Then
                    szDetails += ":"
                End If
                szDetails += Location
            End If

            If Terminal > 0 Then
                If szDetails.Length > 0 Then
                    szDetails += ":"
                End If
                szDetails += CStr(Terminal)
            End If

            If szDetails.Length > 0 Then
                Try
                    objReq.Headers.Add("X-Pos-Details", szDetails)
                Catch ex As Exception

                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Elapsed seconds rounded to two decimals, for example 1234 ms gives 1.23.
    ''' </summary>
    Private Function GetDuration(ByVal dttStartTime As DateTime) As Double
        Return Math.Round((DateTime.Now - dttStartTime).TotalSeconds, 2)
    End Function

    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, creating arrMain when it is
    ''' Nothing; a count of 0 means the whole of arrToAdd. Appending 100 bytes to a 6144-byte array
    ''' resizes it to 6244 and copies to offset 6144. Each call reallocates, so the cost grows with
    ''' the total size.
    ''' </summary>
    Private Sub AddToArray(ByVal arrToAdd As Byte(), ByRef arrMain As Byte(), ByVal lBytesToAdd As Long)

        Dim lStart As Long = 0

        If arrToAdd Is Nothing = False Then

            If lBytesToAdd = 0 Then
                lBytesToAdd = arrToAdd.Length
            End If

            If lBytesToAdd > 0 Then
                If arrMain Is Nothing = False Then
                    lStart = arrMain.Length
                    ReDim Preserve arrMain(lStart + lBytesToAdd - 1)
                Else
                    ReDim arrMain(lBytesToAdd - 1)
                End If

                Array.Copy(arrToAdd, 0, arrMain, lStart, lBytesToAdd)
            End If

        End If

    End Sub

    ''' <summary>
    ''' One background request with its settings and its result. The worker thread writes
    ''' m_objResult and m_bComplete, which DoThreadWork reads while polling.
    ''' </summary>
    Public Class cMultiWebRequest
        Public m_szURL As String
        Public m_szKey As String
        Public m_objHeaderInfo As cHeaderInfo
        Public m_szContent As String
        Public m_szAccept As String
        Public m_eLogID As EposDatabase.cLog.eLogType
        Public m_szPostData As String = ""
        Public m_szType As String = ""
        Public m_objResult As cWebRequestResult
        Public m_bComplete As Boolean
        Public m_objThread As System.Threading.Thread = Nothing

        Private m_iWebCallTimeout As Integer
        Private m_szAppPath As String = String.Empty
        Private m_szVersionString As String = String.Empty

        Private m_objWebRequest As cWebRequest

        ''' <summary>
        ''' Cancels the inner request, then aborts the thread. Clearing m_objThread makes
        ''' ThreadStarted False again, so a later Start creates a new thread.
        ''' </summary>
        Public Sub Abort()
            Try
                If m_objWebRequest Is Nothing = False Then
                    m_objWebRequest.AbortRequests()
                End If
            Catch ex As Exception

            End Try

            Try
                If m_objThread Is Nothing = False Then
                    m_objThread.Abort()
                End If
            Catch ex As Exception

            End Try

            m_objThread = Nothing

        End Sub

        Public ReadOnly Property ThreadStarted() As Boolean
            Get
                If m_objThread Is Nothing Then
                    Return False
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Settings are stored on every call, but a thread is created only when none exists, so
        ''' calling Start on a running entry does not restart it.
        ''' </summary>
        Public Sub Start(ByVal iWebCallTimeout As Integer, ByVal szAppPath As String, ByVal szVersionString As String)
            m_iWebCallTimeout = iWebCallTimeout
            m_szAppPath = szAppPath
            m_szVersionString = szVersionString
            If m_objThread Is Nothing Then
                m_objThread = New System.Threading.Thread(AddressOf Me.DoWork)
                m_objThread.Start()
            End If
        End Sub

        ''' <summary>
        ''' Builds its own cWebRequest, so the parent's single m_objWebRequest is untouched;
        ''' m_szType decides between POST and GET. m_bComplete is set on both the normal and the
        ''' exception path, so DoThreadWork's wait never depends on the request succeeding.
        ''' </summary>
        Private Sub DoWork()

            Try

                m_bComplete = False

                m_objWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)

                If m_iWebCallTimeout > 0 Then
                    m_objWebRequest.TimeOutSeconds = m_iWebCallTimeout
                End If

                If Me.m_szType = "POST" Then
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "POST -> " + m_szURL + " DATA -> " + Me.m_szPostData)
                    m_objResult = m_objWebRequest.DoPostRequest(m_szURL, m_objHeaderInfo, m_szPostData, Me.m_szContent, m_szAccept)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "GET -> " + m_szURL)
                    m_objResult = m_objWebRequest.DoGETRequest(m_szURL, m_objHeaderInfo, Me.m_szContent, m_szAccept)
                End If

                If m_objResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "Response ->> " + m_objResult.m_szData + " Stat: " + CStr(CInt(m_objResult.m_iStatusCode)) + " Err: " + m_objResult.m_szError)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogID, "Response ->> " + m_objResult.m_szData + " Stat: " + CStr(CInt(m_objResult.m_iStatusCode)) + " Time: " + CStr(m_objResult.m_dSeconds))
                End If

                m_bComplete = True

            Catch ex As Exception
                m_bComplete = True
            End Try

        End Sub
    End Class

    ''' <summary>
    ''' Route summary: status, per-step directions, and totals in meters and seconds with mile and
    ''' minute conversions.
    ''' </summary>
    Public Class cGetDirectionsResult
        Public m_eErrorCode As eNumErrorCodes
        Private m_szError As String
        Public m_arrDirections As cDirectionResult()
        Public m_dTotalMeters As Double
        Public m_dTotalSeconds As Double
        Private m_szStatus As String

        Public Enum eNumErrorCodes
            eNoError = 0
            eError = 1
        End Enum

        ''' <summary>
        ''' Appends one direction, growing the array by one, and splits its HTML instructions into
        ''' plain parts.
        ''' </summary>
        Public Sub AddDirection(ByVal objDirection As cDirectionResult)

            Dim iDirections As Integer = 0

            If m_arrDirections Is Nothing Then
                iDirections = 0
            Else
                iDirections = m_arrDirections.Length
            End If

            If iDirections = 0 Then
                ReDim m_arrDirections(iDirections + 1 - 1)
            Else
                ReDim Preserve m_arrDirections(iDirections + 1 - 1)
            End If

            Dim szInstructions As String = objDirection.m_szHTMLInstructions

            ' Only bold tags, closing divs and &amp; are handled. Other tags and entities stay in
            ' the text.
            szInstructions = szInstructions.Replace("<b>", "")
            szInstructions = szInstructions.Replace("</b>", "")
            szInstructions = szInstructions.Replace("</div>", "")
            szInstructions = szInstructions.Replace("&amp;", "&")

            ' The text of the first <div ...> tag is replaced everywhere by Chr(3) and the string
            ' is split there. So "Turn left<div style="x">Toll road" becomes "Turn left" and "Toll
            ' road". Without a div, the array holds the whole text.
            Dim iFind As Integer = szInstructions.IndexOf("<div")

            If iFind > -1 Then
                Dim szFind As String = String.Empty

                Dim i As Integer = iFind
                While i < szInstructions.Length
                    Dim c As Char = szInstructions(i)
                    szFind += c
                    If c = ">" Then
                        Exit While
                    End If
                    i += 1
                End While

                If szFind.Length > 0 Then
                    szInstructions = szInstructions.Replace(szFind, Chr(3))
                End If

            End If

            objDirection.m_szInstructions = szInstructions.Split(Chr(3))

            m_arrDirections(iDirections) = objDirection

        End Sub

        Public Class cDirectionResult
            Public m_szHTMLInstructions As String
            Public m_szInstructions As String()
            Public m_dMeters As Double
            Public m_szTravelMode As String
            Public m_dDurationSeconds As Double
            Public m_szManeuver As String

            ''' <summary>
            ''' Meters times 0.000621371, rounded to one decimal: 1609 meters gives 1.0.
            ''' </summary>
            Public ReadOnly Property Miles() As Double
                Get
                    Return Math.Round(m_dMeters * 0.000621371, 1)
                End Get
            End Property

            ''' <summary>
            ''' Seconds times 0.0166667, rounded to one decimal: 90 seconds gives 1.5.
            ''' </summary>
            Public ReadOnly Property Mins() As Double
                Get
                    Return Math.Round(m_dDurationSeconds * 0.0166667, 1)
                End Get
            End Property
        End Class

        Public Property ErrorMessage() As String
            Get
                If m_szError Is Nothing Then
                    Return String.Empty
                End If
                Return m_szError
            End Get
            Set(ByVal value As String)
                m_szError = value
            End Set
        End Property

        Public Property Status() As String
            Get
                If m_szStatus Is Nothing Then
                    Return String.Empty
                End If
                Return m_szStatus

            End Get
            Set(ByVal value As String)
                m_szStatus = value
            End Set
        End Property

        Public ReadOnly Property TotalMiles() As Double
            Get
                Return Math.Round(m_dTotalMeters * 0.000621371, 1)
            End Get
        End Property

        Public ReadOnly Property TotalMins() As Double
            Get
                Return Math.Round(m_dTotalSeconds * 0.0166667, 1)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Outcome of one request: error code and text, classification flags set by SetErrorVars,
    ''' response bytes and decoded text, status code, XML document, headers and timing.
    ''' </summary>
    Public Class cWebRequestResult
        Public m_objXML As XmlDocument
        Public m_eErrorCode As eNumErrorCodes
        Public m_szError As String = String.Empty
        Public m_bWebException As Boolean
        Public m_arrBytes As Byte()
        Public m_bHeadersOK As Boolean
        Public m_dSeconds As Double
        Public m_szData As String = String.Empty
        Public m_iStatusCode As HttpStatusCode
        Public m_bConnectError As Boolean
        Public m_szResponseContent As String = String.Empty
        Public m_bTimeOut As Boolean
        Public m_bSSLError As Boolean
        Public m_bTLSError As Boolean
        Public m_bServerBreakConnection As Boolean
        Public m_bUnsupportedContentType As Boolean
        Public m_objHeaders As cHeaderInfo
        Public m_objResponseHeaders As cHeaderInfo = Nothing
        Public m_szMethodUsed As String = String.Empty
        Public m_szURLUsed As String = String.Empty
        Public m_szDataToPostUsed As String = String.Empty
        Public m_szContentTypeUsed As String = String.Empty
        Public m_szAccecptUsed As String = String.Empty

        ''' <summary>
        ''' True when either the TLS flag or the SSL flag was set.
        ''' </summary>
        Public ReadOnly Property TLSorSSLError() As Boolean
            Get
                If m_bTLSError Then
                    Return True
                ElseIf m_bSSLError Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Enum eNumErrorCodes
            eNoError = 0
            eError = 1
        End Enum

        Public Enum eStatus
            eOK = 0
            eFileNotFound = 1
            eFailedToDeleteLocalFile = 3
            eFailedToDownLoadAllBytes = 4
        End Enum
    End Class

    Public Class cGetImageResult
        Public m_bError As Boolean
        Public m_bTimeOut As Boolean = False
        Public m_szError As String = String.Empty
        Public m_objImage As Image
        Public m_dSeconds As Double
        Public m_iStatusCode As HttpStatusCode
    End Class

    ''' <summary>
    ''' m_dtExpireDate keeps the default Date value when the reply carries no positive expiry.
    ''' </summary>
    Public Class cGetOauthAccessTokenResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szToken As String
        Public m_dtExpireDate As Date
        Public m_szData As String
    End Class

    ''' <summary>
    ''' Cancels the request most recently built by InitWebRequest, so a pending call on it then
    ''' fails. Errors from Abort itself are ignored.
    ''' </summary>
    Public Sub AbortRequests()
        If m_objWebRequest Is Nothing = False Then
            Try
                m_objWebRequest.Abort()
            Catch ex As Exception

            End Try
        End If
    End Sub

End Class
