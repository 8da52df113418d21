' Wraps HttpWebRequest for the program's HTTP work: GET, POST, PUT, PATCH and DELETE calls, file
' downloads, image fetches, SOAP posts, an OAuth password-grant token call, a directions lookup
' parsed from XML, and a batch runner that executes keyed GETs on background threads. Each verb
' method follows the same path: InitWebRequest builds m_objWebRequest with timeouts, user agent,
' an identification header and caller headers. SendDataStream writes any body, HandleResponse gets
' the response or turns a WebException into error text, HandleResponseStream reads the body into
' bytes and a string, and HandleResponseHeaders copies the headers. The response is then closed,
' HTML error pages are trimmed and the elapsed time is recorded. Results travel back in
' cWebRequestResult, whose recovery flags SetErrorVars derives from the error message. Because
' every call replaces the instance field m_objWebRequest, one instance runs its requests one after
' another, and each batch worker creates its own instance.
Imports System.Net
Imports System.IO
Imports System.Text
Imports EposDatabase

''' <summary>
''' Instance settings (timeout, user agent, company code, location, terminal, redirect flag and
''' progress bar) persist across calls and are applied to every request this instance builds.
''' </summary>
Public Class cWebRequest

    ''' <summary>
    ''' Optional control fed with download percentages by HandleResponseStream; while it is Nothing,
    ''' UpdateProgressBar does nothing.
    ''' </summary>
    Private _ProgressBar As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' Keyed cMultiWebRequest entries for the batch runner. The table is created lazily, so it
    ''' stays Nothing until ClearThradRequests or AddThreadRequest runs, and every reader checks for
    ''' Nothing first.
    ''' </summary>
    Private m_arrThreadRequests As Hashtable
    ''' <summary>
    ''' Raw timeout value, read through TimeOutSeconds, which never returns less than 10, so an
    ''' unset value of 0 yields a 10-second timeout.
    ''' </summary>
    Private m_iTimeoutSeconds As Integer
    ''' <summary>
    ''' Explicit user agent; while it is Nothing, the UserAgent property builds one from the global
    ''' version string.
    ''' </summary>
    Private m_szUserAgent As String
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_iTerminal As Integer
    ''' <summary>
    ''' The request currently being built or executed. InitWebRequest replaces it on every call and
    ''' sets it to Nothing on failure, and the verb methods test it for Nothing to decide whether to
    ''' send; AbortRequests cancels whichever request it last held.
    ''' </summary>
    Private m_objWebRequest As HttpWebRequest
    ''' <summary>
    ''' When True, InitWebRequest turns off the library's automatic redirect following, so a 301
    ''' comes back to the Do*Request methods and their own Location handling decides what happens
    ''' next.
    ''' </summary>
    Private m_bDisableRedirect As Boolean

    ''' <summary>
    ''' Signature matching UpdateProgressBar, so the method can re-invoke itself on the thread that
    ''' owns the control.
    ''' </summary>
    Private Delegate Sub DelegateUpdateProgressBar(ByVal objControl As System.Windows.Forms.ProgressBar, ByVal iVal As Integer)

    Public Sub New()
        ' The thread table is left Nothing here and created on first use by ClearThradRequests or
        ' AddThreadRequest.
        m_arrThreadRequests = Nothing
        m_objWebRequest = Nothing
        m_bDisableRedirect = False
    End Sub

    Public Property DisableRedirect As Boolean
        Get
            Return m_bDisableRedirect
        End Get
        Set(ByVal value As Boolean)
            m_bDisableRedirect = value
        End Set
    End Property

    Public Property ProgressBar As System.Windows.Forms.ProgressBar
        Get
            Return _ProgressBar
        End Get
        Set(ByVal value As System.Windows.Forms.ProgressBar)
            _ProgressBar = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so it builds its own cWebRequest for the call. Origin and destination are appended
    ''' to the query string as given. The XML reply is walked by fixed depth: the document's
    ''' children, then the response element's children (status and route), then the route's
    ''' children, then each leg's children, where the steps and leg totals live.
    ''' </summary>
    Public Shared Function GetDirections(ByVal szStart As String, ByVal szEnd As String) As cGetDirectionsResult
        Dim objRet As New cGetDirectionsResult
        Dim sURL As String

        sURL = "http://maps.googleapis.com/maps/api/directions/xml?origin=" & szStart & "&destination=" & szEnd & "&sensor=false&units=imperial"

        Dim objWebReq As New cWebRequest
        Dim objRes As cWebRequestResult = objWebReq.DoGETRequest(sURL, Nothing, "", "")

        ' A transport failure maps to eError with the request's message, and no XML parsing is
        ' attempted.
        If objRes.m_eErrorCode <> cWebRequestResult.eNumErrorCodes.eNoError Then
            objRet.m_eErrorCode = cGetDirectionsResult.eNumErrorCodes.eError
            objRet.ErrorMessage = objRes.m_szError

        Else
            Dim objXML As New Xml.XmlDocument
            Dim bOK As Boolean = False
            ' m_arrBytes holds the raw body collected by HandleResponseStream. Loading from the
            ' bytes lets the XML parser apply the document's own encoding instead of the
            ' ASCII/UTF-8 choice made for m_szData.
            Dim objStream As New MemoryStream(objRes.m_arrBytes)

            ' A body that is not well-formed XML leaves bOK False. The result then keeps eNoError,
            ' with zero totals and no directions.
            Try
                objXML.Load(objStream)
                bOK = True
            Catch ex As Exception
                bOK = False
            End Try

            ' The document holds its own parsed tree after Load, so the stream can be closed
            ' before the walk.
            cUtilities.CloseMemoryStream(objStream)

            If bOK Then
                Dim objNode1 As System.Xml.XmlNode
                Dim objNode2 As System.Xml.XmlNode
                Dim objNode3 As System.Xml.XmlNode
                Dim objNode4 As System.Xml.XmlNode
                Dim szVal As String
                Dim objDirection As cGetDirectionsResult.cDirectionResult

                For Each objNode1 In objXML.ChildNodes
                    For Each objNode2 In objNode1.ChildNodes
                        szVal = objNode2.Name.ToLower

                        ' The status element holds its text directly. GetNodeVal finds no child
                        ' named value and falls back to the element's first child text, so a
                        ' status of OK yields the string OK.
                        If szVal = "status" Then
                            objRet.Status = GetNodeVal(objNode2, "value")
                        End If

                        For Each objNode3 In objNode2.ChildNodes

                            For Each objNode4 In objNode3.ChildNodes

                                szVal = objNode4.Name.ToLower
                                ' Children of a leg other than step supply the leg totals:
                                ' duration and distance each carry a value child in seconds and
                                ' metres, read as text and converted to Double. With several legs,
                                ' the totals end up holding the figures of the last leg read,
                                ' because each assignment overwrites the previous one.
                                If szVal <> "step" Then
                                    If szVal = "duration" Then
                                        objRet.m_dTotalSeconds = GetNodeVal(objNode4, "value")
                                    ElseIf szVal = "distance" Then
                                        objRet.m_dTotalMeters = GetNodeVal(objNode4, "value")
                                    End If
                                Else
                                    ' Each step becomes one cDirectionResult. For duration and
                                    ' distance, GetNodeVal drills into the first grandchild, so
                                    ' <duration><value>95</value><text>2 mins</text></duration>
                                    ' gives 95, while travel_mode returns its own text.
                                    objDirection = New cGetDirectionsResult.cDirectionResult
                                    objDirection.m_szTravelMode = GetNodeVal(objNode4, "travel_mode")
                                    objDirection.m_dDurationSeconds = GetNodeVal(objNode4, "duration")
                                    objDirection.m_szHTMLInstructions = GetNodeVal(objNode4, "html_instructions")
                                    objDirection.m_dMeters = GetNodeVal(objNode4, "distance")
                                    objDirection.m_szManeuver = GetNodeVal(objNode4, "maneuver")

                                    ' AddDirection also splits the HTML instructions into
                                    ' m_szInstructions, so steps go through it rather than
                                    ' straight into m_arrDirections.
                                    objRet.AddDirection(objDirection)
                                End If

                            Next
                        Next

                    Next
                Next
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Empties the batch while keeping the table, or creates the table when absent. Entries from an
    ''' earlier batch otherwise stay in the table, and DoThreadWork returns them alongside the new
    ''' ones.
    ''' </summary>
    Public Sub ClearThradRequests()
        If Not (m_arrThreadRequests Is Nothing) Then
            m_arrThreadRequests.Clear()
        Else
            m_arrThreadRequests = New Hashtable
        End If
    End Sub

    ''' <summary>
    ''' Registers a GET under szKey. Reusing an existing key updates that entry's URL, headers,
    ''' content type, accept value and log type in place but keeps its m_bComplete and m_objResult.
    ''' A key whose request already finished is therefore not started again by DoThreadWork and
    ''' keeps its old result.
    ''' </summary>
    Public Sub AddThreadRequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szContent As String, ByVal szAccept As String, ByVal szKey As String, ByVal eLogID As cLog.eLogType)
        If m_arrThreadRequests Is Nothing Then
            m_arrThreadRequests = New Hashtable
        End If

        Dim objThreadRequest As cWebRequest.cMultiWebRequest
        If m_arrThreadRequests.ContainsKey(szKey) Then
            objThreadRequest = m_arrThreadRequests(szKey)
        Else
            objThreadRequest = New cWebRequest.cMultiWebRequest
            m_arrThreadRequests.Add(szKey, objThreadRequest)
        End If

        objThreadRequest.m_szKey = szKey
        objThreadRequest.m_szURL = sURL
        objThreadRequest.m_objHeaderInfo = objHeaderInfo
        objThreadRequest.m_szContent = szContent
        objThreadRequest.m_szAccept = szAccept
        objThreadRequest.m_eLogID = eLogID
    End Sub

    ''' <summary>
    ''' Returns the whole batch entry (result, completion flag and thread), or Nothing when the
    ''' table is absent or the key is unknown.
    ''' </summary>
    Public Function GetThreadResult(ByVal szKey As String) As cWebRequest.cMultiWebRequest
        Dim objRet As cWebRequest.cMultiWebRequest = Nothing

        If Not (m_arrThreadRequests Is Nothing) Then
            If m_arrThreadRequests.ContainsKey(szKey) Then
                objRet = m_arrThreadRequests.Item(szKey)
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Shortcut to the cWebRequestResult alone. Nothing means the key is unknown or its worker has
    ''' not stored a result yet.
    ''' </summary>
    Public Function GetWebRequestThreadResult(ByVal szKey As String) As cWebRequest.cWebRequestResult
        Dim objThreadReq As cWebRequest.cMultiWebRequest = Nothing

        If Not (m_arrThreadRequests Is Nothing) Then
            If m_arrThreadRequests.ContainsKey(szKey) Then
                objThreadReq = m_arrThreadRequests.Item(szKey)
                If Not (objThreadReq Is Nothing) Then
                    Return objThreadReq.m_objResult
                End If
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Starts every incomplete entry on its own thread, with iWebCallTimeout as each request's
    ''' timeout. It then polls every 200 ms until all entries report complete or iTimeOutSeconds of
    ''' wall time pass. Threads still running at the deadline are left running, and the returned
    ''' table is the live one, so unfinished entries show m_bComplete False and may have no result
    ''' yet.
    ''' </summary>
    Public Function DoThreadWork(ByVal iTimeOutSeconds As Integer, ByVal iWebCallTimeout As Integer, ByVal szAppPath As String) As Hashtable
        If Not (m_arrThreadRequests Is Nothing) AndAlso m_arrThreadRequests Is Nothing = False AndAlso m_arrThreadRequests.Count Then

            Dim rec As DictionaryEntry
            Dim de As IDictionaryEnumerator = m_arrThreadRequests.GetEnumerator()
            Dim objThreadRequest As cWebRequest.cMultiWebRequest
            Dim dtEndTime As Date
            Dim iIncomplete As Integer

            While de.MoveNext()
                rec = CType(de.Current, DictionaryEntry)
                objThreadRequest = CType(rec.Value, cWebRequest.cMultiWebRequest)
                If objThreadRequest.m_bComplete = False Then
                    ' Start stores the timeout and log path that DoWork reads, then launches the
                    ' worker thread.
                    objThreadRequest.Start(iWebCallTimeout, szAppPath)
                End If
            End While

            ' Example: iTimeOutSeconds of 5 allows about 25 polls of 200 ms. A value of 0 or less
            ' puts the deadline at or before now, so the wait loop never runs and the method
            ' returns right after starting the threads.
            dtEndTime = DateTime.Now.AddSeconds(iTimeOutSeconds)
            While DateTime.Now < dtEndTime

                iIncomplete = 0

                ' A fresh enumerator is taken on each pass. The scan stops at the first incomplete
                ' entry, so iIncomplete is only ever 0 or 1 and acts as a flag.
                de = m_arrThreadRequests.GetEnumerator()
                While de.MoveNext()
                    rec = CType(de.Current, DictionaryEntry)
                    objThreadRequest = CType(rec.Value, cWebRequest.cMultiWebRequest)
                    If objThreadRequest.m_bComplete = False Then
                        iIncomplete += 1
                        Exit While
                    End If
                End While

                If iIncomplete = 0 Then
                    Exit While
                End If

                ' The pause between scans keeps the polling loop from spinning while the workers
                ' run.
                Threading.Thread.Sleep(200)

            End While
        End If

        ' Returned even when nothing ran, so the value is Nothing if no request was ever added or
        ' cleared.
        Return m_arrThreadRequests
    End Function

    ''' <summary>
    ''' One batch entry. AddThreadRequest sets its inputs, and the worker thread writes m_objResult
    ''' and m_bComplete, which the polling loop in DoThreadWork reads.
    ''' </summary>
    Public Class cMultiWebRequest
        Public m_szURL As String
        Public m_szKey As String
        Public m_objHeaderInfo As cWebRequest.cHeaderInfo
        Public m_szContent As String
        Public m_szAccept As String
        Public m_eLogID As EposDatabase.cLog.eLogType
        Public m_objResult As cWebRequest.cWebRequestResult
        ''' <summary>
        ''' Set False when the worker starts and True only after the result and its log lines are
        ''' written, so a True value means m_objResult is filled.
        ''' </summary>
        Public m_bComplete As Boolean
        Public m_objThread As Threading.Thread
        Private m_iWebCallTimeout As Integer
        Private m_szAppPath As String
        Public Sub New()
            m_objThread = Nothing
            m_szAppPath = String.Empty
        End Sub

        Public Sub Start(ByVal iWebCallTimeout As Integer, ByVal szAppPath As String)
            m_iWebCallTimeout = iWebCallTimeout
            m_szAppPath = szAppPath


            '* Start Job
            m_objThread = New Threading.Thread(AddressOf DoWork)
            ' The thread is kept in m_objThread so callers holding the entry can reach it.
            m_objThread.Start()

        End Sub

        ''' <summary>
        ''' Runs on the worker thread with a private cWebRequest, which keeps each thread's
        ''' m_objWebRequest separate. A timeout of 0 or less keeps the new instance's default, which
        ''' TimeOutSeconds reports as 10 seconds.
        ''' </summary>
        Private Sub DoWork()
            Dim objWebR As cWebRequest
            m_bComplete = False
            objWebR = New cWebRequest

            If m_iWebCallTimeout > 0 Then
                objWebR.TimeOutSeconds = m_iWebCallTimeout
            End If

            ' Logs the URL before sending. Afterwards it logs the body and status together with
            ' either the error text or the elapsed seconds, all under the entry's log type.
            cLog.Log(m_szAppPath, m_eLogID, "GET -> " & m_szURL)
            m_objResult = objWebR.DoGETRequest(m_szURL, m_objHeaderInfo, m_szContent, m_szAccept)
            If m_objResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
                cLog.Log(m_szAppPath, m_eLogID, "Response ->> " & m_objResult.m_szData & " Stat: " & m_objResult.m_iStatusCode & " Err: " & m_objResult.m_szError)
            Else
                cLog.Log(m_szAppPath, m_eLogID, "Response ->> " & m_objResult.m_szData & " Stat: " & m_objResult.m_iStatusCode & " Time: " & m_objResult.m_dSeconds)
            End If

            m_bComplete = True
        End Sub

    End Class


    ''' <summary>
    ''' Result of GetDirections: error code and message, the service's status text, leg totals in
    ''' metres and seconds, and the steps in the order the reply lists them.
    ''' </summary>
    Public Class cGetDirectionsResult
        Public m_eErrorCode As eNumErrorCodes
        Private m_szError As String
        Public m_arrDirections() As cDirectionResult
        Public m_dTotalMeters As Double
        Public m_dTotalSeconds As Double
        Private m_szStatus As String

        Public Enum eNumErrorCodes
            eNoError = 0
            eError = 1
        End Enum

        Public Class cDirectionResult
            Public m_szHTMLInstructions As String
            Public m_szInstructions() As String
            Public m_dMeters As Double
            Public m_szTravelMode As String
            Public m_dDurationSeconds As Double
            Public m_szManeuver As String

            Public Sub New()
            End Sub

            ''' <summary>
            ''' 0.000621371 miles per metre, rounded to one decimal: 1609 m gives 0.9998, shown as
            ''' 1.0.
            ''' </summary>
            Public ReadOnly Property Miles As Double
                Get
                    Return Math.Round(m_dMeters * 0.000621371, 1)
                End Get
            End Property

            ''' <summary>
            ''' 0.0166667 is about 1/60: 95 seconds gives 1.5833, rounded to 1.6.
            ''' </summary>
            Public ReadOnly Property Mins As Double
                Get
                    Return Math.Round(m_dDurationSeconds * 0.0166667, 1)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Appends one step by growing m_arrDirections by one slot. It then fills m_szInstructions
        ''' by stripping bold tags, closing div tags and &amp;amp;, and turning the first opening
        ''' div tag into a separator.
        ''' </summary>
        Public Sub AddDirection(ByVal objDirection As cDirectionResult)
            Dim iLen As Integer = 0

            If m_arrDirections Is Nothing Then
                iLen = 0
            Else
                iLen = m_arrDirections.Length
            End If

            ' An empty or Nothing array is ReDim'd to index 0, which gives one slot. Otherwise
            ' ReDim Preserve to index iLen adds one slot at the end, which the new step fills.
            If iLen = 0 Then
                ReDim m_arrDirections(iLen)
            Else
                ReDim Preserve m_arrDirections(iLen)
            End If

            Dim szVal As String = objDirection.m_szHTMLInstructions
            szVal = szVal.Replace("<b>", "")
            szVal = szVal.Replace("</b>", "")
            szVal = szVal.Replace("</div>", "")
            szVal = szVal.Replace("&amp;", "&")

            Dim lIndex As Integer
            ' Finds the first <div and copies characters up to and including the next >, giving
            ' the whole opening tag with its attributes. Replace then swaps every identical copy
            ' of that tag for Chr(3). Example: Turn left<div style="x">Destination on the right
            ' becomes Turn left, Chr(3), Destination on the right, because the closing </div> was
            ' already removed above.
            lIndex = szVal.IndexOf("<div")
            If lIndex > -1 Then
                Dim szTemp As String = String.Empty
                Dim c As Char
                For lIndex = lIndex To szVal.Length - 1
                    c = szVal(lIndex)
                    szTemp += c
                    If c = ">" Then
                        Exit For
                    End If
                Next lIndex
                If szTemp.Length > 0 Then
                    szVal = szVal.Replace(szTemp, Chr(3))
                End If
            End If

            ' Split gives one entry when there was no div and two or more when there was; the
            ' first entry is the main instruction.
            objDirection.m_szInstructions = szVal.Split(Chr(3))

            m_arrDirections(iLen) = objDirection
        End Sub

        ''' <summary>
        ''' Reads as an empty string rather than Nothing, so callers can test Length directly.
        ''' </summary>
        Public Property ErrorMessage As String
            Get
                If m_szError Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szError
                End If
            End Get
            Set(ByVal value As String)
                m_szError = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the status text from the reply, or empty when the reply had none or could not be
        ''' parsed.
        ''' </summary>
        Public Property Status As String
            Get
                If m_szStatus Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szStatus
                End If
            End Get
            Set(ByVal value As String)
                m_szStatus = value
            End Set
        End Property

        ''' <summary>
        ''' The same metre-to-mile conversion applied to the leg total: 16093 m gives 9.9997, shown
        ''' as 10.0.
        ''' </summary>
        Public ReadOnly Property TotalMiles As Double
            Get
                Return Math.Round(m_dTotalMeters * 0.000621371, 1)
            End Get
        End Property

        ''' <summary>
        ''' The same seconds-to-minutes conversion applied to the leg total: 3600 s gives 60.0.
        ''' </summary>
        Public ReadOnly Property TotalMins As Double
            Get
                Return Math.Round(m_dTotalSeconds * 0.0166667, 1)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Pulls a text value out of a directions node by a fixed drill-down. The named child is used
    ''' when present, otherwise the node itself. From there, the text of its first child's first
    ''' child is returned, or the first child's own text when that child has no children.
    ''' </summary>
    Private Shared Function GetNodeVal(ByVal objInspectNode As System.Xml.XmlNode, ByVal szfield As String) As String
        Dim ObjNode As System.Xml.XmlNode
        Dim objNodeChild As System.Xml.XmlNode

        ' Item returns the first child element with exactly this name, or Nothing.
        Dim objField As System.Xml.XmlElement = objInspectNode.Item(szfield)
        If Not (objField Is Nothing) Then
            ' Named child found. When its first child has children of its own, as in
            ' <distance><value>..</value></distance>, the grandchild's text is returned. When its
            ' first child is a text node, that text is returned.
            If (objField.HasChildNodes) Then
                ObjNode = objField.ChildNodes(0)
                If Not (ObjNode Is Nothing) Then
                    If (ObjNode.HasChildNodes) Then
                        objNodeChild = ObjNode.ChildNodes(0)
                        If Not (objNodeChild Is Nothing) Then
                            Return objNodeChild.Value
                        End If
                    Else
                        Return ObjNode.Value
                    End If
                End If
            Else
                ' Named child with no children at all. An XmlElement's Value is always Nothing, so
                ' this branch returns the element's outer markup.
                If Not (objField.Value Is Nothing) Then
                    Return objField.Value
                ElseIf Not (objField.OuterXml Is Nothing) Then
                    Return objField.OuterXml
                End If
            End If
        Else
            ' No child with that name. The same drill-down is applied to the inspected node
            ' itself, which is how a text-only element such as status yields its text.
            If (objInspectNode.HasChildNodes) Then
                ObjNode = objInspectNode.ChildNodes(0)
                If Not (ObjNode Is Nothing) Then
                    If (ObjNode.HasChildNodes) Then
                        objNodeChild = ObjNode.ChildNodes(0)
                        If Not (objNodeChild Is Nothing) Then
                            Return objNodeChild.Value
                        End If
                    Else
                        Return ObjNode.Value
                    End If
                End If
            Else
                If Not (objInspectNode.Value Is Nothing) Then
                    Return objInspectNode.Value
                ElseIf Not (objInspectNode.OuterXml Is Nothing) Then
                    Return objInspectNode.OuterXml
                End If
            End If
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Added to the X-Pos-Details header by SetTimeOut only when greater than 0.
    ''' </summary>
    Public Property Terminal As Integer
        Get
            Return m_iTerminal
        End Get
        Set(ByVal value As Integer)
            m_iTerminal = value
        End Set
    End Property

    ''' <summary>
    ''' First part of X-Pos-Details. Nothing reads as empty and is then left out of the header.
    ''' </summary>
    Public Property CompanyCode As String
        Get
            If m_szCompanyCode Is Nothing Then
                Return String.Empty
            Else
                Return m_szCompanyCode
            End If
        End Get
        Set(ByVal value As String)
            m_szCompanyCode = value
        End Set
    End Property

    ''' <summary>
    ''' Middle part of X-Pos-Details, left out when empty.
    ''' </summary>
    Public Property Location As String
        Get
            If m_szLocation Is Nothing Then
                Return String.Empty
            Else
                Return m_szLocation
            End If
        End Get
        Set(ByVal value As String)
            m_szLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Close and Dispose are tried separately, so a failure in one still attempts the other. ByRef
    ''' lets it clear the caller's variable, so a second call on the same variable does nothing.
    ''' </summary>
    Private Sub CloseDataStream(ByRef dataStream As Stream)
        If Not (dataStream Is Nothing) Then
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
    ''' Closing the response releases its connection. Like CloseDataStream, it ignores close errors
    ''' and clears the caller's variable. The verb methods call it even when no response was
    ''' obtained, in which case it does nothing.
    ''' </summary>
    Private Sub CloseChannels(ByRef resp As HttpWebResponse)
        If Not (resp Is Nothing) Then
            Try
                resp.Close()
            Catch ex As Exception
            End Try
            resp = Nothing
        End If
    End Sub

    ''' <summary>
    ''' First step of every request. It leaves m_objWebRequest either fully configured or Nothing
    ''' with objRet marked as an error, and callers check it before sending. Order: no-cache
    ''' headers, then Accept and Content-Type when non-empty, then SetTimeOut's timeouts, user agent
    ''' and X-Pos-Details. The caller's headers come next, then Content-Length for a body, then the
    ''' method.
    ''' </summary>
    Private Sub InitWebRequest(ByVal szURL As String, ByVal szAccept As String, ByVal szContentType As String, ByVal objHeader As cWebRequest.cHeaderInfo, ByVal byteArray() As Byte, ByVal szMethod As String, ByRef objRet As cWebRequestResult)
        Try
            ' Create throws for a malformed or unsupported URL, and CType fails when the scheme
            ' does not yield an HttpWebRequest; both land in the Catch.
            m_objWebRequest = CType(HttpWebRequest.Create(szURL), HttpWebRequest)
        Catch ex As Exception
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
            m_objWebRequest = Nothing

        End Try

        If Not (m_objWebRequest Is Nothing) Then
            If DisableRedirect Then
                m_objWebRequest.AllowAutoRedirect = False
            End If

            With m_objWebRequest
                Try
                    .Headers.Set("Pragma", "no-cache")
                    If Not (szAccept Is Nothing) AndAlso szAccept.Length > 0 Then
                        .Accept = szAccept
                    End If
                    If Not (szContentType Is Nothing) AndAlso szContentType.Length > 0 Then
                        .ContentType = szContentType
                    End If
                    SetTimeOut(m_objWebRequest)
                    .Headers.Set("Cache-Control", "no-store,no-cache")

                    ' Caller headers go in after the fixed ones. Headers.Add appends, so a caller
                    ' header with the same name as an existing one adds a second value rather than
                    ' replacing it.
                    If Not (objHeader Is Nothing) Then
                        objHeader.InitHeaders(m_objWebRequest)
                    End If

                    ' Content-Length must be set before GetRequestStream is opened. Callers that
                    ' send a body pass its bytes, while GET, DELETE and GetFile pass Nothing.
                    If Not (byteArray Is Nothing) Then
                        .ContentLength = byteArray.Length
                    End If

                    .Method = szMethod

                    If .Headers Is Nothing = False Then
                        For Each strKey As String In .Headers.AllKeys
                            Dim strValue As String = .Headers(strKey)
                        Next
                    End If

                Catch ex As Exception
                    ' A failure in any setter discards the whole request, so the caller sends
                    ' nothing.
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = ex.Message
                    m_objWebRequest = Nothing
                End Try
            End With
        End If

    End Sub

    ''' <summary>
    ''' Password-grant token call. It posts grant_type=password with the URL-encoded user name and
    ''' password as a form body. An Authorization Basic header built from app key and secret is
    ''' added only when both are non-empty. The result has m_bError False only when a non-empty
    ''' access_token came back, and m_szData holds the raw reply whenever a request was made.
    ''' </summary>
    Public Function GetOauthAccessToken(ByVal szURL As String, ByVal szUserName As String, ByVal szPassword As String, ByVal szAppKey As String, ByVal szAppSecret As String) As cGetOauthAccessTokenResult
        Dim objRet As New cGetOauthAccessTokenResult
        objRet.m_szError = String.Empty
        objRet.m_szToken = String.Empty
        objRet.m_szData = String.Empty

        If szURL.Length > 0 Then
            Dim objRes As cWebRequestResult
            Dim objHead As cHeaderInfo = Nothing

            If szAppKey.Length > 0 AndAlso szAppSecret.Length > 0 Then
                objHead = New cHeaderInfo
                objHead.AddHeader("Authorization", "Basic " & cUtilities.BaseEncode(szAppKey & ":" & szAppSecret))
            End If

            Dim szPostData As String = "grant_type=password"
            szPostData += "&username=" & cUtilities.UrlEncode2(szUserName)
            szPostData += "&password=" & cUtilities.UrlEncode2(szPassword)
            ' Captured before the request, so the expiry counts from send time: expires_in of 3600
            ' gives an expiry one hour after the call began.
            Dim dtNow As DateTime = DateTime.Now
            objRes = DoPostRequest(szURL, objHead, szPostData, "application/x-www-form-urlencoded", String.Empty)
            objRet.m_szData = objRes.m_szData

            If objRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
                Dim objSimpleRead As cSimpleJSONRead
                Dim objRec As cSimpleJSONRead.cFieldRec
                Dim lSecs As Long

                If objRes.m_szData.Length > 0 Then
                    objSimpleRead = New cSimpleJSONRead(objRes.m_szData)
                    objRec = objSimpleRead.GetValue("access_token")
                    If Not (objRec Is Nothing) Then
                        objRet.m_szToken = objRec.StringValue
                    End If
                    objRec = objSimpleRead.GetValue("expires_in")
                    If Not (objRec Is Nothing) Then
                        ' A missing or non-positive expires_in leaves m_dtExpireDate at the
                        ' default DateTime value.
                        lSecs = objRec.LongValue
                        If lSecs > 0 Then
                            objRet.m_dtExpireDate = dtNow.AddSeconds(lSecs)
                        End If
                    End If

                    ' A successful request without a token is still an error for the caller.
                    If objRet.m_szToken.Length = 0 Then
                        objRet.m_bError = True
                        objRet.m_szError = cUsrTxt.Txt("No Token")
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = cUsrTxt.Txt("No Response")
                End If
            Else
                ' Failed To Get Token
                objRet.m_bError = True
                ' On failure, m_szError holds the response body read by HandleResponse. When
                ' GetString returns a non-empty value for error, that value replaces it, so
                ' {"error":"invalid_grant"} gives invalid_grant; otherwise the raw text stays.
                objRet.m_szError = objRes.m_szError
                If objRet.m_szError Is Nothing = False AndAlso objRet.m_szError.Length Then
                    Dim srI As New cSimpleJSONRead(objRet.m_szError)
                    objRet.m_szError = srI.GetString("error")
                    If objRet.m_szError Is Nothing OrElse objRet.m_szError.Length = 0 Then
                        objRet.m_szError = objRes.m_szError
                    End If
                End If
            End If

        Else
            ' An empty URL is reported without any network call; the message goes through
            ' cUsrTxt.Txt like the other texts here.
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No URL Configured")
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' m_dtExpireDate is only set when the server sent a positive expires_in.
    ''' </summary>
    Public Class cGetOauthAccessTokenResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szToken As String
        Public m_dtExpireDate As DateTime
        Public m_szData As String

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' One entry parsed by GetFiles. m_szFileName is taken from the link target, and m_dtDateTime
    ''' combines the listed date and time.
    ''' </summary>
    Public Class cFileInfo
        Public m_szFileName As String
        Public m_lSize As Long
        Public m_dtDateTime As Date

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' m_arrFiles stays Nothing when the listing holds no parseable entry with a positive size.
    ''' </summary>
    Public Class cGetFilesResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrFiles() As cFileInfo

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Parses an HTML directory listing shaped like the sample below. Each entry is the text before
    ''' a "&lt;br&gt;", or before "&lt;/p&gt;" for the last one. The layout is fixed-width: date,
    ''' two spaces, a two-digit hour, ":", minutes, AM/PM, size, then the link.
    ''' </summary>
    Public Function GetFiles(ByVal szURL As String) As cGetFilesResult
        Dim objRét As New cGetFilesResult
        Dim objRes As cWebRequestResult

        objRes = DoGETRequest(szURL, Nothing, "", "")
        If objRes.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
            ' An empty body is treated as an empty listing, not as an error.
            If objRes.m_szData.Length > 0 Then
                '<html>
                '<body>
                '<p>05/01/2013  09:19 AM&nbsp;&nbsp;&nbsp;37,505 <A HREF="menu.txt">menu.txt</A>
                '<br>04/29/2013  06:10 PM           372,728 <A HREF="menu.xml">menu.xml</A>
                '<br>04/26/2013  12:45 PM             1,970 <A HREF="terms.txt">terms.txt</A>
                '<br>04/30/2013  12:01 PM            70,494 <A HREF="termsxml">termsxml</A>
                '<br>05/01/2013  11:04 AM             4,810 <A HREF="ver.txt">ver.txt</A>
                '</p>
                '</body>
                '</html>
                Dim szWork As String = objRes.m_szData.Replace(vbLf, "")
                ' Line breaks are removed so the marker search and the fixed offsets below work on
                ' one continuous string.
                szWork = szWork.Replace(vbCr, "")
                Dim lIndex As Integer = 0
                Dim szLine As String
                Dim szDate As String
                Dim szTime As String
                Dim szSize As String
                Dim szFile As String
                Dim lI As Integer
                Dim szPos As Integer
                Dim objInfo As cFileInfo

                ' Each pass takes the text before the next <br>, or before </p> once no <br>
                ' remains, as one entry, then cuts the work string after that marker. The loop
                ' ends when neither marker is left, which sets lIndex to -1. The first entry still
                ' carries the leading html, body and p tags.
                Do While lIndex >= 0
                    lIndex = szWork.IndexOf("<br>")
                    If lIndex = -1 Then
                        lIndex = szWork.IndexOf("</p>")
                    End If
                    If lIndex > -1 Then
                        ' Mid is 1-based and lIndex 0-based, so Mid(szWork, 1, lIndex) is exactly
                        ' the lIndex characters before the marker. A marker at position 0 yields
                        ' an empty entry, which is skipped.
                        szLine = Mid(szWork, 1, lIndex)
                        If szLine.Length > 0 Then
                            szDate = String.Empty
                            szTime = String.Empty
                            szSize = String.Empty
                            szFile = String.Empty

                            '* Get Time
                            lI = szLine.IndexOf(":")
                            ' Offsets hang off the first colon, the one in the time. With the
                            ' colon at 0-based lI, Mid(szLine, lI - 2, 9) starts three characters
                            ' earlier, on the space before the two-digit hour, and covers " hh:mm
                            ' AM". The date is everything up to lI - 4, and the size text starts
                            ' at lI + 6, just after AM or PM.
                            If lI > -1 Then
                                szTime = Mid(szLine, lI - 2, 9)
                                szDate = Mid(szLine, 1, lI - 3)
                                szSize = Mid(szLine, lI + 7)
                                szPos = szSize.IndexOf("<")
                                ' Keeps the characters before the one that precedes the link's <,
                                ' leaving the size with its padding, which Trim then removes.
                                If szPos > -1 Then
                                    szSize = Mid(szSize, 1, szPos - 1)
                                End If
                                szTime = Trim(szTime)
                                szDate = Trim(szDate)
                                szSize = Trim(szSize)

                                lI = szLine.IndexOf("<A HREF=")
                                ' <A HREF=" is 9 characters, so Mid at lI + 10 starts on the file
                                ' name. Cutting at the "> that follows keeps only the name: <A
                                ' HREF="ver.txt">ver.txt</A> gives ver.txt.
                                If lI > -1 Then
                                    szFile = Mid(szLine, lI + 10)
                                    szPos = szFile.IndexOf(""">")
                                    If szPos > -1 Then
                                        szFile = Mid(szFile, 1, szPos)
                                    End If
                                End If

                            End If

                            ' Entries without a time are ignored. Entries whose size text does not
                            ' convert to a positive number are dropped as well, so zero-byte files
                            ' never appear in the result.
                            If szTime.Length > 0 AndAlso szWork.Length > 0 Then
                                Dim lSize As Long = cUtilities.StringToLong(szSize)
                                If lSize > 0 Then
                                    objInfo = New cFileInfo
                                    ' The date text goes through
                                    ' cUtilities.StringToDate_USFormatString, and StringToTime
                                    ' merges the time onto that date.
                                    Dim dtDate As Date = cUtilities.StringToDate_USFormatString(szDate)
                                    Dim iYear As Integer = dtDate.Year
                                    objInfo.m_dtDateTime = cUtilities.StringToTime(dtDate, szTime)
                                    objInfo.m_lSize = lSize
                                    objInfo.m_szFileName = EposDatabase.cUtilities.GetFileName(szFile)

                                    Dim iIndex As Integer
                                    If objRét.m_arrFiles Is Nothing Then
                                        iIndex = 0
                                    Else
                                        iIndex = objRét.m_arrFiles.Length
                                    End If

                                    ' Grows the array by one slot per kept entry. ReDim Preserve
                                    ' on a Nothing array simply creates it, so index 0 is filled
                                    ' first.
                                    ReDim Preserve objRét.m_arrFiles(iIndex)
                                    objRét.m_arrFiles(iIndex) = objInfo
                                End If
                            End If

                        End If

                        ' lIndex is 0-based, so Mid(.., lIndex + 5) resumes just past the
                        ' 4-character "<br>" or "</p>".
                        szWork = Mid(szWork, lIndex + 5)

                    End If
                Loop

            Else
                ' No Files
                ' Do Nothing
            End If

        Else
            ' A failed listing request passes its message through unchanged.
            objRét.m_bError = True
            objRét.m_szError = objRes.m_szError
        End If


        Return objRét
    End Function

    ''' <summary>
    ''' POST with a UTF-8 body through the shared pipeline. It then trims an HTML error page to its
    ''' text, records the elapsed seconds and handles a 301 itself. A Location on the same scheme,
    ''' host and port is posted to again with the same headers and body; any other origin becomes an
    ''' error naming the new URL, and a 301 without a Location is an error too.
    ''' </summary>
    Public Function DoPostRequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, ByVal szAccept As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim byteArray() As Byte = Nothing

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        ' A Nothing body leaves byteArray Nothing, so no Content-Length is set and SendDataStream
        ' opens and closes the request stream without writing.
        If Not (szDataToPost Is Nothing) Then
            byteArray = UTF8Encoding.UTF8.GetBytes(szDataToPost)
        End If
        ' Timing starts before InitWebRequest, so m_dSeconds includes setup, the fixed 500 ms
        ' pause in HandleResponse and reading the body.
        Dim dtStartTime As DateTime = DateTime.Now

        InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "POST", objRet)

        ' HandleResponseStream and HandleResponseHeaders skip their work after an earlier failure
        ' because they check the error code or the response. HandleResponse still calls
        ' GetResponse after a failed send.
        If Not (m_objWebRequest Is Nothing) Then
            SendDataStream(byteArray, objRet)
            HandleResponse(objResponse, objRet)
            HandleResponseStream(objResponse, objRet)
            HandleResponseHeaders(objResponse, objRet)
        End If

        CloseChannels(objResponse)

        DecodeXMLError(objRet)

        objRet.m_dSeconds = GetDuration(dtStartTime)

        ' A 301 leaves the body read and the headers copied, so Location is looked up in
        ' m_objResponseHeaders. The recursive call returns a fresh result that replaces this one.
        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently AndAlso Not (objRet.m_objResponseHeaders Is Nothing) Then
            Dim objHead As cWebRequest.cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")
            If Not (objHead Is Nothing) Then
                ' Redo
                If IsSameOrigin(sURL, objHead.HeaderValue) Then
                    objRet = DoPostRequest(objHead.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept)
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved To Another Host: " & objHead.HeaderValue
                End If
            Else
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = "URL Moved But No Location"
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Reduces an HTML error page in m_szError to its readable text. The first form is an
    ''' upper-case &lt;BODY&gt; tag, whose content up to &lt;/BODY&gt;, or to the end, is kept after
    ''' line breaks are removed. The second form, tried only when no &lt;BODY&gt; was found, keeps
    ''' the text inside the first &lt;p xmlns=""&gt;, so &lt;html&gt;&lt;body&gt;&lt;p
    ''' xmlns=""&gt;Bad input.&lt;/p&gt;&lt;/body&gt;&lt;/html&gt; becomes Bad input. Other messages
    ''' are left unchanged.
    ''' </summary>
    Private Sub DecodeXMLError(ByRef objRet As cWebRequestResult)
        If Not (objRet.m_szError Is Nothing) AndAlso objRet.m_szError.Length > 0 Then
            ' <html><body><p xmlns="">XML file does not match the schema.</p></body></html>
            Dim lI As Integer = objRet.m_szError.IndexOf("<BODY>")
            If lI > -1 Then
                objRet.m_szError = objRet.m_szError.Replace(vbLf, "")
                objRet.m_szError = objRet.m_szError.Replace(vbCr, "")
                ' Searched again because removing line breaks shifts the index. Mid at lI + 7
                ' starts right after the six-character tag, since Mid counts from 1.
                lI = objRet.m_szError.IndexOf("<BODY>")
                Dim szWork As String = Mid(objRet.m_szError, lI + 7)
                lI = szWork.IndexOf("</BODY>")
                If lI = -1 Then
                    lI = szWork.Length
                End If
                objRet.m_szError = Mid(szWork, 1, lI)
            End If

            ' lI can only still be -1 here when no <BODY> tag was found; after the branch above it
            ' holds a position or the work string's length.
            If lI = -1 Then
                Dim szH As String = objRet.m_szError
                szH = szH.Replace(vbLf, "")
                szH = szH.Replace(vbCr, "")
                lI = szH.IndexOf("<p xmlns="""">")
                If lI > -1 Then
                    Dim szX As String = Mid(szH, lI + "<p xmlns="""">".Length + 1)
                    lI = szX.IndexOf("</p>")
                    objRet.m_szError = Mid(szX, 1, lI)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each byte above 127 decodes to ?, so non-ASCII text survives only through the UTF-8 variant
    ''' below.
    ''' </summary>
    Public Function ConvertByteArrayToString(ByVal arrBytes As Array) As String
        If Not (arrBytes Is Nothing) Then
            Return (New ASCIIEncoding).GetString(arrBytes, 0, arrBytes.Length)
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Chosen by HandleResponseStream when the response's Content-Type names charset=utf-8.
    ''' </summary>
    Public Function ConvertByteArrayToString_UTF8(ByVal arrBytes As Array) As String
        If Not (arrBytes Is Nothing) Then
            Return (New UTF8Encoding).GetString(arrBytes, 0, arrBytes.Length)
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Same pipeline and 301 rule as DoPostRequest, using the PUT method. The body is encoded
    ''' unconditionally, so szDataToPost must not be Nothing here.
    ''' </summary>
    Public Function DoPUTRequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, ByVal szAccept As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim byteArray() As Byte = UTF8Encoding.UTF8.GetBytes(szDataToPost)
        Dim dtStartTime As DateTime = DateTime.Now

        objRet.m_szData = String.Empty
        objRet.m_szError = String.Empty
        objRet.m_objHeaders = objHeaderInfo

        InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "PUT", objRet)

        If Not (m_objWebRequest Is Nothing) Then
            SendDataStream(byteArray, objRet)
            HandleResponse(objResponse, objRet)
            HandleResponseStream(objResponse, objRet)
            HandleResponseHeaders(objResponse, objRet)
        End If

        CloseChannels(objResponse)

        DecodeXMLError(objRet)

        objRet.m_dSeconds = GetDuration(dtStartTime)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently AndAlso Not (objRet.m_objResponseHeaders Is Nothing) Then
            Dim objHead As cWebRequest.cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")
            If Not (objHead Is Nothing) Then
                ' Redo
                If IsSameOrigin(sURL, objHead.HeaderValue) Then
                    objRet = DoPUTRequest(objHead.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept)
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved To Another Host: " & objHead.HeaderValue
                End If
            Else
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = "URL Moved But No Location"
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Same pipeline and 301 rule as DoPostRequest, using the PATCH method, with the same
    ''' requirement that szDataToPost is not Nothing.
    ''' </summary>
    Public Function DoPATCHRequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, ByVal szAccept As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim byteArray() As Byte = UTF8Encoding.UTF8.GetBytes(szDataToPost)
        Dim dtStartTime As DateTime = DateTime.Now

        objRet.m_szData = String.Empty
        objRet.m_szError = String.Empty
        objRet.m_objHeaders = objHeaderInfo

        InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "PATCH", objRet)

        If Not (m_objWebRequest Is Nothing) Then
            SendDataStream(byteArray, objRet)
            HandleResponse(objResponse, objRet)
            HandleResponseStream(objResponse, objRet)
            HandleResponseHeaders(objResponse, objRet)
        End If

        CloseChannels(objResponse)

        DecodeXMLError(objRet)

        objRet.m_dSeconds = GetDuration(dtStartTime)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently AndAlso Not (objRet.m_objResponseHeaders Is Nothing) Then
            Dim objHead As cWebRequest.cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")
            If Not (objHead Is Nothing) Then
                ' Redo
                If IsSameOrigin(sURL, objHead.HeaderValue) Then
                    objRet = DoPATCHRequest(objHead.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept)
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved To Another Host: " & objHead.HeaderValue
                End If
            Else
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = "URL Moved But No Location"
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Reads never go below 10: a stored 0 or 5 reads as 10, and 30 reads as 30. SetTimeOut applies
    ''' this value in milliseconds to both Timeout and ReadWriteTimeout.
    ''' </summary>
    Public Property TimeOutSeconds As Integer
        Get
            If m_iTimeoutSeconds < 10 Then
                Return 10
            Else
                Return m_iTimeoutSeconds
            End If
        End Get
        Set(ByVal value As Integer)
            m_iTimeoutSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' When no explicit value is set, a fixed prefix plus gblOptions.szVersionString is used. When
    ''' that version is missing the result is empty, and SetTimeOut then leaves the request's user
    ''' agent unset.
    ''' </summary>
    Public Property UserAgent As String
        Get
            If m_szUserAgent Is Nothing Then
                If Not (gblOptions.szVersionString Is Nothing) AndAlso gblOptions.szVersionString.Length Then
                    Return "PosLink " & gblOptions.szVersionString
                Else
                    Return String.Empty
                End If
            Else
                Return m_szUserAgent
            End If
        End Get
        Set(ByVal value As String)
            m_szUserAgent = value
        End Set
    End Property

    ''' <summary>
    ''' Besides both timeouts, it also applies the user agent and the X-Pos-Details identification
    ''' header. Each setter is wrapped on its own, so one rejected value does not stop the rest.
    ''' </summary>
    Private Sub SetTimeOut(ByRef objReq As HttpWebRequest)
        If Not (objReq Is Nothing) Then
            ' TimeOutSeconds is at least 10, so this test always passes and both timeouts get at
            ' least 10000 ms; 30 seconds becomes 30000.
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

            ' HTTP_USER_AGENT
            If UserAgent.Length Then
                Try
                    objReq.UserAgent = UserAgent
                Catch ex As Exception
                End Try
            End If

            ' Joins the non-empty parts with : in the fixed order company, location, terminal,
            ' adding a separator only when something precedes. Company ABC, no location and
            ' terminal 3 give ABC:3, and all parts empty means no header is added.
            Dim szID As String = String.Empty

            If CompanyCode.Length Then
                If szID.Length Then
                    szID += ":"
                End If
                szID += CompanyCode
            End If

            If Location.Length Then
                If szID.Length Then
                    szID += ":"
                End If
                szID += Location
            End If

            If Terminal > 0 Then
                If szID.Length Then
                    szID += ":"
                End If
                szID += CStr(Terminal)
            End If

            If szID.Length Then
                Try
                    objReq.Headers.Add("X-Pos-Details", szID)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Downloads szURL plus szFileOnServer into szLocalPath plus szToLocalFile, using the server
    ''' name when the target is empty. The old local file is deleted first, and an error is returned
    ''' if that fails. Up to five GET attempts run until one gets a response, and the body is then
    ''' streamed to disk in 4 KB chunks. Any error recorded at the end deletes the local file.
    ''' </summary>
    Public Function GetFile(ByVal szURL As String, ByVal szFileOnServer As String, ByVal szLocalPath As String, ByVal lblText As Label, ByVal szToLocalFile As String) As cWebRequestResult
        Dim objRet As cWebRequestResult = New cWebRequestResult()
        objRet.m_szError = String.Empty
        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError

        If szToLocalFile = String.Empty Then
            szToLocalFile = szFileOnServer
        End If

        ' Adds a trailing backslash so the file name can be appended directly; the URL gets a
        ' trailing / below for the same reason.
        If Mid(szLocalPath, szLocalPath.Length, 1) <> "\" Then
            szLocalPath += "\"
        End If


        If cUtilities.DeleteFile(szLocalPath & szToLocalFile) = False Then
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = "Cannot Delete File: " & szLocalPath & szToLocalFile
            Return objRet
        End If

        Dim objResp As HttpWebResponse = Nothing
        Dim objStream As Stream = Nothing
        Dim lBytesDownloaded As Long = 0
        Dim lSize As Long = 0
        Dim objProxy As WebProxy = Nothing
        Dim wr As Net.HttpWebRequest
        Dim i As Integer

        If szURL.EndsWith("/") = False Then
            szURL += "/"
        End If

        ' Each attempt builds a new request and includes HandleResponse's 500 ms pause plus the
        ' 500 ms sleep below. objRet keeps the last attempt's error until a response arrives, when
        ' it is reset, so a success on the third attempt returns no error.
        For i = 1 To 5
            InitWebRequest(szURL & szFileOnServer, String.Empty, String.Empty, Nothing, Nothing, "GET", objRet)


            If Not (m_objWebRequest Is Nothing) Then
                If Not (objProxy Is Nothing) Then
                    wr = m_objWebRequest
                    wr.Proxy = objProxy
                End If

                HandleResponse(objResp, objRet)
            End If

            If Not (objResp Is Nothing) Then
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError
                objRet.m_szError = String.Empty
                Exit For
            End If

            System.Threading.Thread.Sleep(500)
        Next

        If Not (objResp Is Nothing) Then
            Try
                objStream = objResp.GetResponseStream()
            Catch ex As Exception
                objStream = Nothing
            End Try

            If Not (objStream Is Nothing) Then
                Try
                    ' ContentLength is -1 when the server sends no length. A value of 0 or less
                    ' turns off both the early stop and the size check below, so reading continues
                    ' until the stream ends.
                    lSize = objResp.ContentLength
                Catch ex As Exception
                    lSize = 0
                End Try

                Dim arrBytes(4095) As Byte
                Dim lCount As Integer
                Dim objFile As FileStream

                Try
                    ' FileMode.Create creates the file or truncates an existing one.
                    objFile = New FileStream(szLocalPath & szToLocalFile, FileMode.Create)
                Catch ex As Exception
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = ex.Message
                    objFile = Nothing
                End Try

                If Not (objFile Is Nothing) Then

                    lCount = 1
                    ' lCount starts at 1 so the loop is entered. A read error sets -1 and the end
                    ' of the stream gives 0, and either one ends the loop.
                    While (lCount > 0)
                        Try
                            lCount = objStream.Read(arrBytes, 0, arrBytes.Length)
                        Catch ex As Exception
                            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                            objRet.m_szError = ex.Message
                            lCount = -1
                        End Try
                        If lCount > 0 Then
                            Try
                                objFile.Write(arrBytes, 0, lCount)
                                lBytesDownloaded += lCount

                            Catch ex As Exception
                                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                                objRet.m_szError = ex.Message
                                Exit While
                            End Try
                        End If

                        ' Stops once the advertised length has arrived, without waiting for the
                        ' stream to report its end.
                        If lSize > 0 AndAlso lBytesDownloaded >= lSize Then
                            ' Got It All
                            Exit While
                        End If
                    End While

                    objFile.Close()
                End If

                ' Example: an advertised length of 372728 with only 300000 bytes written marks the
                ' download as failed. A specific read or write message already in m_szError is
                ' kept instead of the generic text.
                If lSize > 0 AndAlso lSize <> lBytesDownloaded Then

                    ' Failed Size 
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    If objRet.m_szError.Length = 0 Then
                        objRet.m_szError = "Failed To Download File"
                    End If

                End If

                If Not (objFile Is Nothing) Then
                    objFile.Dispose()
                    objFile = Nothing
                End If

                CloseDataStream(objStream)
            End If

            ' DecodeXMLError runs only on this path. When no attempt produced a response,
            ' m_szError keeps the raw text from the last attempt.
            CloseChannels(objResp)

            DecodeXMLError(objRet)
        End If

        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            ' Also covers a file that failed to open, read or write, so no partial download is
            ' left behind when DeleteFile succeeds.
            cUtilities.DeleteFile(szLocalPath & szToLocalFile)
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Also called from worker threads. When the control belongs to another thread, it re-invokes
    ''' itself through the control's Invoke so the UI thread does the update. A value of 0 starts a
    ''' new transfer: the range is set to 0 to 100 and the bar is shown. Errors from Invoke, such as
    ''' on a disposed control, are swallowed.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal objControl As System.Windows.Forms.ProgressBar, ByVal iVal As Integer)

        If Not (objControl Is Nothing) Then
            If objControl.InvokeRequired Then
                Dim objDel As DelegateUpdateProgressBar = New DelegateUpdateProgressBar(AddressOf UpdateProgressBar)
                Try
                    objControl.Invoke(objDel, objControl, iVal)
                Catch ex As Exception
                End Try
            Else
                If iVal = 0 Then
                    objControl.Maximum = 100
                    objControl.Minimum = 0
                    objControl.Visible = True
                End If
                objControl.Value = iVal
                objControl.Update()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only when no error is recorded and a response exists. A response obtained through a
    ''' WebException never gets here, because resp stays Nothing. It reads in 6 KB chunks appended
    ''' to m_arrBytes while updating progress, then decodes all the bytes once into m_szData.
    ''' </summary>
    Private Sub HandleResponseStream(ByRef resp As HttpWebResponse, ByRef objRet As cWebRequestResult)

        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError AndAlso Not (resp Is Nothing) Then
            Dim l As Long
            ' Status code of a successful response; HandleResponse sets it on the error path.
            objRet.m_iStatusCode = resp.StatusCode

            Dim objStream As Stream = Nothing
            UpdateProgressBar(ProgressBar, 0)

            Try
                objStream = resp.GetResponseStream
            Catch ex As Exception
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
                objStream = Nothing
            End Try

            If Not (objStream Is Nothing) Then
                Dim lSize As Long = resp.ContentLength
                Dim arrBytes(6 * 1024 - 1) As Byte
                Dim lCount As Integer = 0


                Dim bUTF8 As Boolean = False
                ' A lower-cased substring test, so text/xml; charset=UTF-8 counts as UTF-8, while
                ' any other charset falls back to ASCII decoding.
                If Not (resp.ContentType Is Nothing) AndAlso resp.ContentType.ToLower.IndexOf("charset=utf-8") > -1 Then
                    bUTF8 = True
                End If


                Try
                    lCount = objStream.Read(arrBytes, 0, arrBytes.Length)
                Catch ex As Exception
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = ex.Message
                    lCount = 0
                End Try
                While lCount > 0
                    l += lCount
                    If lSize > 0 Then
                        ' Percentage of ContentLength received, capped at 100: 6144 of 12288 bytes
                        ' gives 50. When the server sends no length, the bar stays at 0.
                        UpdateProgressBar(ProgressBar, CInt(Math.Min(l / lSize * 100, 100)))
                    End If

                    ' Only the lCount bytes actually read are appended, not the whole buffer.
                    AddToArray(arrBytes, objRet.m_arrBytes, lCount)

                    Try
                        lCount = objStream.Read(arrBytes, 0, arrBytes.Length)
                    Catch ex As Exception
                        lCount = 0
                        ' A failure mid-body drops everything read so far, so m_szData ends up
                        ' empty rather than holding a truncated body.
                        objRet.m_arrBytes = Nothing
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        objRet.m_szError = ex.Message
                    End Try
                End While

                If bUTF8 Then
                    objRet.m_szData = ConvertByteArrayToString_UTF8(objRet.m_arrBytes)
                Else
                    objRet.m_szData = ConvertByteArrayToString(objRet.m_arrBytes)
                End If


            End If
            CloseDataStream(objStream)

        End If
    End Sub

    ''' <summary>
    ''' Opening the request stream is where a request with a body connects, so connection and TLS
    ''' failures surface here. They are marked as web exceptions and classified by SetErrorVars. A
    ''' later write failure is marked the same way but is not classified.
    ''' </summary>
    Private Sub SendDataStream(ByVal byteArray() As Byte, ByRef objRet As cWebRequestResult)
        Dim objStream As Stream = Nothing

        Try
            objStream = m_objWebRequest.GetRequestStream
        Catch ex As Exception
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_bWebException = True
            objRet.m_szError = ex.Message
            SetErrorVars(objRet)
            objStream = Nothing
        End Try

        If Not (objStream Is Nothing) Then
            Try
                If Not (byteArray Is Nothing) Then
                    objStream.Write(byteArray, 0, byteArray.Length)
                End If
            Catch ex As Exception
                objRet.m_bWebException = True
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
            End Try
            CloseDataStream(objStream)
        End If
    End Sub

    ''' <summary>
    ''' Each call waits 500 ms before GetResponse, adding half a second to every request. On
    ''' success, resp holds the open response for the later steps, and the caller closes it. A
    ''' WebException carrying an HTTP response records its status code and reads the body into
    ''' m_szError, which is why later code parses m_szError as HTML or JSON. Without an HTTP
    ''' response, the exception message and any inner message are joined.
    ''' </summary>
    Private Sub HandleResponse(ByRef resp As HttpWebResponse, ByRef objRet As cWebRequestResult)
        If Not (m_objWebRequest Is Nothing) Then
            Threading.Thread.Sleep(500)
            Try
                resp = CType(m_objWebRequest.GetResponse, HttpWebResponse)


            Catch ex As WebException
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                ' Using disposes the error response once its body has been read.
                Using objWebResponse As WebResponse = ex.Response
                    Dim objHTTP As HttpWebResponse

                    Try
                        objHTTP = CType(objWebResponse, HttpWebResponse)
                    Catch ex3 As Exception
                        objHTTP = Nothing
                    End Try

                    If Not (objHTTP Is Nothing) Then
                        objRet.m_iStatusCode = objHTTP.StatusCode

                        Dim objStream As Stream

                        Try
                            objStream = objWebResponse.GetResponseStream
                        Catch ex2 As Exception
                            objStream = Nothing
                        End Try

                        If Not (objStream Is Nothing) Then
                            Dim objRead As StreamReader = Nothing

                            Try
                                objRead = New StreamReader(objStream)
                            Catch ex2 As Exception
                                objRead = Nothing
                            End Try

                            If Not (objRead Is Nothing) Then
                                Try
                                    objRet.m_szError = objRead.ReadToEnd
                                Catch ex2 As Exception
                                    objRet.m_szError = String.Empty
                                End Try

                                cUtilities.CloseStreamReader(objRead)
                            End If
                            Try
                                objStream.Close()
                                objStream.Dispose()
                            Catch ex2 As Exception
                            End Try
                            objStream = Nothing
                        End If
                    Else
                        objRet.m_szError = ex.Message
                        If Not (ex.InnerException Is Nothing) Then
                            If Not (ex.InnerException.Message Is Nothing) Then
                                objRet.m_szError += " " & ex.InnerException.Message
                            End If
                        End If

                    End If
                End Using

                ' An error body that was empty or unreadable falls back to the exception message,
                ' so m_szError is never left empty after a WebException.
                If Not (objRet.m_szError Is Nothing) Then
                    If objRet.m_szError.Length = 0 Then
                        objRet.m_szError = ex.Message
                    End If
                Else
                    objRet.m_szError = ex.Message
                End If


            Catch ex As Exception
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
            End Try

        End If
        ' Called on every path; it does nothing unless an error is recorded.
        SetErrorVars(objRet)
    End Sub

    ''' <summary>
    ''' Classifies an error by substrings of the framework's messages. Connection refused sets
    ''' m_bConnectError; send or receive failures on a closed connection set m_bTLSError and call
    ''' cHttpsCerts.HandleTLS. A timeout sets m_bTimeOut, a trust failure sets m_bSSLError and calls
    ''' cHttpsCerts.HandleCert, and Unsupported Media Type sets m_bUnsupportedContentType. m_szError
    ''' must not be Nothing when this runs.
    ''' </summary>
    Private Sub SetErrorVars(ByRef objRet As cWebRequestResult)
        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            If objRet.m_szError.IndexOf("Unable to connect to the remote server") > -1 Then
                ' Retry Recovery System
                objRet.m_bConnectError = True
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send") > -1 Then
                ' Retry Recovery System
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            ' The checks are independent. These longer send messages also contain the shorter send
            ' text tested above, so one such message sets the flag and calls HandleTLS twice.
            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send. Unable to read data from the transport connection: An existing connection was forcibly closed by the remote host") > -1 Then
                ' Retry Recovery System
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a send. Authentication failed because the remote party has closed the transport stream") > -1 Then
                ' Retry Recovery System
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The underlying connection was closed: An unexpected error occurred on a receive. The client and server cannot communicate, because they do not possess a common algorithm") > -1 Then
                ' Retry Recovery System
                objRet.m_bTLSError = True
                cHttpsCerts.HandleTLS()
            End If

            If objRet.m_szError.IndexOf("The operation has timed out") > -1 Then
                objRet.m_bTimeOut = True
            End If

            If objRet.m_szError.IndexOf("Could not establish trust relationship for the SSL/TLS secure channel") > -1 Then
                objRet.m_bSSLError = True
                cHttpsCerts.HandleCert()
            End If

            If objRet.m_szError.IndexOf("Unsupported Media Type") > -1 Then
                objRet.m_bUnsupportedContentType = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Copies every header of a successful response into m_objResponseHeaders, where the verb
    ''' methods look up Location on a 301. The collection is created at the first header, so it
    ''' stays Nothing without a response. It also extracts the charset parameter from Content-Type
    ''' into m_szResponseContent: text/html; charset=utf-8 gives utf-8. HandleResponseStream has
    ''' already chosen its decoding by then and does not use this value.
    ''' </summary>
    Private Sub HandleResponseHeaders(ByVal resp As HttpWebResponse, ByRef objRet As cWebRequestResult)

        objRet.m_szResponseContent = String.Empty

        If Not (resp Is Nothing) AndAlso Not (resp.Headers Is Nothing) Then

            'Loop through the collection and get a key/Values for each of the rows in Headers collection.
            Dim szKey As String
            Dim szVal As String
            Dim arrWork() As String
            Dim arrCon() As String
            Dim str As String
            Dim szCon As String
            For Each szKey In resp.Headers.Keys

                If objRet.m_objResponseHeaders Is Nothing Then
                    objRet.m_objResponseHeaders = New cHeaderInfo
                End If

                szVal = resp.Headers.Item(szKey)
                objRet.m_objResponseHeaders.AddHeader(szKey, szVal)

                If szKey = "Content-Type" Then
                    ' Each ;-separated part is trimmed and split on =, and only name=value pairs
                    ' named exactly charset are used.
                    arrWork = szVal.Split(";"c)
                    If Not (arrWork Is Nothing) Then
                        For Each str In arrWork
                            szCon = Trim(str)
                            arrCon = szCon.Split("="c)

                            If Not (arrCon Is Nothing) AndAlso arrCon.Length = 2 Then
                                Select Case arrCon(0)
                                    Case "charset"
                                        objRet.m_szResponseContent = arrCon(1)
                                End Select
                            End If

                        Next
                    End If
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' GET through the shared pipeline. szContent is handed to InitWebRequest as the Content-Type,
    ''' not as a body. On a 301 the new Location is always followed: with the caller's headers on
    ''' the same origin, and without any caller headers on another origin, so a value such as
    ''' Authorization is not carried to a different host.
    ''' </summary>
    Public Function DoGETRequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szContent As String, ByVal szAccept As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim dtStartTime As DateTime = DateTime.Now

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo

        InitWebRequest(sURL, szAccept, szContent, objHeaderInfo, Nothing, "GET", objRet)

        If Not (m_objWebRequest Is Nothing) Then
            HandleResponse(objResponse, objRet)
            HandleResponseStream(objResponse, objRet)
            HandleResponseHeaders(objResponse, objRet)
        End If

        CloseChannels(objResponse)
        DecodeXMLError(objRet)

        objRet.m_dSeconds = GetDuration(dtStartTime)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently AndAlso Not (objRet.m_objResponseHeaders Is Nothing) Then
            Dim objHead As cWebRequest.cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")
            If Not (objHead Is Nothing) Then
                ' Redo
                If IsSameOrigin(sURL, objHead.HeaderValue) Then
                    objRet = DoGETRequest(objHead.HeaderValue, objHeaderInfo, szContent, szAccept)
                Else
                    objRet = DoGETRequest(objHead.HeaderValue, Nothing, szContent, szAccept)
                End If
            Else
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = "URL Moved But No Location"
            End If
        End If

        Return objRet
    End Function


    ''' <summary>
    ''' Same flow and 301 rule as DoGETRequest, using the DELETE method.
    ''' </summary>
    Public Function DoDELETERequest(ByVal sURL As String, ByVal objHeaderInfo As cWebRequest.cHeaderInfo, ByVal szContent As String, ByVal szAccept As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim dtStartTime As DateTime = DateTime.Now

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo

        InitWebRequest(sURL, szAccept, szContent, objHeaderInfo, Nothing, "DELETE", objRet)

        If Not (m_objWebRequest Is Nothing) Then
            HandleResponse(objResponse, objRet)
            HandleResponseStream(objResponse, objRet)
            HandleResponseHeaders(objResponse, objRet)
        End If

        CloseChannels(objResponse)
        DecodeXMLError(objRet)

        objRet.m_dSeconds = GetDuration(dtStartTime)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently AndAlso Not (objRet.m_objResponseHeaders Is Nothing) Then
            Dim objHead As cWebRequest.cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")
            If Not (objHead Is Nothing) Then
                ' Redo
                If IsSameOrigin(sURL, objHead.HeaderValue) Then
                    objRet = DoDELETERequest(objHead.HeaderValue, objHeaderInfo, szContent, szAccept)
                Else
                    objRet = DoDELETERequest(objHead.HeaderValue, Nothing, szContent, szAccept)
                End If
            Else
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = "URL Moved But No Location"
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Elapsed seconds rounded to two decimals: 1.23456 s is stored as 1.23.
    ''' </summary>
    Private Function GetDuration(ByVal dttStartTime As DateTime) As Double
        Return Math.Round((DateTime.Now - dttStartTime).TotalSeconds, 2)
    End Function

    Private Shared Function IsSameOrigin(ByVal szFromURL As String, ByVal szToURL As String) As Boolean
        Dim objFrom As Uri = Nothing
        Dim objTo As Uri = Nothing
        If Not Uri.TryCreate(szFromURL, UriKind.Absolute, objFrom) Then
            Return False
        End If
        If Not Uri.TryCreate(objFrom, szToURL, objTo) Then
            Return False
        End If
        Return String.Compare(objFrom.Scheme, objTo.Scheme, StringComparison.OrdinalIgnoreCase) = 0 AndAlso
            String.Compare(objFrom.Host, objTo.Host, StringComparison.OrdinalIgnoreCase) = 0 AndAlso
            objFrom.Port = objTo.Port
    End Function

    ''' <summary>
    ''' GETs the bytes and decodes them with Bitmap. A request failure copies the message and the
    ''' timeout flag, and an empty body is reported as No Data. Bytes that are not an image leave
    ''' m_bError False with m_objImage Nothing, so callers check the image as well as the flag.
    ''' </summary>
    Public Function GetImage(ByVal sURL As String) As cGetImageResult
        Dim objResult As cGetImageResult = New cGetImageResult
        Dim objRetData As cWebRequestResult
        Dim objStream As MemoryStream

        objRetData = DoGETRequest(sURL, Nothing, String.Empty, String.Empty)
        If objRetData.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            objResult.m_bError = True
            objResult.m_bTimeOut = objRetData.m_bTimeOut
            objResult.m_szError = objRetData.m_szError
        Else
            If objRetData.m_arrBytes Is Nothing = False Then


                objStream = Nothing
                Try
                    objStream = New MemoryStream
                    objStream.Write(objRetData.m_arrBytes, 0, objRetData.m_arrBytes.Length)
                    objStream.Position = 0
                Catch ex As Exception
                    objStream = Nothing
                End Try

                If objStream Is Nothing = False Then

                    Try
                        objResult.m_objImage = New Bitmap(objStream)
                    Catch ex As Exception
                        objResult.m_objImage = Nothing
                    End Try
                Else
                    objResult.m_objImage = Nothing
                End If

                ' The bitmap reads from the stream for its whole lifetime, so it stays open while an image exists.
                If objResult.m_objImage Is Nothing Then
                    cUtilities.CloseMemoryStream(objStream)
                End If

            Else
                objResult.m_bError = True
                objResult.m_szError = "No Data"
            End If
        End If

        Return objResult
    End Function

    Public Class cGetImageResult
        Public m_bError As Boolean
        Public m_bTimeOut As Boolean = False
        Public m_szError As String = String.Empty
        Public m_objImage As System.Drawing.Image
        Public m_dSeconds As Double
        Public m_iStatusCode As HttpStatusCode

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Aborts only the request held in m_objWebRequest, the one this instance built last; batch
    ''' workers use their own instances and are not reached. The pending call then fails with a
    ''' WebException, which HandleResponse records.
    ''' </summary>
    Public Sub AbortRequests()

        If Not (m_objWebRequest Is Nothing) Then
            Try
                m_objWebRequest.Abort()
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Collects SOAP XML fragments, joins them in order and posts them through GetSoapData with the
    ''' SOAPAction header, then parses the reply into an XmlDocument. The constructor's timeout is
    ''' applied before each send, and the wrapped cWebRequest is reused across calls.
    ''' </summary>
    Public Class cSoapRequest
        Private m_objRequest As New cWebRequest
        Private m_arrSoapXMLLines As New ArrayList
        Private m_iTimeoutSeconds As Integer
        Private m_szURL As String
        Private m_eLogID As cLog.eLogType
        Private m_szAppPath As String
        Private m_szSOAPAction As String

        Public Sub AddSoapXMLLine(ByVal szLine As String)
            m_arrSoapXMLLines.Add(szLine)
        End Sub

        Public Sub New(ByVal szAppPath As String, ByVal iTimeOutSeconds As Integer, ByVal szURL As String, ByVal szSOAPAction As String, ByVal eLogID As cLog.eLogType)
            m_iTimeoutSeconds = iTimeOutSeconds
            m_szURL = szURL
            m_eLogID = eLogID
            m_szAppPath = szAppPath
            m_szSOAPAction = szSOAPAction
        End Sub

        Public Function DoSoapRequest() As cSoapResult
            Dim objRet As New cSoapResult
            Dim objResult As cWebRequestResult

            m_objRequest.TimeOutSeconds = m_iTimeoutSeconds

            ' Build Data
            Dim szData As String = String.Empty
            ' Fragments are joined exactly as added, with nothing inserted between them, so any
            ' whitespace or line breaks must be in the fragments themselves.
            For Each strLine As String In m_arrSoapXMLLines
                szData += strLine
            Next

            objResult = m_objRequest.GetSoapData(m_szURL, m_szSOAPAction, szData)
            If objResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
                objRet.m_bError = True
                objRet.m_szError = objResult.m_szError
            Else
                If Not (objResult.m_szData Is Nothing) Then
                    If objResult.m_szData.Length > 0 Then
                        ' The whole reply is logged under the given log type before parsing.
                        cLog.Log(m_szAppPath, m_eLogID, "DoSOAPRequest Got Data: " & objResult.m_szData)
                        Try
                            objRet.m_XMLDoc = New Xml.XmlDocument
                            objRet.m_XMLDoc.LoadXml(objResult.m_szData)
                        Catch ex As Exception
                            ' A body that is not XML gets the fixed Failed To Load XML text rather
                            ' than the parser's message.
                            objRet.m_bError = True
                            objRet.m_szError = "Failed To Load XML"
                        End Try
                    Else
                        objRet.m_bError = True
                        objRet.m_szError = "No Data"
                    End If
                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Data"
                End If
            End If


            Return objRet
        End Function

        Public Class cSoapResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_XMLDoc As Xml.XmlDocument

            Public Sub New()
            End Sub

        End Class
    End Class

    ''' <summary>
    ''' Posts a form-encoded body and parses the response stream straight into m_objXML, without
    ''' filling m_arrBytes or m_szData. Error texts carry fixed prefixes, (#2) for opening the
    ''' request stream, (#4) for the response stream and (#5) for the XML load, to show which step
    ''' failed. A write failure gives Failed To Write Data, and parsed XML is also echoed to the
    ''' console.
    ''' </summary>
    Public Function SendSOAPAction(ByVal szURL As String, ByVal postData As String) As cWebRequestResult
        Dim objRet As New cWebRequestResult
        Dim objDataStream As Stream = Nothing
        Dim objReadStream As Stream = Nothing
        Dim objResp As WebResponse = Nothing

        objRet.m_szError = String.Empty
        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError
        Dim byteArray() As Byte = UTF8Encoding.UTF8.GetBytes(postData)

        InitWebRequest(szURL, String.Empty, "application/x-www-form-urlencoded", Nothing, byteArray, "POST", objRet)

        Try

            If Not (m_objWebRequest Is Nothing) Then
                Try
                    objDataStream = m_objWebRequest.GetRequestStream()
                Catch ex As Exception
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "(#2) " & ex.Message
                End Try

                If Not (objDataStream Is Nothing) Then
                    Try
                        ' Write the data to the stream.
                        objDataStream.Write(byteArray, 0, byteArray.Length)
                    Catch ex As Exception
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        objRet.m_szError = "Failed To Write Data"
                    End Try

                    '* Close Stream
                    CloseDataStream(objDataStream)

                    ' On success HandleResponse fills objResp. On failure it leaves objResp
                    ' Nothing with the error text in objRet, and the read below is skipped.
                    HandleResponse(objResp, objRet)

                    If Not (objResp Is Nothing) Then
                        Try
                            objReadStream = objResp.GetResponseStream()
                        Catch ex As Exception
                            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                            objRet.m_szError = "(#4) " & ex.Message
                            objReadStream = Nothing
                        End Try

                        If Not (objReadStream Is Nothing) Then
                            objRet.m_objXML = New Xml.XmlDocument

                            Try
                                objRet.m_objXML.Load(objReadStream)
                            Catch ex As Exception
                                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                                objRet.m_szError = "(#5) XML Load Error - " & ex.Message
                            End Try

                            '* Close Stream
                            CloseDataStream(objReadStream)

                        End If

                        objResp.Close()
                        objResp = Nothing
                    End If
                End If

            End If

        Catch ex As Exception
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
        End Try

        If Not (objRet.m_objXML Is Nothing) Then
            Console.WriteLine(objRet.m_objXML.InnerXml)
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Every element with the tag is visited and each one overwrites szTemp, so the last match
    ''' wins: two &lt;id&gt; elements holding 1 and 2 return 2. No match returns an empty string.
    ''' Tag names must match exactly, including any prefix.
    ''' </summary>
    Public Function GetXMLValue(ByVal objDoc As Xml.XmlDocument, ByVal szNode As String) As String
        Dim szTemp As String = String.Empty
        Dim objList As Xml.XmlNodeList

        objList = objDoc.GetElementsByTagName(szNode)
        If Not (objList Is Nothing) Then
            Dim lCount As Integer
            For lCount = 0 To objList.Count - 1
                szTemp = CType(objList.Item(lCount), Xml.XmlElement).InnerText
            Next
        End If

        Return szTemp
    End Function

    ''' <summary>
    ''' Posts szDataToPost as text/xml in UTF-8 through the shared send and response pipeline,
    ''' adding a SOAPAction header only when the action is non-empty. The reply arrives in m_szData
    ''' and m_arrBytes. Unlike the verb methods, it does not follow a 301, and it uses its own
    ''' &lt;BODY&gt; trimming instead of DecodeXMLError.
    ''' </summary>
    Public Function GetSoapData(ByVal sURL As String, ByVal SOAPAction As String, ByVal szDataToPost As String) As cWebRequestResult
        Dim objRét As New cWebRequestResult
        Dim objResponse As HttpWebResponse = Nothing
        Dim byteArray() As Byte = UTF8Encoding.UTF8.GetBytes(szDataToPost)
        Dim dtStartTime As DateTime = DateTime.Now

        objRét.m_szData = String.Empty
        objRét.m_szError = String.Empty

        Dim objHeader As cHeaderInfo = Nothing
        If SOAPAction.Length Then
            objHeader = New cHeaderInfo
            objHeader.AddHeader("SOAPAction", SOAPAction)
        End If

        InitWebRequest(sURL, String.Empty, "text/xml; charset=utf-8", objHeader, byteArray, "POST", objRét)

        If Not (m_objWebRequest Is Nothing) Then
            SendDataStream(byteArray, objRét)
            HandleResponse(objResponse, objRét)
            HandleResponseStream(objResponse, objRét)
            HandleResponseHeaders(objResponse, objRét)

        End If

        CloseChannels(objResponse)

        objRét.m_dSeconds = GetDuration(dtStartTime)

        If Not (objRét.m_szError Is Nothing) AndAlso objRét.m_szError.Length > 0 Then
            ' <html><body><p xmlns="">XML file does not match the schema.</p></body></html>
            Dim lI As Integer = objRét.m_szError.IndexOf("<BODY>")
            If lI > -1 Then
                objRét.m_szError = objRét.m_szError.Replace(vbLf, "")
                objRét.m_szError = objRét.m_szError.Replace(vbCr, "")
                Dim szWork As String = Mid(objRét.m_szError, lI + 7)
                lI = szWork.IndexOf("</BODY>")
                objRét.m_szError = Mid(szWork, 1, lI - 1)
            End If
        End If

        Return objRét
    End Function


    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of the read buffer to arrMain, growing it with ReDim
    ''' Preserve; 0 means the whole buffer. Example: an arrMain of 6144 bytes plus a 100-byte read
    ''' becomes 6244 bytes, with the new bytes copied from offset 6144. When arrMain is Nothing,
    ''' lLength stays 0 and the copy starts at the beginning.
    ''' </summary>
    Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Long)

        If arrToAdd Is Nothing = False Then
            If lBytesToAdd = 0 Then
                lBytesToAdd = arrToAdd.Length
            End If

            If lBytesToAdd > 0 Then
                Dim lLength As Long
                If arrMain Is Nothing = False Then
                    lLength = arrMain.Length
                    ReDim Preserve arrMain(lLength + lBytesToAdd - 1)
                Else

                    ReDim arrMain(lBytesToAdd - 1)
                End If

                Array.Copy(arrToAdd, 0, arrMain, lLength, lBytesToAdd)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shared result for every request method. m_eErrorCode is the success test. The boolean flags
    ''' are hints that SetErrorVars sets from the message text, and m_szError holds either a
    ''' framework message or the server's error body.
    ''' </summary>
    Public Class cWebRequestResult
        Public m_objXML As Xml.XmlDocument
        Public m_eErrorCode As eNumErrorCodes
        Public m_szError As String = String.Empty
        Public m_bWebException As Boolean
        Public m_arrBytes() As Byte
        Public m_dSeconds As Double
        Public m_szData As String = String.Empty
        Public m_iStatusCode As HttpStatusCode
        Public m_bConnectError As Boolean
        Public m_szResponseContent As String = String.Empty
        Public m_bTimeOut As Boolean
        Public m_bSSLError As Boolean
        Public m_bTLSError As Boolean
        Public m_bUnsupportedContentType As Boolean
        ''' <summary>
        ''' The caller's request headers, kept on the result. m_objResponseHeaders holds the reply's
        ''' headers and stays Nothing without a successful response.
        ''' </summary>
        Public m_objHeaders As cHeaderInfo
        Public m_objResponseHeaders As cHeaderInfo = Nothing

        Public Sub New()
        End Sub

        Public Enum eNumErrorCodes
            eNoError = 0
            eError = 1
        End Enum

        ''' <summary>
        ''' True when either the TLS flag or the certificate flag was set, so callers can treat both
        ''' secure-channel failures the same way.
        ''' </summary>
        Public ReadOnly Property TLSorSSLError As Boolean
            Get
                If m_bTLSError Then
                    Return True
                ElseIf m_bSSLError Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Enum eStatus
            eOK = 0
            eFileNotFound = 1
            eFailedToDeleteLocalFile = 3
            eFailedToDownLoadAllBytes = 4
        End Enum

    End Class

    ''' <summary>
    ''' Ordered header list, used both for outgoing headers and for the copy of response headers.
    ''' Duplicates are kept. GetHeader compares names without regard to case and returns the first
    ''' match, or Nothing when there is none.
    ''' </summary>
    Public Class cHeaderInfo
        Public m_arrHeaders As New ArrayList

        Public Sub New()

        End Sub

        Public Sub ClearHeaders()
            m_arrHeaders.Clear()
        End Sub

        Public Sub AddHeader(ByVal szName As String, ByVal szVal As String)
            m_arrHeaders.Add(New cHeaderInfoRec(szName, szVal))
        End Sub

        Public Function GetHeader(ByVal szName As String) As cHeaderInfoRec
            If Not (m_arrHeaders Is Nothing) Then
                For Each objRecord As cHeaderInfoRec In m_arrHeaders
                    If objRecord.HeaderName.ToLower = szName.ToLower Then
                        Return objRecord
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Adds every record to the request in order. Headers.Add refuses names the request exposes
        ''' as properties, such as Content-Type, Accept and User-Agent, and those records are
        ''' silently skipped; such values go through InitWebRequest's dedicated parameters instead.
        ''' </summary>
        Public Sub InitHeaders(ByRef objReq As HttpWebRequest)
            If Not (objReq Is Nothing) AndAlso m_arrHeaders.Count Then
                For Each objRecord As cHeaderInfoRec In m_arrHeaders
                    If Not (objRecord Is Nothing) Then
                        Try
                            objReq.Headers.Add(objRecord.HeaderName, objRecord.HeaderValue)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Name and value pair fixed at construction. Nothing parts read as empty strings, so
        ''' GetHeader and InitHeaders never see Nothing from these properties.
        ''' </summary>
        Public Class cHeaderInfoRec
            Private m_szName As String
            Private m_szVal As String

            Public ReadOnly Property HeaderValue As String
                Get
                    If m_szVal Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szVal
                    End If
                End Get
            End Property

            Public ReadOnly Property HeaderName As String
                Get
                    If m_szName Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szName
                    End If
                End Get
            End Property

            Public Sub New(ByVal szName As String, ByVal szVal As String)
                m_szName = szName
                m_szVal = szVal
            End Sub
        End Class
    End Class

End Class
