' Opens the table reservation interface selected by m_eInterface and returns a cResult whose
' ErrorState tells the caller whether the open worked. Any state other than eError marks the
' instance initialised. Each interface is checked in its own way: a socket connect followed by a
' one-minute keep-alive timer, a dummy table status update, an OAuth-signed setup download parsed
' into segments, areas and lookup tables, a reservation query for the business date, or a venue
' lookup that sends an authorization header. The web setup path caches the last reply that decoded
' in ResSetup.XML under the application path, and reads that file back when the live fetch fails.
' The timer callback uses a flag to stop overlapping runs while it sends keep-alives.
Option Strict On
Option Explicit On

Imports EposDatabase
Imports System.Xml

Partial Public Class cResTableInterface

#Region "Private Declarations"

#End Region

    ''' <summary>
    ''' Any open connection is closed first, so calling this again reopens from scratch. Each case
    ''' fills in objReply and sets interface fields as it goes. Cases that set nothing (ePlanday and
    ''' Case Else) return the reply as a new cResult builds it.
    ''' </summary>
    Private Function OpenInterfaceProc() As cResult
        Dim objReply As New cResult

        ' The reply records which reservation system it belongs to, so the caller can read the
        ' outcome per interface.
        objReply.m_eReservationSystem = m_eInterface
        '
        CloseInterface()
        '
        Select Case m_eInterface
            Case cInterfaces.cTableResInterface.enumReservationInterface.eResDiary
                ' If the connect fails, the reply carries the target address and port and the
                ' state is set to eClosed. If it succeeds, the state becomes eOpen.
                If m_objSocket.Connect(m_iPort, m_szIP, 5) = False Then
                    objReply.ErrorState = eNumErrorState.eError
                    objReply.ErrorMessage = "Failed To Connect To " & m_szIP & ":" & m_iPort
                    m_eInterFaceState = eNumInterFaceState.eClosed
                Else
                    ' The keep-alive timer is started after both outcomes, so a failed connect
                    ' still gets the periodic callback.
                    m_eInterFaceState = eNumInterFaceState.eOpen
                End If
                '
                StartTimer()
            ' eNone reports success, so m_bInit is set even though nothing was opened.
            Case cInterfaces.cTableResInterface.enumReservationInterface.eNone
                objReply.ErrorState = cResTableInterface.eNumErrorState.eNoError
                objReply.ErrorMessage = String.Empty
            Case cInterfaces.cTableResInterface.enumReservationInterface.eMyCheck
                ' The request object is built once and reused on every later open. The settings
                ' passed to its constructor are the ones in force when it was first created.
                If m_objMyCheckTableRequest Is Nothing Then
                    m_objMyCheckTableRequest = New cMyCheckRequests(gblOptions.cThisECR, m_szAppPath, _
                                                                    m_szIP, m_iTimeout, m_szLocation, m_szCompanyCode, gblOptions.cThisECR.PosLinkVersion, Nothing, m_szTableLocation, m_szVersionString)
                End If
                '
                Dim CheckReply As cMyCheckRequests.cTableUpdateStatusResult = m_objMyCheckTableRequest.Table_UpdateStatus("0000", Nothing, 0, _
                    Nothing, Nothing, cTransaction.eNumResStatus.eArrived, "OpenInterfaceProc")
                ' The open is tested with a status update for table "0000" marked as arrived. The
                ' two error replies "65" and "Can not find order" count as success, the same as a
                ' reply with no error. Any other error is reported with the "MyCheck Error:"
                ' prefix.
                If CheckReply.m_bError = True Then
                    Select Case CheckReply.m_szError
                        Case "65"
                            objReply.ErrorState = eNumErrorState.eNoError
                            objReply.ErrorMessage = String.Empty
                        Case "Can not find order"
                            objReply.ErrorState = eNumErrorState.eNoError
                            objReply.ErrorMessage = String.Empty
                        Case Else
                            objReply.ErrorState = eNumErrorState.eError
                            objReply.ErrorMessage = "MyCheck Error: " & CheckReply.m_szError
                    End Select
                Else
                    objReply.ErrorState = eNumErrorState.eNoError
                    objReply.ErrorMessage = String.Empty
                End If
            ' ePlanday does no work here, so the reply keeps the state a new cResult gives it.
            Case cInterfaces.cTableResInterface.enumReservationInterface.ePlanday

            ' eResDiaryWeb needs both ResURL and ResSecondSecret. If either is empty, the matching
            ' "NO ... Configured" error is returned before any network call.
            Case cInterfaces.cTableResInterface.enumReservationInterface.eResDiaryWeb
                Dim szClientID As String = "YOUR_CLIENT_ID"
                Dim szSecret As String = "YOUR_CLIENT_SECRET"
                '
                If ResURL.Length > 0 Then
                    If ResSecondSecret.Length > 0 Then
                        Dim sFile As String
                        Dim objXML As cXML
                        Dim aryChildren As XmlNodeList
                        Dim objNode As XmlNode
                        Dim objChildNode As XmlNode
                        Dim iNewIndex As Integer
                        ' arySegments starts as Nothing and grows by one slot for each segment
                        ' element found in the setup data.
                        Dim arySegments() As cResDiarySegment
                        '
                        m_objOAuth.TimeOut = m_iTimeout
                        '
                        cLog.Log(m_szAppPath, m_eLogType, "In OpenInterface Key: " & szClientID & " URL: " & ResURL)
                        '
                        m_objOAuth.SetCredentials("scope=http://app.restaurantdiary.com/WebServices/Epos/v1", szClientID, szSecret, _
                                                 ResURL, ResSecondSecret, "OAuth/V10a")
                        'empty the areas
                        m_arrAreas.Clear()
                        '
                        'Get the values 
                        '
                        sFile = m_szAppPath & "ResSetup.XML"
                        ' objXML being Nothing means "no setup data yet". Every failure on the
                        ' live path leaves it Nothing or resets it to Nothing, and that is what
                        ' triggers the cached-file fall-back further down.
                        objXML = Nothing
                        '
                        Dim objToken As cOAuth.cAccessTokenDetails = m_objOAuth.GetAccessToken()

                        ' Only a timeout on the first token request gets a retry, and it gets
                        ' exactly one. Any other token error goes straight to the error branch.
                        If objToken.m_bTimeOut = True Then
                            'try again
                            objToken = m_objOAuth.GetAccessToken()
                        End If

                        If objToken.m_bError = False Then
                            ' The restaurant resource for TableLocation is fetched as text/xml
                            ' through the OAuth object that was just given its credentials.
                            Dim objWebReply As EposWebComms.cWebRequest.cWebRequestResult = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & _
                                                                    TableLocation, "text/xml", m_eLogType)
                            ' Only eError counts as a failed request here. Any other error code
                            ' goes on to the decode attempt.
                            If objWebReply.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                objXML = New cXML()
                                ' A decode failure sets eError and drops objXML. The cached-file
                                ' fall-back below can still turn this into a success. The reply is
                                ' written to ResSetup.XML only when it decodes, so a reply that is
                                ' empty or not XML leaves the last good setup for that fall-back.
                                If objXML.Decode(objWebReply.m_szData, objWebReply.m_szResponseContent) = True Then
                                    '
                                    Dim sw As IO.StreamWriter = cUtilities.OpenStreamWriter(sFile, False, False)
                                    ' If the writer can't be opened, the cache file keeps its old
                                    ' contents, but the live data is still parsed and the reply is
                                    ' still a success.
                                    If sw IsNot Nothing Then
                                        sw.Write(objWebReply.m_szData)
                                    End If
                                    cUtilities.CloseStreamWriter(sw)
                                    objReply.ErrorState = eNumErrorState.eNoError
                                    objReply.ErrorMessage = String.Empty
                                Else
                                    objReply.ErrorState = eNumErrorState.eError
                                    objReply.ErrorMessage = "XML Load Error: " & objXML.LastError
                                    cLog.Log(m_szAppPath, m_eLogType, "Decode XML Fail" & objXML.LastError)
                                    objXML = Nothing
                                End If
                            Else
                                ' A failed request leaves objXML Nothing, so the cached setup is
                                ' tried next. A successful cache load replaces this error.
                                cLog.Log(m_szAppPath, m_eLogType, "OpenInterface Err: " & objWebReply.m_szError)
                                objReply.ErrorState = eNumErrorState.eError
                                objReply.ErrorMessage = objWebReply.m_szError
                            End If
                        Else
                            '
                            cLog.Log(m_szAppPath, m_eLogType, "OpenInterface Token Err: " & objToken.m_szError)
                            ' A token failure skips the web request altogether but can still end
                            ' in success through the cached file.
                            objReply.ErrorState = eNumErrorState.eError
                            objReply.ErrorMessage = objToken.m_szError
                        End If
                        '
                        If objXML Is Nothing Then
                            '
                            If cUtilities.FileExists(sFile) = True Then
                                ' The cache is read whenever the live path produced no usable XML,
                                ' whether the token, the request or the decode failed. A good
                                ' decode overwrites the earlier error with success. A bad one sets
                                ' objXML back to Nothing and leaves the earlier error and message
                                ' in place.
                                cLog.Log(m_szAppPath, m_eLogType, "Loading Settings From: " & sFile)
                                '
                                Dim sr As IO.StreamReader = cUtilities.OpenFileStreamReader(sFile)
                                If sr IsNot Nothing Then
                                    objXML = New cXML()
                                    If objXML.Decode(sr.ReadToEnd(), "") = True Then
                                        objReply.ErrorState = eNumErrorState.eNoError
                                        objReply.ErrorMessage = String.Empty
                                    Else
                                        cLog.Log(m_szAppPath, m_eLogType, "Decode XML Fail: " & objXML.LastError)
                                        objXML = Nothing
                                    End If
                                End If
                                cUtilities.CloseStreamReader(sr)
                            End If
                        End If


                        ' Parsing runs the same way on live or cached data: the time zone first,
                        ' then segments and the segment choice, then the four lookup tables, then
                        ' the area check.
                        If objXML IsNot Nothing Then
                            '
                            m_szTimeZone = objXML.XMLStringValue("TimeZone")
                            'get the segments
                            aryChildren = objXML.XMLNodes("Segments")
                            ' Each "Segments" node is walked for child elements named "segment",
                            ' compared without regard to case. Each one becomes a
                            ' cResDiarySegment.
                            If aryChildren IsNot Nothing Then
                                For Each objParent As XmlNode In aryChildren
                                    '
                                    For Each objNode In objParent.ChildNodes
                                        '
                                        If objNode.Name.ToLower = "segment" Then
                                            ' Growing the array one slot at a time: the first
                                            ' segment goes to index 0, and each later one goes to
                                            ' index Length. For example, with two segments already
                                            ' stored, Length is 2, so ReDim Preserve raises the
                                            ' upper bound to 2 and the third segment lands at
                                            ' index 2.
                                            If arySegments Is Nothing Then
                                                iNewIndex = 0
                                            Else
                                                iNewIndex = arySegments.Length
                                            End If
                                            '
                                            ReDim Preserve arySegments(iNewIndex)
                                            ' Name and segmentid come from the segment's direct
                                            ' children.
                                            arySegments(iNewIndex) = New cResDiarySegment()
                                            '
                                            For Each objChildNode In objNode.ChildNodes
                                                '
                                                Select Case objChildNode.Name.ToLower
                                                    Case "name"
                                                        arySegments(iNewIndex).m_szName = cUtilities.StringtoString(objChildNode.InnerText)
                                                    Case "segmentid"
                                                        arySegments(iNewIndex).m_lSegmentID = cUtilities.StringToLong(objChildNode.InnerText)
                                                End Select
                                                '
                                                For Each objNode2 As XmlNode In objChildNode.ChildNodes
                                                    ' The grandchildren of every child element are
                                                    ' scanned, including those under name and segmentid.
                                                    ' Area, table, service and timescope elements are
                                                    ' handed to the segment at whatever child they sit
                                                    ' under.
                                                    Select Case objNode2.Name.ToLower
                                                        Case "area"
                                                            arySegments(iNewIndex).AddArea(objNode2)
                                                        Case "table"
                                                            arySegments(iNewIndex).AddTables(objNode2)
                                                        Case "service"
                                                            arySegments(iNewIndex).AddService(objNode2)
                                                        Case "timescope"
                                                            arySegments(iNewIndex).AddTimeScope(objNode2)
                                                    End Select
                                                Next
                                            Next
                                        End If
                                    Next
                                Next
                            End If
                            'find segment for today
                            '
                            If arySegments IsNot Nothing Then
                                ' Picking the segment: with exactly one segment it is used
                                ' whatever the date. With more than one, only segments whose
                                ' InDate accepts Date.Now are used, and iCount counts how many
                                ' were applied.
                                If arySegments.Length > 0 Then
                                    Dim iCount As Integer = 0
                                    '
                                    If arySegments.Length = 1 Then
                                        Dim objSegment As cResDiarySegment = arySegments(0)
                                        objSegment.PopulateAreas(m_arrAreas)
                                        m_dtServiceStartTime = objSegment.ServiceStartTime()
                                        ' A year of 1900 or earlier is treated as "no start time"
                                        ' and left as it is. A real start time is moved 30 minutes
                                        ' earlier, so 18:00 becomes 17:30.
                                        If m_dtServiceStartTime.Year > 1900 Then
                                            m_dtServiceStartTime = m_dtServiceStartTime.AddMinutes(-30)
                                        End If
                                        iCount += 1
                                    Else
                                        ' PopulateAreas is called for every segment that matches
                                        ' today, and each match overwrites m_dtServiceStartTime.
                                        ' When several segments match, the start time of the last
                                        ' one in the array is the one kept.
                                        For Each objSegment As cResDiarySegment In arySegments
                                            If objSegment.InDate(Date.Now) = True Then
                                                objSegment.PopulateAreas(m_arrAreas)
                                                m_dtServiceStartTime = objSegment.ServiceStartTime()
                                                If m_dtServiceStartTime.Year > 1900 Then
                                                    m_dtServiceStartTime = m_dtServiceStartTime.AddMinutes(-30)
                                                End If
                                                iCount += 1
                                            End If
                                        Next
                                    End If
                                    '
                                    If iCount = 0 Then
                                        ' No segment matched today's date, so the open fails even
                                        ' if segments were parsed.
                                        cLog.Log(m_szAppPath, m_eLogType, "Failed To Find Valid Segment")
                                        objReply.ErrorState = eNumErrorState.eError
                                        objReply.ErrorMessage = "Failed To Find Valid Segment"
                                    End If
                                Else
                                    ' An empty segment array and a missing one give the same
                                    ' message.
                                    cLog.Log(m_szAppPath, m_eLogType, "Failed To Get Segments")
                                    objReply.ErrorState = eNumErrorState.eError
                                    objReply.ErrorMessage = "Failed To Get Segments"
                                End If
                            Else
                                cLog.Log(m_szAppPath, m_eLogType, "Failed To Get Segments")
                                objReply.ErrorState = eNumErrorState.eError
                                objReply.ErrorMessage = "Failed To Get Segments"
                            End If
                            'get any special requests
                            If m_arrSpecialRequests IsNot Nothing Then
                                ' Each lookup table is cleared, or created if it doesn't exist, on
                                ' every open, so entries from an earlier open can't remain.
                                m_arrSpecialRequests.Clear()
                            Else
                                m_arrSpecialRequests = New Collections.Hashtable
                            End If
                            ' Special requests are stored by specialrequestid, with the title as
                            ' text.
                            aryChildren = objXML.XMLNodes("SpecialRequests")
                            If aryChildren IsNot Nothing Then
                                For Each objParent As XmlNode In aryChildren
                                    '
                                    For Each objNode In objParent.ChildNodes
                                        '
                                        If objNode.Name.ToLower = "specialrequest" Then
                                            Dim objNew As New cResDiaryDescRec
                                            '
                                            For Each objChildNode In objNode.ChildNodes
                                                '
                                                Select Case objChildNode.Name.ToLower
                                                    Case "title"
                                                        objNew.m_szTitle = cUtilities.StringtoString(objChildNode.InnerText)
                                                    Case "specialrequestid"
                                                        objNew.m_lID = cUtilities.StringToLong(objChildNode.InnerText)
                                                End Select
                                            Next
                                            '
                                            If objNew.m_lID > 0 Then
                                                If m_arrSpecialRequests.ContainsKey(objNew.m_lID) = False Then
                                                    m_arrSpecialRequests.Add(objNew.m_lID, objNew)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                            'get channels
                            If m_arrChannels IsNot Nothing Then
                                m_arrChannels.Clear()
                            Else
                                m_arrChannels = New Collections.Hashtable
                            End If
                            ' Channels follow the same pattern, keyed by channelid with the name
                            ' as title. Ids of 0 or less and repeats are skipped.
                            aryChildren = objXML.XMLNodes("Channels")
                            If aryChildren IsNot Nothing Then
                                For Each objParent As XmlNode In aryChildren
                                    '
                                    For Each objNode In objParent.ChildNodes
                                        '
                                        If objNode.Name.ToLower = "channel" Then
                                            Dim objNew As New cResDiaryDescRec
                                            '
                                            For Each objChildNode In objNode.ChildNodes
                                                '
                                                Select Case objChildNode.Name.ToLower
                                                    Case "name"
                                                        objNew.m_szTitle = cUtilities.StringtoString(objChildNode.InnerText)
                                                    Case "channelid"
                                                        objNew.m_lID = cUtilities.StringToLong(objChildNode.InnerText)
                                                End Select
                                            Next
                                            '
                                            If objNew.m_lID > 0 Then
                                                If m_arrChannels.ContainsKey(objNew.m_lID) = False Then
                                                    m_arrChannels.Add(objNew.m_lID, objNew)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                            'get customer types
                            If m_arrCustomerTypes IsNot Nothing Then
                                m_arrCustomerTypes.Clear()
                            Else
                                m_arrCustomerTypes = New Collections.Hashtable
                            End If
                            ' Customer types read their key from an element called "id", not a
                            ' type-specific name, with the name as title.
                            aryChildren = objXML.XMLNodes("CustomerTypes")
                            If aryChildren IsNot Nothing Then
                                For Each objParent As XmlNode In aryChildren
                                    '
                                    For Each objNode In objParent.ChildNodes
                                        '
                                        If objNode.Name.ToLower = "customertype" Then
                                            Dim objNew As New cResDiaryDescRec
                                            '
                                            For Each objChildNode In objNode.ChildNodes
                                                '
                                                Select Case objChildNode.Name.ToLower
                                                    Case "name"
                                                        objNew.m_szTitle = cUtilities.StringtoString(objChildNode.InnerText)
                                                    Case "id"
                                                        objNew.m_lID = cUtilities.StringToLong(objChildNode.InnerText)
                                                End Select
                                            Next
                                            '
                                            If objNew.m_lID > 0 Then
                                                If m_arrCustomerTypes.ContainsKey(objNew.m_lID) = False Then
                                                    m_arrCustomerTypes.Add(objNew.m_lID, objNew)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                            'get Inerests
                            If m_arrIntrests IsNot Nothing Then
                                m_arrIntrests.Clear()
                            Else
                                m_arrIntrests = New Collections.Hashtable
                            End If
                            ' Interests are keyed by interestid, with the same skipping of ids of
                            ' 0 or less and of duplicates.
                            aryChildren = objXML.XMLNodes("Interests")
                            If aryChildren IsNot Nothing Then
                                For Each objParent As XmlNode In aryChildren
                                    '
                                    For Each objNode In objParent.ChildNodes
                                        '
                                        If objNode.Name.ToLower = "interest" Then
                                            Dim objNew As New cResDiaryDescRec
                                            '
                                            For Each objChildNode In objNode.ChildNodes
                                                '
                                                Select Case objChildNode.Name.ToLower
                                                    Case "name"
                                                        objNew.m_szTitle = cUtilities.StringtoString(objChildNode.InnerText)
                                                    Case "interestid"
                                                        objNew.m_lID = cUtilities.StringToLong(objChildNode.InnerText)
                                                End Select
                                            Next
                                            '
                                            If objNew.m_lID > 0 Then
                                                If m_arrIntrests.ContainsKey(objNew.m_lID) = False Then
                                                    m_arrIntrests.Add(objNew.m_lID, objNew)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                            '
                            If objReply.ErrorState = eNumErrorState.eNoError Then
                                ' The area list is checked only while the reply is still a
                                ' success. If no areas were collected, the open fails even though
                                ' the segments and lookups parsed.
                                If m_arrAreas IsNot Nothing Then
                                    If m_arrAreas.Count = 0 Then
                                        cLog.Log(m_szAppPath, m_eLogType, "Failed To Get Areas")
                                        objReply.ErrorState = eNumErrorState.eError
                                        objReply.ErrorMessage = "Failed To Get Areas"
                                    End If
                                Else
                                    cLog.Log(m_szAppPath, m_eLogType, "Failed To Get Areas")
                                    objReply.ErrorState = eNumErrorState.eError
                                    objReply.ErrorMessage = "Failed To Get Areas"
                                End If
                            End If
                        End If
                        ' One last check over the whole eResDiaryWeb path before success is
                        ' returned: an empty area list still turns the reply into an error here.
                        If objReply.ErrorState = eNumErrorState.eNoError Then
                            If m_arrAreas.Count = 0 Then
                                objReply.ErrorState = eNumErrorState.eError
                                objReply.ErrorMessage = "No Areas Received From ResDiary"
                                cLog.Log(m_szAppPath, m_eLogType, "OpenInterface Err: " & objReply.ErrorMessage)
                            End If
                        End If
                    Else
                        objReply.ErrorState = eNumErrorState.eError
                        objReply.ErrorMessage = "NO Second Secret Configured"
                    End If
                Else
                    objReply.ErrorState = eNumErrorState.eError
                    objReply.ErrorMessage = "NO URL Configured"
                End If
            ' eRCloud builds a new request object on every open and checks that the service
            ' responds by asking for reservations on the business date. The object is disposed of
            ' afterwards.
            Case cInterfaces.cTableResInterface.enumReservationInterface.eRCloud
                Dim objRC As New cRCloudRequests(gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, TableLocation, m_szCompanyCode, String.Empty)

                Dim objCheckOnlineResult As cRCloudRequests.cGetReservationsResult = objRC.GetReservations(gblOptions.cThisECR.BusinessDate, 0)
                ' Only a TLS failure gets a retry, and it gets exactly one. Any other error is
                ' reported as the service returned it.
                If objCheckOnlineResult.m_bTLSError = True Then
                    'retry
                    objCheckOnlineResult = objRC.GetReservations(gblOptions.cThisECR.BusinessDate, 0)
                End If
                '
                If objCheckOnlineResult.m_bError = True Then
                    objReply.ErrorState = eNumErrorState.eError
                    objReply.ErrorMessage = objCheckOnlineResult.m_szError
                Else
                    objReply.ErrorMessage = String.Empty
                    objReply.ErrorState = eNumErrorState.eNoError
                End If
                objRC.Dispose()
                objRC = Nothing
            ' eDesignMyNight checks TableLocation, APPID and ResSecondSecret in that order. The
            ' first empty one is reported through cUsrTxt.Txt, and no request is made.
            Case cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight 'UAT_359
                If TableLocation.Length > 0 Then
                    If APPID.Length > 0 Then
                        If ResSecondSecret.Length > 0 Then
                            '
                            Dim objHeader As EposWebComms.cWebRequest.cHeaderInfo = New EposWebComms.cWebRequest.cHeaderInfo()
                            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult

                            ' The Authorization header value is APPID and the second secret joined
                            ' by a colon.
                            objHeader.AddHeader("Authorization", APPID & ":" & ResSecondSecret)

                            '
                            Dim szURL As String = MakeDMNUrl()
                            ' The venue id stays empty when TableLocation equals Location, so the
                            ' request then goes to "v4/venues/" with nothing after it.
                            Dim szVENUEID As String = String.Empty

                            '<url>/api/v4/venues/[:venueId]'

                            If TableLocation <> Location Then
                                ' When TableLocation and Location differ, TableLocation is used as
                                ' the venue id, giving for example the base URL followed by
                                ' "v4/venues/" and that id.
                                szVENUEID = TableLocation
                            End If
                            '
                            cLog.Log(m_szAppPath, m_eLogType, "Openinterface Call: " & szURL & "v4/venues venuesID: " & szVENUEID & " HEADER: Authorization " & APPID)
                            '
                            m_objWebRequests.TimeOutSeconds = m_iTimeout
                            ' The base from MakeDMNUrl is joined straight to "v4/venues/", so it
                            ' has to end where that path can be appended.
                            objResult = m_objWebRequests.DoGETRequest(szURL & "v4/venues/" & szVENUEID, objHeader, "application/json", "application/json")
                            ' A TLS failure gets one retry with the same URL and header.
                            If objResult.m_bTLSError = True Then
                                'try again
                                objResult = m_objWebRequests.DoGETRequest(szURL & "v4/venues/" & szVENUEID, objHeader, "application/json", "application/json")
                            End If
                            '
                            If objResult.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                ' Any code other than eNoError counts as failure, which is a
                                ' stricter test than the eResDiaryWeb path uses. The message is
                                ' taken out of the error body by GetJsonError, and the raw data
                                ' and status are logged.
                                objReply.ErrorMessage = cUtilities.GetJsonError(objResult.m_szError)
                                objReply.ErrorState = cResTableInterface.eNumErrorState.eError
                                cLog.Log(m_szAppPath, m_eLogType, "Openinterface ERROR: " & objResult.m_szError & " Data: " & objResult.m_szData & " STATUS: " & CInt(objResult.m_iStatusCode))
                            Else
                                cLog.Log(m_szAppPath, m_eLogType, "Openinterface OK")
                                Dim objJson As cSimpleJSONRead = New cSimpleJSONRead(objResult.m_szData)
                                ' The open succeeds only if the reply contains payload.venue. The
                                ' event settings are then decoded from the whole JSON document.
                                Dim objField As cSimpleJSONRead.cFieldRec = objJson.GetValue("payload.venue")
                                If objField IsNot Nothing Then
                                    m_objDesignMyNightEventSettings.Decode(objJson)
                                Else
                                    cLog.Log(m_szAppPath, m_eLogType, "Failed To Get Venue Data")
                                    ' Without venue data, the payload's pages are logged as
                                    ' candidate venue IDs with their titles. Entries with an empty
                                    ' id are not logged, and an m_iMaxArray of -1 means there are
                                    ' none to log.
                                    objField = objJson.GetValue("payload.pages")
                                    If objField IsNot Nothing Then
                                        If objField.m_iMaxArray > -1 Then
                                            For iIndex As Integer = 0 To objField.m_iMaxArray
                                                Dim szPageID As String = objJson.GetString("payload.pages", iIndex, "_id")
                                                Dim szPage As String = objJson.GetString("payload.pages", iIndex, "title")

                                                If szPageID.Length > 0 Then
                                                    cLog.Log(m_szAppPath, m_eLogType, "Try VenueID: " & szPageID & " Desc: " & szPage)
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' Logging the page candidates doesn't change the result: the
                                    ' open still fails.
                                    objReply.ErrorMessage = "Failed To Get Venue Data"
                                    objReply.ErrorState = eNumErrorState.eError


                                End If
                            End If
                        Else
                            objReply.ErrorMessage = cUsrTxt.Txt("No Second Secret / Key Configured")
                            objReply.ErrorState = eNumErrorState.eError
                        End If
                    Else
                        objReply.ErrorMessage = cUsrTxt.Txt("No APP ID Configured")
                        objReply.ErrorState = eNumErrorState.eError
                    End If
                Else
                    objReply.ErrorMessage = cUsrTxt.Txt("No Location Configured")
                    objReply.ErrorState = eNumErrorState.eError
                End If
            ' An unlisted interface returns the reply as a new cResult builds it.
            Case Else

        End Select
        ' m_bInit is set by any non-error outcome and is never cleared here, so a later failed
        ' open leaves it set from an earlier success.
        If objReply.ErrorState <> eNumErrorState.eError Then m_bInit = True
        Return objReply
    End Function
    '
    Private Sub StartTimer()
        ' The timer is created only once: its first tick comes after 2 seconds, then one every 60
        ' seconds. If creation throws, the exception is swallowed and m_objTimer stays Nothing, so
        ' the next open tries again.
        If m_objTimer Is Nothing Then
            Dim iTimer As Integer = 60 '60 seconds
            '
            Try
                m_objTimer = New Threading.Timer(New Threading.TimerCallback(AddressOf OnNextMinute), Nothing, 2000, iTimer * 1000)
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Disposing of the timer and setting it to Nothing stops the keep-alives and lets StartTimer
    ''' build a new timer later.
    ''' </summary>
    Private Sub KillTimer()
        If Not m_objTimer Is Nothing Then
            m_objTimer.Dispose()
            m_objTimer = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread on each timer tick. The flag skips a tick while the previous
    ''' SendKeepAlive is still running. The catch clears the flag, so an exception doesn't block
    ''' every later tick.
    ''' </summary>
    Private Sub OnNextMinute(ByVal state As Object)
        Try
            If m_bInTimerFunction = False Then
                m_bInTimerFunction = True
                '
                SendKeepAlive()
                '
                m_bInTimerFunction = False
            End If
        Catch ex As Exception
            m_bInTimerFunction = False
        End Try
    End Sub

  
#Region "Properties"
    ''' <summary>
    ''' Read-only view of m_bAllowCancel. Nothing in this method sets it.
    ''' </summary>
    Public ReadOnly Property AllowCancel() As Boolean
        Get
            Return m_bAllowCancel
        End Get
    End Property
     
#End Region
   
End Class
