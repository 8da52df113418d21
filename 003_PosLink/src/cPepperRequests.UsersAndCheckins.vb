' Wraps calls to the Pepper web API for a point-of-sale terminal: searching users by name, posting
' a manual checkin, listing registers and locations, registering this terminal, and reading
' checkins either for the configured location or for one user. Most request methods first check
' PepperURL, ApplicationID, APIToken and LocationID in that order and report the first empty one
' as an error without sending anything, but GetRegisters, GetLocations and RegisterPOS skip those
' checks. Each response is parsed with cSimpleJSONRead into a result object carrying m_bError and
' m_szError. Avatar photos share m_arrPhotoCache, keyed by user id. For photos that are not
' cached, the code queues a request on m_objWebRequests, runs the queue as one batch with
' DoThreadWork, and then collects each result with GetThreadResult by the same user id.
' ClearImageCache empties that cache.
Imports System.Math
Imports System.Threading
Imports EposDatabase.cUtilities
Imports EposDatabase.cSimpleJSONRead
Imports EposWebComms.cWebRequest
Imports EposDatabase.cLog
Imports SoapApis.cAPIUtils
Imports SoapApis.cCloverClover2
Imports NWML

Partial Public Class cPepperRequests
    Implements IDisposable



#Region "Declarations"

#End Region


#Region "Pepper API"
    ''' <summary>
    ''' Returns the users whose name matches the search, keeping only users that are not deleted and
    ''' whose state is active, and by default only those with a profile photo. Each kept user gets
    ''' its photo bytes from the cache or from a batch download after the loop. A failed GET copies
    ''' the request's error text into the result unchanged; unlike ManualCheckin, it does not pass
    ''' through GetJsonError. The users array stays Nothing when nothing matches, and that case is
    ''' not treated as an error.
    ''' </summary>
    Public Function QueryUsers(ByVal szUserName As String, eLogType As eLogType, bShowWithoutPhoto As Boolean) As cQueryUsersResult
        Dim clsResult As New cQueryUsersResult
        If PepperURL.Length > 0 Then
            If ApplicationID.Length > 0 Then
                If APIToken.Length > 0 Then
                    If LocationID.Length > 0 Then
                        ' The header info is built once here and passed to every avatar request
                        ' queued in the loop below, so photo downloads carry the same Pepper
                        ' headers as the API calls.
                        Dim objHeaderInfo As EposWebComms.cWebRequest.cHeaderInfo = Nothing
                        MakePepperHeaders(objHeaderInfo)
                        ' The search text goes through UrlEncode2 before it is joined onto
                        ' users?name=. szUserName is passed ByVal, so the caller's own string is
                        ' left unchanged.
                        szUserName = EposDatabase.cUtilities.UrlEncode2(szUserName)
                        Dim objResult = DoPepperGetRequest("users?name=" & szUserName, eLogType)
                        ' An error code of 0 means the GET succeeded. Any other code skips parsing
                        ' altogether.
                        If objResult.m_eErrorCode = 0 Then
                            Dim clsJSON As New EposDatabase.cSimpleJSONRead(objResult.m_szData)
                            Dim clsRet = clsJSON.GetValue("users")
                            If Not clsRet Is Nothing Then
                                ' m_iMaxArray holds the highest index of the users array and is -1
                                ' when the array is empty. For example, a value of 2 makes the
                                ' loop read entries 0, 1 and 2.
                                If clsRet.m_iMaxArray > -1 Then
                                    ' VB evaluates the For upper bound once, on entry. Reassigning
                                    ' clsRet inside the body further down therefore does not
                                    ' change how many users are visited.
                                    For X As Integer = 0 To clsRet.m_iMaxArray
                                        Dim USERID As String = clsJSON.GetString("users", X, "_id")
                                        Dim bdeleted As Boolean = clsJSON.GetBool("users", X, "deleted")
                                        ' Deleted users are dropped before any other field of the
                                        ' entry is read.
                                        If bdeleted = False Then
                                            Dim bshow As Boolean
                                            ' With bShowWithoutPhoto set, the photo flag plays no
                                            ' part in filtering. Otherwise a user whose
                                            ' hasProfilePhoto is false never reaches the result.
                                            If bShowWithoutPhoto Then
                                                bshow = True
                                            Else
                                                bshow = clsJSON.GetBool("users", X, "hasProfilePhoto")
                                            End If
                                            If bshow Then 'have profile phote
                                                Dim sstate As String = clsJSON.GetString("users", X, "state")
                                                ' ToUpper makes the comparison case-insensitive, so
                                                ' "active" and "Active" both pass, while any other
                                                ' state is skipped.
                                                If sstate.ToUpper = "ACTIVE" Then
                                                    Dim objPepperUser As New cPepperUserRec
                                                    objPepperUser.State = sstate
                                                    ' hasProfilePhoto is read again here, apart from the
                                                    ' filter. When bShowWithoutPhoto is True the record
                                                    ' still shows whether the user really has a photo,
                                                    ' and the photo pass after the loop depends on that
                                                    ' flag.
                                                    clsRet = clsJSON.GetValue("users", X, "hasProfilePhoto")
                                                    If Not clsRet Is Nothing Then objPepperUser.m_bhasProfilePhoto = clsRet.BoolValue
                                                    clsRet = clsJSON.GetValue("users", X, "_id")
                                                    If Not clsRet Is Nothing Then
                                                        objPepperUser.USERID = clsRet.StringValue
                                                        ' A photo is looked up only for a non-empty id whose
                                                        ' photo flag is set. Users without a photo never get
                                                        ' a request, and their m_arrPhotoBytes stays
                                                        ' Nothing.
                                                        If objPepperUser.USERID.Length > 0 AndAlso objPepperUser.m_bhasProfilePhoto Then
                                                            ' On a cache hit the stored bytes are reused with no
                                                            ' network call. On a miss an avatar.jpg request is
                                                            ' queued and tagged with the user id, because clsRet
                                                            ' still holds _id at this point. That tag is the key
                                                            ' GetThreadResult uses after the batch runs.
                                                            If m_arrPhotoCache.ContainsKey(objPepperUser.USERID) Then
                                                                objPepperUser.m_arrPhotoBytes = m_arrPhotoCache(objPepperUser.USERID)
                                                            Else
                                                                m_objWebRequests.AddThreadRequest(PepperURL & "users/" & objPepperUser.USERID & "/avatar.jpg", objHeaderInfo, , , clsRet.StringValue)
                                                            End If
                                                        End If
                                                    End If
                                                    clsRet = clsJSON.GetValue("users", X, "fullName")
                                                    If Not clsRet Is Nothing Then objPepperUser.FullName = clsRet.StringValue

                                                    ' Each match grows the array by one with ReDim
                                                    ' Preserve. The first user goes in at index 0
                                                    ' (length 1), and the third at index 2 (length 3).
                                                    ' The order follows the response, with no sorting
                                                    ' here, unlike the checkin methods.
                                                    Dim iCnt As Integer
                                                    If clsResult.m_arrUsers Is Nothing Then
                                                        iCnt = 0
                                                    Else
                                                        iCnt = clsResult.m_arrUsers.Length
                                                    End If
                                                    ReDim Preserve clsResult.m_arrUsers(iCnt)
                                                    clsResult.m_arrUsers(iCnt) = objPepperUser
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                                'now get the photos!
                                If clsResult.m_arrUsers IsNot Nothing AndAlso clsResult.m_arrUsers.Length > 0 Then
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker " & clsResult.m_arrUsers.Length & " Checkins")
                                    ' DoThreadWork runs every queued avatar request and returns a
                                    ' Hashtable. When it returns Nothing, no results are collected
                                    ' and uncached users keep no photo.
                                    Dim mc As Hashtable = m_objWebRequests.DoThreadWork(30, m_iTimeOut, m_szAppPath, m_szVersionString)
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker Complete")
                                    If mc IsNot Nothing Then
                                        For Each objUserRec In clsResult.m_arrUsers
                                            ' Only users that still lack bytes and are flagged as
                                            ' having a photo are looked up. Cache hits from the
                                            ' loop already carry their bytes.
                                            If objUserRec.m_arrPhotoBytes Is Nothing AndAlso objUserRec.m_bhasProfilePhoto Then
                                                ' The result is found by the same user id used as
                                                ' the tag in AddThreadRequest. It is Nothing when no
                                                ' request carried that id.
                                                Dim objImageResult As EposWebComms.cWebRequest.cMultiWebRequest = m_objWebRequests.GetThreadResult(objUserRec.USERID)
                                                If Not objImageResult Is Nothing Then
                                                    If Not objImageResult.m_objResult Is Nothing Then
                                                        ' The bytes and the request URL are copied even when
                                                        ' the download returned no bytes. In that case
                                                        ' m_arrPhotoBytes stays Nothing while PhotoURL is
                                                        ' still set.
                                                        objUserRec.m_arrPhotoBytes = objImageResult.m_objResult.m_arrBytes
                                                        objUserRec.PhotoURL = objImageResult.m_szURL

                                                        ' Only non-null downloads are cached. The
                                                        ' ContainsKey test keeps Add from being called twice
                                                        ' with one id, for example when the same user
                                                        ' appears twice in the response.
                                                        If Not objImageResult.m_objResult.m_arrBytes Is Nothing AndAlso m_arrPhotoCache.ContainsKey(objUserRec.USERID) = False Then
                                                            m_arrPhotoCache.Add(objUserRec.USERID, objImageResult.m_objResult.m_arrBytes)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs End  Thread Worker " & clsResult.m_arrUsers.Length & " Checkins")
                                End If
                            End If
                            ' When the reader reports unread fields, the code only calls Sleep(0),
                            ' which yields the rest of the thread's time slice. The returned
                            ' result is the same either way.
                            If clsJSON.UnReadFields > 0 Then
                                System.Threading.Thread.Sleep(0)
                            End If
                        Else
                            ' The raw error text of the GET is passed back to the caller.
                            clsResult.m_bError = True
                            clsResult.m_szError = objResult.m_szError
                        End If
                    Else
                        clsResult.m_bError = True
                        clsResult.m_szError = "No LocationID Set"
                    End If
                Else
                    clsResult.m_bError = True
                    clsResult.m_szError = "No APIToken Set"
                End If
            Else
                clsResult.m_bError = True
                clsResult.m_szError = "No ApplicationID Set"
            End If
        Else
            clsResult.m_bError = True
            clsResult.m_szError = "No URL Set"
        End If
        Return clsResult
    End Function

    ''' <summary>
    ''' Posts a MANUAL checkin for one user at the configured location. It returns the state, the
    ''' user's full name, the location title and the checkin type as the server echoes them. The
    ''' configuration checks run in the same order as in QueryUsers. On failure the error text is
    ''' passed through GetJsonError first.
    ''' </summary>
    Public Function ManualCheckin(szUserID As String, eLogType As eLogType) As cManualCheckInResult
        Dim clsResult As New cManualCheckInResult
        If PepperURL.Length > 0 Then
            If ApplicationID.Length > 0 Then
                If APIToken.Length > 0 Then
                    If LocationID.Length > 0 Then
                        ' FixUserId is given the user id before the id is placed in the body and
                        ' in the query string.
                        FixUserId(szUserID)
                        Dim szPostData As String = String.Empty
                        Dim objResult As cWebRequestResult
                        Dim szReq As String = String.Empty
                        szReq = String.Empty
                        ' The body is built by string joining as an object with type, userId and
                        ' locationId in that order. Only the last AddJSONField call passes False
                        ' as its final argument.
                        szReq += "{"
                        szReq += AddJSONField("type", "MANUAL", True, True)
                        szReq += AddJSONField("userId", szUserID, True, True)
                        szReq += AddJSONField("locationId", LocationID, True, False)
                        szReq += "}"
                        ' The user id is also sent as a query parameter, so the request path is
                        ' checkins?userId= followed by the id.
                        szPostData = "?userId=" & szUserID
                        objResult = DoPepperPOSTRequest("checkins" & szPostData, szReq, eLogType)
                        ' On success the error fields are set explicitly. Each echoed field is
                        ' copied only when present, and absent ones keep the defaults of the new
                        ' result object.
                        If objResult.m_eErrorCode = 0 Then
                            clsResult.m_bError = False
                            clsResult.m_szError = String.Empty
                            Dim clsJSON As New EposDatabase.cSimpleJSONRead(objResult.m_szData)
                            Dim clsRet = clsJSON.GetValue("state")
                            If Not clsRet Is Nothing Then clsResult.m_szState = clsRet.StringValue
                            clsRet = clsJSON.GetValue("userFullName")
                            If Not clsRet Is Nothing Then clsResult.m_szFullName = clsRet.StringValue
                            clsRet = clsJSON.GetValue("locationTitle")
                            If Not clsRet Is Nothing Then clsResult.m_szlocationTitle = clsRet.StringValue
                            clsRet = clsJSON.GetValue("type")
                            If Not clsRet Is Nothing Then clsResult.m_szType = clsRet.StringValue
                        Else
                            clsResult.m_bError = True
                            ' GetJsonError is applied to the failure text before it is stored.
                            clsResult.m_szError = GetJsonError(objResult.m_szError)
                        End If
                    Else
                        clsResult.m_bError = True
                        clsResult.m_szError = "No LocationID Set"
                    End If
                Else
                    clsResult.m_bError = True
                    clsResult.m_szError = "No APIToken Set"
                End If
            Else
                clsResult.m_bError = True
                clsResult.m_szError = "No ApplicationID Set"
            End If
        Else
            clsResult.m_bError = True
            clsResult.m_szError = "No URL Set"
        End If
        Return clsResult
    End Function

    ''' <summary>
    ''' Returns one "name": "value" fragment with no braces and no trailing comma, and inserts the
    ''' value as given. For example, ("title", "Till 1") gives "title": "Till 1". RegisterPOS wraps
    ''' this fragment in braces to form its whole body.
    ''' </summary>
    Private Function AddJsonSting(szField As String, szVal As String) As String
        Dim D As String = String.Empty
        D &= """" & szField & """: "
        D &= """" & szVal & """"
        Return D
    End Function

    ''' <summary>
    ''' Lists the registers under LocationID, keeping each one's id and title. No configuration is
    ''' checked first: LocationID goes straight into the path, and the request is always logged as
    ''' eLogType.API.
    ''' </summary>
    Public Function GetRegisters() As cGetRegistersResult
        Dim clsResult As New cGetRegistersResult
        Dim objResult As cWebRequestResult
        objResult = DoPepperGetRequest("locations/" & LocationID & "/registers", eLogType.API)
        If objResult.m_eErrorCode = 0 Then
            Dim clsJSON As New EposDatabase.cSimpleJSONRead(objResult.m_szData)
            Dim clsRet = clsJSON.GetValue("registers")
            If Not clsRet Is Nothing Then
                If clsRet.m_iMaxArray > -1 Then
                    For X As Integer = 0 To clsRet.m_iMaxArray
                        ' Since X counts up from 0, ReDim Preserve to X grows the array by one on
                        ' each pass. The register object is created before its fields are read, so
                        ' an entry missing _id or title still appears with that field left at its
                        ' default.
                        ReDim Preserve clsResult.m_arrRegisters(X)
                        clsResult.m_arrRegisters(X) = New cPepperRegister
                        ' The loop's upper bound was fixed on entry, so reusing clsRet here does
                        ' not shorten or lengthen the loop.
                        clsRet = clsJSON.GetValue("registers", X, "_id")
                        If Not clsRet Is Nothing Then clsResult.m_arrRegisters(X).m_szID = clsRet.StringValue
                        clsRet = clsJSON.GetValue("registers", X, "title")
                        If Not clsRet Is Nothing Then clsResult.m_arrRegisters(X).m_szTitle = clsRet.StringValue
                    Next
                End If
            End If
            ' This only yields the thread when fields were left unread, and it leaves the result
            ' untouched.
            If clsJSON.UnReadFields > 0 Then
                Thread.Sleep(0)
            End If
        Else
            ' The raw error text is returned, and m_arrRegisters stays Nothing.
            clsResult.m_bError = True
            clsResult.m_szError = objResult.m_szError
        End If

        Return clsResult
    End Function

    ''' <summary>
    ''' With an empty id this lists every location, and with an id it fetches that single location.
    ''' szLocationID must not be Nothing, since .Length is read on it directly. The response is
    ''' accepted either as a locations array or as one bare location object.
    ''' </summary>
    Public Function GetLocations(szLocationID As String) As cGetLocationsResult
        Dim clsResult As New cGetLocationsResult
        Dim objResult As cWebRequestResult
        If szLocationID.Length > 0 Then
            objResult = DoPepperGetRequest("locations/" & szLocationID, eLogType.API)
        Else
            objResult = DoPepperGetRequest("locations", eLogType.API)
        End If
        If objResult.m_eErrorCode = 0 Then
            Dim clsJSON As New EposDatabase.cSimpleJSONRead(objResult.m_szData)
            Dim clsRet = clsJSON.GetValue("locations")
            If Not clsRet Is Nothing Then
                ' When the locations array exists but is empty, m_arrLocations stays Nothing and
                ' the single-object fallback below is not tried.
                If clsRet.m_iMaxArray > -1 Then
                    For X As Integer = 0 To clsRet.m_iMaxArray
                        ReDim Preserve clsResult.m_arrLocations(X)
                        clsResult.m_arrLocations(X) = New cPepperLocation
                        clsRet = clsJSON.GetValue("locations", X, "_id")
                        If Not clsRet Is Nothing Then clsResult.m_arrLocations(X).m_szLocation = clsRet.StringValue
                        clsRet = clsJSON.GetValue("locations", X, "title")
                        If Not clsRet Is Nothing Then clsResult.m_arrLocations(X).m_szDescription = clsRet.StringValue
                    Next
                End If
            Else
                ' Without a locations key the response is read as one location. For example,
                ' {"_id":"abc","title":"Bar"} gives a one-element array with m_szLocation "abc"
                ' and m_szDescription "Bar". When there is no top-level _id either, the array
                ' stays Nothing and no error is set.
                clsRet = clsJSON.GetValue("_id")
                If Not clsRet Is Nothing Then
                    ReDim Preserve clsResult.m_arrLocations(0)
                    clsResult.m_arrLocations(0) = New cPepperLocation
                    clsRet = clsJSON.GetValue("_id")
                    If Not clsRet Is Nothing Then clsResult.m_arrLocations(0).m_szLocation = clsRet.StringValue
                    clsRet = clsJSON.GetValue("title")
                    If Not clsRet Is Nothing Then clsResult.m_arrLocations(0).m_szDescription = clsRet.StringValue
                End If
            End If
            If clsJSON.UnReadFields > 0 Then
                Thread.Sleep(0)
            End If
        Else
            clsResult.m_bError = True
            clsResult.m_szError = objResult.m_szError
        End If

        Return clsResult
    End Function

    ''' <summary>
    ''' Registers this terminal under LocationID, using m_szTerminalDescription as the title. Only
    ''' success or failure is reported, through a cManualCheckInResult, and the response body is
    ''' never read. No configuration checks run before the POST.
    ''' </summary>
    Public Function RegisterPOS() As cManualCheckInResult
        Dim clsResult As New cManualCheckInResult
        Dim objResult As cWebRequestResult
        Dim szReq As String = String.Empty
        ' For a description of "Till 1" the body sent is {"title": "Till 1"}.
        szReq += "{"
        szReq += AddJsonSting("title", m_szTerminalDescription)
        szReq += "}"
        objResult = DoPepperPOSTRequest("locations/" & LocationID & "/registers", szReq)
        If objResult.m_eErrorCode = 0 Then
            clsResult.m_bError = False
            clsResult.m_szError = String.Empty
        Else
            clsResult.m_bError = True
            clsResult.m_szError = objResult.m_szError
        End If
        Return clsResult
    End Function

    ''' <summary>
    ''' Emptying the cache makes the next user or checkin query download every avatar again. A
    ''' Nothing cache is tolerated here, but the query methods call ContainsKey on it without a
    ''' check, so they need the cache to exist.
    ''' </summary>
    Public Sub ClearImageCache()
        If m_arrPhotoCache IsNot Nothing Then m_arrPhotoCache.Clear()
    End Sub

    ''' <summary>
    ''' Returns one user's checkins, keeping only those at the configured LocationID, sorted by name
    ''' and with avatar photos attached. FixUserId runs before any check. The configuration is then
    ''' checked in order, and finally the user id must be non-empty. A server error about ObjectId
    ''' casting is turned into a localized invalid-user message.
    ''' </summary>
    Public Function GetPepperCustomerCheckins(szAppPath As String, ByVal szUserID As String, eLogType As eLogType) As cGetPepperTabsResult
        Dim clsResult As New cGetPepperTabsResult
        FixUserId(szUserID)

        If PepperURL.Length > 0 Then
            If ApplicationID.Length > 0 Then
                If APIToken.Length > 0 Then
                    If LocationID.Length > 0 Then
                        ' The user id is tested only after FixUserId has run on it.
                        If szUserID.Length > 0 Then
                            EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperCustomerCheckins Start UserID: " & szUserID)
                            Dim objGetCheckinsResult As cWebRequestResult = DoPepperGetRequest("users/" & szUserID & "/checkins", eLogType.None)

                            If objGetCheckinsResult.m_eErrorCode = 0 Then
                                Dim clsJSON As New EposDatabase.cSimpleJSONRead(objGetCheckinsResult.m_szData)
                                ' Requests queued by earlier calls are cleared first, so the
                                ' DoThreadWork below runs only the avatars queued for this result.
                                m_objWebRequests.ClearThradRequests()
                                Dim szHeader = ""
                                Dim objHeaderInfo As EposWebComms.cWebRequest.cHeaderInfo = Nothing
                                MakePepperHeaders(objHeaderInfo)
                                'save them all in array list for sorting
                                Dim arr As New ArrayList
                                Dim X As Integer
                                Dim Rec As cPepperCheckinRec
                                Dim clsRet = clsJSON.GetValue("checkins")
                                If Not clsRet Is Nothing Then
                                    If clsRet.m_iMaxArray > -1 Then
                                        ' Each checkin becomes a record. Any field missing from
                                        ' the JSON keeps the record's default, and dates are read
                                        ' through DateValue.
                                        For X = 0 To clsRet.m_iMaxArray
                                            Rec = New cPepperCheckinRec
                                            clsRet = clsJSON.GetValue("checkins", X, "type")
                                            If Not clsRet Is Nothing Then Rec.m_szType = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "userid")
                                            If Not clsRet Is Nothing Then
                                                Rec.UserId = clsRet.StringValue
                                                If clsRet.StringValue.Length > 0 Then
                                                    ' Avatar requests are queued for every checkin with
                                                    ' a non-empty user id, before the location filter
                                                    ' below. A user whose checkins are all at another
                                                    ' location can still be downloaded even though that
                                                    ' user never appears in the result.
                                                    If m_arrPhotoCache.ContainsKey(clsRet.StringValue) Then
                                                        Rec.m_arrPhotoBytes = m_arrPhotoCache(clsRet.StringValue)
                                                    Else
                                                        m_objWebRequests.AddThreadRequest(PepperURL & "users/" & clsRet.StringValue & "/avatar.jpg", objHeaderInfo, , , clsRet.StringValue)
                                                    End If
                                                End If
                                            End If
                                            clsRet = clsJSON.GetValue("checkins", X, "tenantId")
                                            If Not clsRet Is Nothing Then Rec.m_szTenantId = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "userfullname")
                                            If Not clsRet Is Nothing Then Rec.FullName = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "_id")
                                            If Not clsRet Is Nothing Then Rec.m_szid = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "state")
                                            If Not clsRet Is Nothing Then Rec.m_szState = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "updated")
                                            If Not clsRet Is Nothing Then Rec.m_dtUpdated = clsRet.DateValue
                                            clsRet = clsJSON.GetValue("checkins", X, "created")
                                            If Not clsRet Is Nothing Then Rec.m_dtCreated = clsRet.DateValue
                                            clsRet = clsJSON.GetValue("checkins", X, "locationId")
                                            If Not clsRet Is Nothing Then Rec.LocationID = clsRet.StringValue
                                            clsRet = clsJSON.GetValue("checkins", X, "locationTitle")
                                            If Not clsRet Is Nothing Then Rec.m_szLocationTitle = clsRet.StringValue
                                            'weed tabs only for the passed location
                                            If Rec.LocationID = LocationID Then
                                                ' Only checkins whose locationId equals the
                                                ' configured LocationID are kept for sorting.
                                                arr.Add(Rec)
                                            End If
                                        Next
                                    End If
                                End If

                                ' srtRec serves only as the comparer handed to ArrayList.Sort,
                                ' with its SortOrder set to name ascending. The sorted records are
                                ' then copied one by one into the result array. For example, two
                                ' kept checkins give an array of length 2 in name order.
                                If arr.Count > 0 Then
                                    Dim srtRec As New cPepperCheckinRec
                                    srtRec.SortOrder = cPepperCheckinRec.eSortOrder.eNameAsc 'sort by name
                                    arr.Sort(srtRec)
                                    For Each Rec In arr
                                        Dim iCnt As Integer
                                        If clsResult.m_arrCheckins Is Nothing Then
                                            iCnt = 0
                                        Else
                                            iCnt = clsResult.m_arrCheckins.Length
                                        End If
                                        ReDim Preserve clsResult.m_arrCheckins(iCnt)
                                        clsResult.m_arrCheckins(iCnt) = Rec
                                    Next
                                End If
                                ' The duration logged covers only the checkins GET, not the avatar
                                ' downloads that follow.
                                EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs End Duration: " & objGetCheckinsResult.m_dSeconds)
                                'now get the photos!
                                If clsResult.m_arrCheckins IsNot Nothing AndAlso clsResult.m_arrCheckins.Length > 0 Then
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker " & clsResult.m_arrCheckins.Length & " Checkins")
                                    ' The queued avatar requests run here as one batch. When the
                                    ' Hashtable comes back Nothing, the uncached checkins keep no
                                    ' photo.
                                    Dim mc As Hashtable = m_objWebRequests.DoThreadWork(30, m_iTimeOut, m_szAppPath, m_szVersionString)
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker Complete")
                                    If mc IsNot Nothing Then
                                        For Each objCheckin In clsResult.m_arrCheckins
                                            ' Unlike QueryUsers there is no photo flag to test, so
                                            ' every checkin still lacking bytes is looked up by
                                            ' its UserId.
                                            If objCheckin.m_arrPhotoBytes Is Nothing Then
                                                Dim objImageResult As EposWebComms.cWebRequest.cMultiWebRequest = m_objWebRequests.GetThreadResult(objCheckin.UserId)
                                                If Not objImageResult Is Nothing Then
                                                    If Not objImageResult.m_objResult Is Nothing Then
                                                        objCheckin.m_arrPhotoBytes = objImageResult.m_objResult.m_arrBytes
                                                        objCheckin.m_szPhotoURL = objImageResult.m_szURL

                                                        ' Only a non-null download is cached, and only once
                                                        ' per user id, so a user with several checkins is
                                                        ' added a single time.
                                                        If Not objImageResult.m_objResult.m_arrBytes Is Nothing AndAlso m_arrPhotoCache.ContainsKey(objCheckin.UserId) = False Then
                                                            m_arrPhotoCache.Add(objCheckin.UserId, objImageResult.m_objResult.m_arrBytes)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                    EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs End  Thread Worker " & clsResult.m_arrCheckins.Length & " Checkins")
                                End If
                            Else
                                clsResult.m_bError = True
                                clsResult.m_szError = GetJsonError(objGetCheckinsResult.m_szError)
                                ' The test lowercases the message, so any casing of "cast to
                                ' objectid failed" is replaced with the localized text from
                                ' cUsrTxt.Txt. Other errors are passed on exactly as GetJsonError
                                ' returned them.
                                If clsResult.m_szError.ToLower.IndexOf("cast to objectid failed") > -1 Then clsResult.m_szError = EposDatabase.cUsrTxt.Txt("Invalid Pepper User Code")
                            End If
                        Else
                            clsResult.m_bError = True
                            clsResult.m_szError = "No Pepper User ID"
                        End If
                    Else
                        clsResult.m_bError = True
                        clsResult.m_szError = "No Pepper Location ID"
                    End If
                Else
                    clsResult.m_bError = True
                    clsResult.m_szError = "No Pepper Auth Token"
                End If
            Else
                clsResult.m_bError = True
                clsResult.m_szError = "No Pepper Application ID"
            End If
        Else
            clsResult.m_bError = True
            clsResult.m_szError = "No Pepper URL Configured"
        End If
        Return clsResult
    End Function

    ''' <summary>
    ''' Returns all checkins at the configured location, sorted by name and with avatar photos
    ''' attached. It matches GetPepperCustomerCheckins except that it applies no location filter and
    ''' returns the HTTP status code.
    ''' </summary>
    Public Function GetPepperTabs(eLogType As eLogType) As cGetPepperTabsResult
        Dim clsResult As New cGetPepperTabsResult

        If PepperURL.Length > 0 Then
            If ApplicationID.Length > 0 Then
                If APIToken.Length > 0 Then
                    If LocationID.Length > 0 Then
                        EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start")
                        Dim objGetCheckinsResult As cWebRequestResult = DoPepperGetRequest("locations/" & LocationID & "/checkins", eLogType)
                        ' The status code is copied before the error check, so the caller sees it
                        ' on failed requests too.
                        clsResult.m_iStatusCode = objGetCheckinsResult.m_iStatusCode
                        If objGetCheckinsResult.m_eErrorCode = 0 Then
                            Dim clsJSON As New EposDatabase.cSimpleJSONRead(objGetCheckinsResult.m_szData)
                            ' The thread queue is cleared first, so the batch run later downloads
                            ' only the avatars queued during this call.
                            m_objWebRequests.ClearThradRequests()
                            Dim szHeader = ""
                            Dim objHeaderInfo As EposWebComms.cWebRequest.cHeaderInfo = Nothing
                            MakePepperHeaders(objHeaderInfo)
                            'save them all in array list for sorting
                            Dim arr As New ArrayList
                            Dim X As Integer
                            Dim Rec As cPepperCheckinRec
                            Dim clsRet = clsJSON.GetValue("checkins")
                            If Not clsRet Is Nothing Then
                                If clsRet.m_iMaxArray > -1 Then
                                    For X = 0 To clsRet.m_iMaxArray
                                        Rec = New cPepperCheckinRec
                                        clsRet = clsJSON.GetValue("checkins", X, "type")
                                        If Not clsRet Is Nothing Then Rec.m_szType = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "userid")
                                        If Not clsRet Is Nothing Then
                                            Rec.UserId = clsRet.StringValue
                                            If clsRet.StringValue.Length > 0 Then
                                                If m_arrPhotoCache.ContainsKey(clsRet.StringValue) Then
                                                    Rec.m_arrPhotoBytes = m_arrPhotoCache(clsRet.StringValue)
                                                Else
                                                    ' Cache misses are queued under the user id, which
                                                    ' is the key the photo pass uses to pick up each
                                                    ' result.
                                                    m_objWebRequests.AddThreadRequest(PepperURL & "users/" & clsRet.StringValue & "/avatar.jpg", objHeaderInfo, , , clsRet.StringValue)
                                                End If
                                            End If
                                        End If
                                        clsRet = clsJSON.GetValue("checkins", X, "tenantId")
                                        If Not clsRet Is Nothing Then Rec.m_szTenantId = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "userfullname")
                                        If Not clsRet Is Nothing Then Rec.FullName = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "_id")
                                        If Not clsRet Is Nothing Then Rec.m_szid = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "state")
                                        If Not clsRet Is Nothing Then Rec.m_szState = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "updated")
                                        If Not clsRet Is Nothing Then Rec.m_dtUpdated = clsRet.DateValue
                                        clsRet = clsJSON.GetValue("checkins", X, "created")
                                        If Not clsRet Is Nothing Then Rec.m_dtCreated = clsRet.DateValue
                                        clsRet = clsJSON.GetValue("checkins", X, "locationId")
                                        If Not clsRet Is Nothing Then Rec.LocationID = clsRet.StringValue
                                        clsRet = clsJSON.GetValue("checkins", X, "locationTitle")
                                        If Not clsRet Is Nothing Then Rec.m_szLocationTitle = clsRet.StringValue
                                        ' Every checkin is kept here, because the endpoint already
                                        ' returns a single location's checkins.
                                        arr.Add(Rec)
                                    Next
                                End If
                            End If
                            If arr.Count > 0 Then
                                Dim srtRec As New cPepperCheckinRec
                                srtRec.SortOrder = cPepperCheckinRec.eSortOrder.eNameAsc 'sort by name
                                ' The comparer record sorts the list by name ascending before it
                                ' is copied into m_arrCheckins one element at a time.
                                arr.Sort(srtRec)
                                For Each Rec In arr
                                    Dim iCnt As Integer
                                    If clsResult.m_arrCheckins Is Nothing Then
                                        iCnt = 0
                                    Else
                                        iCnt = clsResult.m_arrCheckins.Length
                                    End If
                                    ReDim Preserve clsResult.m_arrCheckins(iCnt)
                                    clsResult.m_arrCheckins(iCnt) = Rec
                                Next
                            End If
                            EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs End Duration: " & objGetCheckinsResult.m_dSeconds)
                            'now get the photos!
                            If clsResult.m_arrCheckins IsNot Nothing AndAlso clsResult.m_arrCheckins.Length > 0 Then
                                EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker " & clsResult.m_arrCheckins.Length & " Checkins")
                                ' DoThreadWork runs the queued avatar requests. A Nothing return
                                ' leaves the uncached checkins without photos.
                                Dim mc As Hashtable = m_objWebRequests.DoThreadWork(30, m_iTimeOut, m_szAppPath, m_szVersionString)
                                EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs Start Thread Worker Complete")
                                If mc IsNot Nothing Then
                                    For Each objCheckin In clsResult.m_arrCheckins
                                        ' Checkins that already got cached bytes in the loop are
                                        ' skipped. Every other checkin is matched to its download
                                        ' by UserId.
                                        If objCheckin.m_arrPhotoBytes Is Nothing Then
                                            Dim objImageResult As EposWebComms.cWebRequest.cMultiWebRequest = m_objWebRequests.GetThreadResult(objCheckin.UserId)
                                            If Not objImageResult Is Nothing Then
                                                If Not objImageResult.m_objResult Is Nothing Then
                                                    objCheckin.m_arrPhotoBytes = objImageResult.m_objResult.m_arrBytes
                                                    objCheckin.m_szPhotoURL = objImageResult.m_szURL

                                                    ' The cache gains only non-null downloads, and each
                                                    ' user id is added at most once.
                                                    If Not objImageResult.m_objResult.m_arrBytes Is Nothing AndAlso m_arrPhotoCache.ContainsKey(objCheckin.UserId) = False Then
                                                        m_arrPhotoCache.Add(objCheckin.UserId, objImageResult.m_objResult.m_arrBytes)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                                EposDatabase.cLog.Log(m_szAppPath, eLogType, "GetPepperTabs End  Thread Worker " & clsResult.m_arrCheckins.Length & " Checkins")
                            End If
                        Else
                            clsResult.m_bError = True
                            ' Errors go through GetJsonError with no further mapping of the
                            ' message.
                            clsResult.m_szError = GetJsonError(objGetCheckinsResult.m_szError)
                        End If
                    Else
                        clsResult.m_bError = True
                        clsResult.m_szError = "No Pepper Location ID"
                    End If
                Else
                    clsResult.m_bError = True
                    clsResult.m_szError = "No Pepper Auth Token"
                End If
            Else
                clsResult.m_bError = True
                clsResult.m_szError = "No Pepper Application ID"
            End If
        Else
            clsResult.m_bError = True
            clsResult.m_szError = "No Pepper URL Configured"
        End If
        Return clsResult
    End Function

    Public Function DoPreAuth(szOrderID As String) As cDoPreAuthResult
        Dim clsResult As New cDoPreAuthResult

        Return clsResult
    End Function
#End Region


End Class
