' Looks up one table booking and maps it into a cGetBookingInfoResult, using whichever reservation
' backend m_eInterface selects. The rcloudv5 path goes through a cRCloudRequests object and keeps
' the last good result in m_objLastBookingCache. The dmn path makes GET calls to the v4/bookings
' endpoint, then optionally to v4/users, and merges notes, labels and deposits. The rcloudv4 path
' makes one OAuth GET and reads many JSON fields, resolving IDs through the class's table, special
' request, customer type, channel and interest lookups. The interface must be opened first; the
' method does this itself when m_bInit is False.
Option Explicit On
Option Strict On 

Imports EposDatabase.cUtilities

Partial Public Class cResTableInterface

#Region "General Variables"

    'Caches for general use 
#End Region

#Region "Interface Function"


#Region "Email List Interface"

    ''' <summary>
    ''' Which key is used depends on the backend: szResCheckID for rcloudv5 and rcloudv4,
    ''' szBookingRef only for dmn. The result starts as a success with no error text, and a branch
    ''' sets m_bError only when it fails. Some paths can return with no error and no booking data:
    ''' the alchemy case, and a dmn reply without payload.bookings. m_bCustomerFound is only set by
    ''' the rcloudv5 and dmn success paths.
    ''' </summary>
    Public Function GetBookingInfo(ByVal szResCheckID As String, ByVal szBookingRef As String) As cGetBookingInfoResult
        Dim me_ret As New cGetBookingInfoResult
        Dim objWebResult As EposWebComms.cWebRequest.cWebRequestResult

        ' Clears the error fields first so that every path that does not fail returns an empty
        ' error string rather than whatever the result class would otherwise hold.
        me_ret.m_szError = String.Empty
        me_ret.m_bError = False

        ' Opens the interface on first use, so callers do not have to open it before calling this
        ' method.
        If m_bInit = False Then OpenInterfaceProc()

        Select Case m_eInterface
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.rcloudv5

                ' The request object is built on every rcloudv5 call, even when the cache supplies
                ' the result, and it is disposed after mapping. The last argument is passed as an
                ' empty string.
                Dim objDMNInterface As New cRCloudRequests(mainModule.gblOptions.cThisECR,
                                                           m_szAppPath,
                                                           m_szIP, m_iTimeout,
                                                           m_szAppID,
                                                           Me.TableLocation,
                                                           m_szCompanyCode,
                                                           String.Empty)

                ' objres is declared with no initializer, so it is Nothing until the cache check
                ' or the web call assigns it; the Is Nothing test below depends on that.
                Dim objres As cRCloudRequests.cGetBookingResult
                ' Reuse the last successful rcloudv5 result when its ResCheckID equals
                ' szResCheckID. That saves a web call; any other case fetches by szResCheckID.
                If m_objLastBookingCache Is Nothing = False AndAlso
                   m_objLastBookingCache.m_objBooking Is Nothing = False AndAlso
                   m_objLastBookingCache.m_objBooking.ResCheckID = szResCheckID Then
                    objres = m_objLastBookingCache
                End If
                If objres Is Nothing Then
                    ' A cache miss, or a cache with no booking, goes to the backend using
                    ' szResCheckID.
                    objres = objDMNInterface.GetBooking(szResCheckID)
                End If

                ' Only a successful result replaces the cache. A failed lookup leaves the previous
                ' good booking cached, so a later call with that booking's ResCheckID is still
                ' served from memory.
                If objres.m_bError = False Then
                    m_objLastBookingCache = objres
                    me_ret.m_bCustomerFound = True
                    me_ret.m_dtVisitDate = objres.m_objBooking.m_dtstart_time

                    me_ret.m_iCovers = objres.m_objBooking.m_iCovers
                    ' This backend only supplies a single CustomerName, so the whole name goes
                    ' into m_szFirstName and the email, last name and telephone are blanked.
                    me_ret.m_szBookingRef = objres.m_objBooking.BookingRef
                    me_ret.m_szEmail = String.Empty
                    me_ret.m_szFirstName = objres.m_objBooking.CustomerName
                    me_ret.m_szLastname = String.Empty
                    me_ret.m_szTelephone = String.Empty
                    me_ret.m_dtLeaveTime = objres.m_objBooking.m_dtend_time
                    me_ret.m_szRequests = objres.m_objBooking.m_szRequest
                    me_ret.m_arrKeyboards = objres.m_objBooking.m_arrKeyboards
                    me_ret.m_arrPreOrderItems = objres.m_objBooking.m_arrPreOrderItems

                Else
                    ' The error text goes through cUsrTxt.Txt, so callers receive user-facing text
                    ' rather than the backend's own error.
                    me_ret.m_szError = EposDatabase.cUsrTxt.Txt("Booking Not Found")
                    me_ret.m_bError = True
                End If

                ' The request object is disposed whether or not the lookup succeeded.
                objDMNInterface.Dispose()
                objDMNInterface = Nothing

            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.dmn
                'the design my night latest interface
                Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
                Dim objSecondaryCustomerWebResult As EposWebComms.cWebRequest.cWebRequestResult
                ' The header value is APPID and ResSecondSecret joined by a colon. The log line
                ' below writes only APPID followed by asterisks.
                objHeaders.AddHeader("Authorization", APPID & ":" & Me.ResSecondSecret)

                Dim szDomain As String = MakeDMNUrl()
                Dim szParams As String = String.Empty
                ' The query is keyed by szBookingRef, not szResCheckID. forceMain and status=all
                ' are sent with every dmn booking lookup.
                AddParams(szParams, "booking_id=" & szBookingRef)
                AddParams(szParams, "forceMain=1")
                AddParams(szParams, "status=all")
                EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "GetBookingInfo Call: " & szDomain & "v4/bookings" & szParams & " HEADER: Authorization " & APPID & ":***")
                ' The shared m_objWebRequests timeout is set before the booking call. The later
                ' v4/users call reuses the same object and therefore the same timeout.
                m_objWebRequests.TimeOutSeconds = m_iTimeout
                objWebResult = m_objWebRequests.DoGETRequest(szDomain & "v4/bookings" & szParams, objHeaders, "application/json", "application/json")
                ' Only eError stops the dmn path. Any other result code goes on to JSON parsing
                ' with whatever m_szData holds.
                If objWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    'web comms error
                    me_ret.m_bError = True
                    me_ret.m_szError = objWebResult.m_szError
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "GetBookingInfo Err: " & objWebResult.m_szError)
                    ' Exit Select jumps straight to Return with m_bError already True.
                    Exit Select
                End If
                Dim objCodeJSON As New EposDatabase.cSimpleJSONRead(objWebResult.m_szData)
                EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "GetBookingInfo Data: " & objWebResult.m_szData)
                'now we have the code lets move onto the actual guest
                Dim objValue As EposDatabase.cSimpleJSONRead.cFieldRec
                objValue = objCodeJSON.GetValue("payload.bookings")
                ' When payload.bookings is absent, the method returns with no error and nothing
                ' filled in. Callers cannot tell this apart from an empty success unless they
                ' check the booking fields.
                If objValue Is Nothing Then Exit Select
                ' m_iMaxArray is the highest index, so an empty array gives -1 and falls through
                ' to "Booking Not Found". One booking gives 0, so the loop runs only for I = 0.
                If objValue.m_iMaxArray > -1 Then
                    Dim objCustomer As cDesignMyNightBookingRec = Nothing
                    For I = 0 To objValue.m_iMaxArray
                        'we have data, process it into something useful
                        objCustomer = New cDesignMyNightBookingRec
                        objCustomer.Decode(objCodeJSON, I)
                        me_ret.m_bCustomerFound = True
                        ' The visit date is built from the booking date plus its separate time
                        ' string.
                        me_ret.m_dtVisitDate = MakeDateFromTimeString(objCustomer.m_dtDateOfBooking, objCustomer.m_szTime)
                        ' The leave time is set only when a positive duration is given. For
                        ' example, a 19:00 visit with a duration of 90 gives 20:30. With no
                        ' duration, m_dtLeaveTime is left as it was.
                        If objCustomer.m_iDuration > 0 Then me_ret.m_dtLeaveTime = me_ret.m_dtVisitDate.AddMinutes(objCustomer.m_iDuration)
                        me_ret.CustomField = objCustomer.CustomFieldValue
                        me_ret.m_iCovers = objCustomer.m_iNum_people
                        ' The numeric booking id returned by the server is what goes back as the
                        ' booking reference, not the szBookingRef that was passed in.
                        me_ret.m_szBookingRef = CStr(objCustomer.m_lBooking_id)
                        me_ret.m_szEmail = objCustomer.m_szEmail
                        me_ret.m_szFirstName = objCustomer.m_szFirst_name
                        me_ret.m_szLastname = objCustomer.m_szLast_name
                        me_ret.m_szTelephone = objCustomer.m_szPhone
                        me_ret.m_arrLabels = objCustomer.m_arrLabels
                        me_ret.m_arrAssignedAreas = objCustomer.m_arrAssignedAreas
                        me_ret.Info = objCustomer.Info
                        ' Customer comments build up in three stages, in this order: booking
                        ' notes, then notes from the user record, then the booking's comment
                        ' lines. Each line is joined with CRLF. The Length check keeps a separator
                        ' off the front of the text.
                        me_ret.m_szCustomerComments = String.Empty
                        If objCustomer.m_arrNotes Is Nothing = False AndAlso
                           objCustomer.m_arrNotes.Count > 0 Then
                            For Each szLine As String In objCustomer.m_arrNotes
                                If me_ret.m_szCustomerComments.Length > 0 Then
                                    me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & vbCrLf
                                End If
                                me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & szLine
                            Next
                        End If

                        'now allow for a secondary look up from the get user api function
                        If objCustomer.m_szUser_id Is Nothing = False AndAlso
                           objCustomer.m_szUser_id.Length > 0 Then
                            ' This secondary lookup is made only when the booking carries a user
                            ' id. A failed call is ignored, so the booking data gathered so far is
                            ' still returned.
                            objSecondaryCustomerWebResult = m_objWebRequests.DoGETRequest(szDomain & "v4/users/" & objCustomer.m_szUser_id, objHeaders, "application/json", "application/json")
                            If objSecondaryCustomerWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                'web comms error, just ignore and proceed
                            Else
                                Dim objSecondaryCustJson As New EposDatabase.cSimpleJSONRead(objSecondaryCustomerWebResult.m_szData)
                                Dim objSecondeaMainCust As New cDesignMyNightCustomerRec
                                objSecondeaMainCust.Decode(objSecondaryCustJson)
                                If objSecondeaMainCust.m_arrLabels Is Nothing = False AndAlso
                                   objSecondeaMainCust.m_arrLabels.Count > 0 Then
                                    ' Labels from the user record are added after the booking's
                                    ' own labels. A new list is created only when the booking
                                    ' supplied none.
                                    If me_ret.m_arrLabels Is Nothing Then me_ret.m_arrLabels = New ArrayList
                                    For Each szLine As String In objSecondeaMainCust.m_arrLabels
                                        me_ret.m_arrLabels.Add(szLine)
                                    Next
                                End If
                                'grab the comments
                                If objSecondeaMainCust.m_arrNotes Is Nothing = False AndAlso
                                   objSecondeaMainCust.m_arrNotes.Count > 0 Then
                                    For Each szLine As String In objSecondeaMainCust.m_arrNotes
                                        If me_ret.m_szCustomerComments.Length > 0 Then
                                            me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & vbCrLf
                                        End If
                                        me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & szLine
                                    Next
                                End If
                            End If


                        End If
                        'collect together the comments
                        If objCustomer.m_arrComments Is Nothing = False AndAlso
                           objCustomer.m_arrComments.Length > 0 Then
                            ' The booking's own comment lines are added last, after any
                            ' user-record notes.
                            For Each szLine As String In objCustomer.m_arrComments
                                If me_ret.m_szCustomerComments.Length > 0 Then
                                    me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & vbCrLf
                                End If
                                me_ret.m_szCustomerComments = me_ret.m_szCustomerComments & szLine
                            Next
                        End If
                        ' Admin notes become booking comments and are joined with CRLF the same
                        ' way. They are kept apart from the customer comments.
                        me_ret.m_szBookingComments = String.Empty
                        If objCustomer.m_arrAdminNotes Is Nothing = False AndAlso
                           objCustomer.m_arrAdminNotes.Length > 0 Then
                            For Each szLine As String In objCustomer.m_arrAdminNotes
                                If me_ret.m_szBookingComments.Length > 0 Then
                                    me_ret.m_szBookingComments = me_ret.m_szBookingComments & vbCrLf
                                End If
                                me_ret.m_szBookingComments = me_ret.m_szBookingComments & szLine
                            Next
                        End If

                        'grab the deposits
                        If objCustomer.m_arrDeposits Is Nothing = False AndAlso
                           objCustomer.m_arrDeposits.Length > 0 Then
                            ' Each deposit record that is not Nothing is appended by growing
                            ' m_arrPayments by one slot. Starting from Nothing, the first deposit
                            ' uses index 0, giving an array of length 1; the next one uses index
                            ' 1, and so on.
                            For Each pay As cRoomDepositRec In objCustomer.m_arrDeposits
                                If pay Is Nothing = False Then
                                    Dim iArr As Integer
                                    If me_ret.m_arrPayments Is Nothing Then
                                        iArr = 0
                                    Else
                                        iArr = me_ret.m_arrPayments.Length
                                    End If
                                    ' ReDim Preserve keeps any payments already copied while
                                    ' adding the new slot at index iArr.
                                    ReDim Preserve me_ret.m_arrPayments(iArr)
                                    'copy over
                                    me_ret.m_arrPayments(iArr) = pay
                                End If
                            Next
                        End If
                        ' Exit For means only the first booking in the array is ever mapped, even
                        ' if the server returns more than one.
                        Exit For
                    Next
                    'add in the pos transactions
                    me_ret.m_arrPosTransactions = objCustomer.GetPosTransaction()
                Else
                    ' This is reached only when payload.bookings exists but holds no entries.
                    me_ret.m_szError = EposDatabase.cUsrTxt.Txt("Booking Not Found")
                    me_ret.m_bError = True
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "GetBookingInfo Err: " & me_ret.m_szError)

                End If
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.rcloudv4
                'r cloud v4 interface
                Dim objWebResults As EposWebComms.cWebRequest.cWebRequestResult
                ' The booking is fetched through the OAuth helper, using a path built from
                ' TableLocation and szResCheckID.
                objWebResults = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & TableLocation & "/Booking/" & szResCheckID, "", m_eLogType)
                ' Only eNoError is treated as success. Every other code copies the request's error
                ' text into the result.
                If objWebResults.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    Dim objJSON As New EposDatabase.cSimpleJSONRead(objWebResults.m_szData)
                    Dim objValue As EposDatabase.cSimpleJSONRead.cFieldRec
                    ' GetValue returns Nothing for a missing key, so each field is assigned only
                    ' when it is present and otherwise keeps its existing value. The GetDate,
                    ' GetString and GetBool helpers are used directly without that check.
                    objValue = objJSON.GetValue("Covers")
                    If objValue Is Nothing = False Then me_ret.m_iCovers = objValue.IntValue
                    me_ret.m_dtBirthDay = objJSON.GetDate("Customer.Birthday")
                    me_ret.m_dtAnniversary = objJSON.GetDate("Customer.Anniversary")
                    me_ret.m_szLoyaltyCardNo = objJSON.GetString("Customer.AccessCode")
                    me_ret.m_szEmail = objJSON.GetString("Customer.Email")
                    me_ret.m_szCompany = objJSON.GetString("Customer.Company")
                    me_ret.m_szTelephone = objJSON.GetString("Customer.PhoneNumber")
                    'channel name used to be based on the table sources channelId
                    objValue = objJSON.GetValue("ChannelName")
                    If objValue Is Nothing = False Then me_ret.m_szChannel = objValue.StringValue
                    ' A VIP customer gets a literal "VIP" label, and the label list is created
                    ' only when it is first needed.
                    If objJSON.GetBool("Customer.IsVIP") = True Then
                        If me_ret.m_arrLabels Is Nothing Then me_ret.m_arrLabels = New ArrayList
                        me_ret.m_arrLabels.Add("VIP")
                    End If
                    objValue = objJSON.GetValue("Promotions")
                    If objValue Is Nothing = False Then
                        For I = 0 To objValue.m_iMaxArray
                            Dim iArr As Integer
                            If me_ret.m_arrPromotions Is Nothing Then
                                iArr = 0
                            Else
                                iArr = me_ret.m_arrPromotions.Length
                            End If
                            ReDim Preserve me_ret.m_arrPromotions(iArr)
                            ' Each promotion slot gets a new record before its fields are filled,
                            ' so an entry missing PromotionId, Name or Quantity still appears,
                            ' with those fields left at their defaults.
                            me_ret.m_arrPromotions(iArr) = New cPromotionsRec
                            objValue = objJSON.GetValue("Promotions", I, "PromotionId")
                            If objValue Is Nothing = False Then me_ret.m_arrPromotions(iArr).m_lPromotionID = objValue.LongValue
                            objValue = objJSON.GetValue("Promotions", I, "Name")
                            If objValue Is Nothing = False Then me_ret.m_arrPromotions(iArr).Description = objValue.StringValue
                            objValue = objJSON.GetValue("Promotions", I, "Quantity")
                            If objValue Is Nothing = False Then me_ret.m_arrPromotions(iArr).m_iQuantity = objValue.IntValue
                        Next
                    End If
                    objValue = objJSON.GetValue("Extras")
                    If objValue Is Nothing = False Then
                        ' Extras follow the same pattern as promotions: one new cExtrasRec per
                        ' array element, with ID, Name and Quantity each copied only when present.
                        For I = 0 To objValue.m_iMaxArray
                            Dim iArr As Integer
                            If me_ret.m_arrExtras Is Nothing Then
                                iArr = 0
                            Else
                                iArr = me_ret.m_arrExtras.Length
                            End If
                            ReDim Preserve me_ret.m_arrExtras(iArr)
                            me_ret.m_arrExtras(iArr) = New cExtrasRec
                            objValue = objJSON.GetValue("Extras", I, "ID")
                            If objValue Is Nothing = False Then me_ret.m_arrExtras(iArr).m_lID = objValue.LongValue
                            objValue = objJSON.GetValue("Extras", I, "Name")
                            If objValue Is Nothing = False Then me_ret.m_arrExtras(iArr).Description = objValue.StringValue
                            objValue = objJSON.GetValue("Extras", I, "Quantity")
                            If objValue Is Nothing = False Then me_ret.m_arrExtras(iArr).m_iQuantity = objValue.IntValue
                        Next
                    End If

                    ' VisitDateTime has to be read before Duration, because the leave time is the
                    ' visit date plus Duration minutes. If VisitDateTime is missing, the duration
                    ' is added to whatever m_dtVisitDate already holds.
                    objValue = objJSON.GetValue("VisitDateTime")
                    If objValue Is Nothing = False Then me_ret.m_dtVisitDate = objValue.DateValue
                    objValue = objJSON.GetValue("Duration")
                    If objValue Is Nothing = False Then
                        me_ret.m_dtLeaveTime = me_ret.m_dtVisitDate.AddMinutes(objValue.LongValue)
                    End If
                    objValue = objJSON.GetValue("MenuName")
                    If objValue Is Nothing = False Then me_ret.m_szMenu = objValue.StringValue
                    objValue = objJSON.GetValue("Customer.Comments")
                    If objValue Is Nothing = False Then me_ret.m_szCustomerComments = objValue.StringValue
                    objValue = objJSON.GetValue("Comments")
                    If objValue Is Nothing = False Then me_ret.m_szBookingComments = objValue.StringValue
                    objValue = objJSON.GetValue("BookingReference")
                    If objValue Is Nothing = False Then me_ret.m_szBookingRef = objValue.StringValue
                    objValue = objJSON.GetValue("Customer.FirstName")
                    If objValue Is Nothing = False Then me_ret.m_szFirstName = objValue.StringValue
                    objValue = objJSON.GetValue("Customer.Surname")
                    If objValue Is Nothing = False Then me_ret.m_szLastname = objValue.StringValue
                    objValue = objJSON.GetValue("Customer.MobileNumber")
                    If objValue Is Nothing = False Then me_ret.m_szMobile = objValue.StringValue
                    objValue = objJSON.GetValue("Customer.Title")
                    If objValue Is Nothing = False Then me_ret.m_szTitle = objValue.StringValue
                    Dim objTable As cTableInfo
                    Dim lTableID As Long
                    ' m_szTables is cleared first, so the comma test below works on a known empty
                    ' string.
                    me_ret.m_szTables = String.Empty
                    objValue = objJSON.GetValue("Tables")
                    If objValue Is Nothing = False Then
                        ' Each table id is converted to a Long and looked up with GetTable. Ids
                        ' that are zero or less, or that have no matching table, are skipped. Two
                        ' known ids give their table numbers joined as "a,b".
                        For Each szTable As String In objValue.m_arrArrayVals
                            lTableID = StringToLong(szTable)
                            If lTableID > 0 Then
                                objTable = GetTable(lTableID)
                            Else
                                objTable = Nothing
                            End If
                            If objTable Is Nothing = False Then
                                If me_ret.m_szTables.Length > 0 Then me_ret.m_szTables = me_ret.m_szTables & ","
                                me_ret.m_szTables = me_ret.m_szTables & objTable.TableNo
                            End If
                        Next
                    End If
                    objValue = objJSON.GetValue("SpecialRequests")
                    Dim objDiaryDesc As cResDiaryDescRec
                    If objValue Is Nothing = False Then
                        ' Special request ids are resolved through GetSpecialRequestRec, and each
                        ' matched title is added as a label. Ids that are zero or less, or that
                        ' have no match, add nothing.
                        For Each szTable As Long In objValue.m_arrArrayVals
                            If szTable > 0 Then
                                objDiaryDesc = Me.GetSpecialRequestRec(szTable)
                                If objDiaryDesc Is Nothing = False Then
                                    If me_ret.m_arrLabels Is Nothing Then me_ret.m_arrLabels = New ArrayList
                                    me_ret.m_arrLabels.Add(objDiaryDesc.m_szTitle)
                                End If
                            End If
                        Next
                    End If
                    ' The customer type title is filled only when the id resolves to a record.
                    ' Otherwise m_szCustomerType stays unset.
                    objDiaryDesc = Me.GetCustomerTypesRec(objJSON.GetLong("customer.CustomerTypeId"))
                    If objDiaryDesc Is Nothing = False Then
                        me_ret.m_szCustomerType = objDiaryDesc.m_szTitle
                    End If
                    objDiaryDesc = Me.GetChannelRec(objJSON.GetLong("channelId"))
                    If objDiaryDesc Is Nothing = False Then
                        me_ret.m_szChannel = objDiaryDesc.m_szTitle
                    End If

                    'interests map to label
                    objValue = objJSON.GetValue("customer.Interests")
                    Dim objDiaryDesc2 As cResDiaryDescRec
                    If objValue Is Nothing = False Then
                        For Each szInterest As Long In objValue.m_arrArrayVals
                            If szInterest > 0 Then
                                objDiaryDesc2 = Me.GetInterestRec(szInterest)
                                If objDiaryDesc2 Is Nothing = False Then
                                    If me_ret.m_arrLabels Is Nothing Then me_ret.m_arrLabels = New ArrayList
                                    me_ret.m_arrLabels.Add(objDiaryDesc2.m_szTitle)
                                End If
                            End If
                        Next
                    End If

                    ' Every LF in both comment fields is replaced with CRLF. The Nothing checks
                    ' matter because these fields are set only when the JSON supplied them.
                    If me_ret.m_szCustomerComments Is Nothing = False Then me_ret.m_szCustomerComments = me_ret.m_szCustomerComments.Replace(vbLf, vbCrLf)
                    If me_ret.m_szBookingComments Is Nothing = False Then me_ret.m_szBookingComments = me_ret.m_szBookingComments.Replace(vbLf, vbCrLf)
                    'get prepayments
                    objValue = objJSON.GetValue("Payments")
                    If objValue Is Nothing = False Then
                        ' As with promotions, the loop range is fixed when the loop starts.
                        ' Reassigning objValue to each payment field does not shorten or lengthen
                        ' the pass over the Payments array.
                        For I = 0 To objValue.m_iMaxArray
                            If objJSON.GetBool("Payments", I, "IsProcessed") Then
                                Dim iArr As Integer
                                If me_ret.m_arrPayments Is Nothing Then
                                    iArr = 0
                                Else
                                    iArr = me_ret.m_arrPayments.Length
                                End If
                                ReDim Preserve me_ret.m_arrPayments(iArr)
                                me_ret.m_arrPayments(iArr) = New cRoomDepositRec
                                objValue = objJSON.GetValue("Payments", I, "Amount")
                                If objValue Is Nothing = False Then me_ret.m_arrPayments(iArr).m_dAmount = objValue.DoubleValue
                                objValue = objJSON.GetValue("Payments", I, "ProcessedOn")
                                If objValue Is Nothing = False Then me_ret.m_arrPayments(iArr).m_dtDate = objValue.DateValue
                                objValue = objJSON.GetValue("Payments", I, "PaymentMethod")
                                If objValue Is Nothing = False Then me_ret.m_arrPayments(iArr).m_szRef = objValue.StringValue
                            End If
                        Next
                    End If
                Else
                    me_ret.m_szError = objWebResults.m_szError
                    me_ret.m_bError = True
                End If
            ' The alchemy case does nothing, so the caller gets the default success result with no
            ' booking fields filled.
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.alchemy

            Case Else
                ' Any interface not listed above returns a translated "not supported" error
                ' instead of throwing.
                me_ret.m_bError = True
                me_ret.m_szError = EposDatabase.cUsrTxt.Txt("GetBookingInfo Not Supported")
        End Select

        ' Every path, including the Exit Select exits from the dmn branch, ends here and returns
        ' the same result object.
        Return me_ret
    End Function


#End Region


#End Region

#Region "Table Name & Db Fields"

#End Region


End Class
