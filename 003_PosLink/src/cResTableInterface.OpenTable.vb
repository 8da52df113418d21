' Opens a table against whichever reservation service m_eInterface selects, turning that service's
' bookings for the business date into cCheckStatusInfo records and a cResult for the caller.
' OpenTable fetches the bookings and records each one through AddBooking into the locked
' m_arrTodaysBookings table that GetTodaysBookings reads. It then hands them to SelectBookingProc,
' which picks one by lookup, confirmation or list dialogs and fills the reply through FillReply,
' falling back to PromptForWalkInProc. Ending or storing a transaction goes to
' cEndReservationBooking, and CloseTable goes to UpdateStatus.
Imports EposDatabase
Imports EposComms
Imports EposWebComms
Imports SoapApis

Partial Public Class cResTableInterface



    Public Function OpenTable(ByVal objBaseForm As frmBase, ByVal lTableNo As Long, ByVal objClerkRec As cClerkRec, ByVal szReservationCheckID As String, ByVal szTableReservationRef As String, ByVal bAllocate As Boolean, ByVal dtBusinessDate As Date, _
    ByVal objTrans As cTransaction, ByVal bUnattended As Boolean) As cResTableInterface.cResult

        Dim objReply As New cResult

        ' The interface type, deposit media and loyalty system are set before the Select, so every
        ' branch returns them, including branches that end in an error or a cancel.
        objReply.m_eReservationSystem = m_eInterface

        Dim objFactoryInt = New cInterfaces
        ' The factory interface is only read for its eLoadPreOrder flag, which decides whether
        ' FillReply copies a chosen booking's pre-orders into the reply.
        Dim objFact As cInterfaces.cTableResInterface = objFactoryInt.GetInterFace(cInterfaces.eInterfaceType.eTableReservation)

        Dim objStatusInfo As cCheckStatusInfo
        ' arrItems collects every booking decoded for the day, while each branch builds its own
        ' narrower list of bookings to offer. SelectBookingProc searches arrItems for the check
        ' already held and shows it after "Other".
        Dim arrItems As New ArrayList

        objReply.DepositMedia = m_lDepositMedia
        objReply.LoyaltySystem = m_eLoyaltySystem

        ' The interface is opened lazily on the first call, so the socket, OAuth and request
        ' objects used below exist before any branch runs.
        If m_bInit = False Then OpenInterfaceProc()

        Select Case m_eInterface

            Case cInterfaces.cTableResInterface.enumReservationInterface.eMiniPC

                Dim objXMLRequest As New cXML
                Dim objWait As cTCP.cTCPWaitResult
                Dim szUserDesc As String = String.Empty

                If objClerkRec Is Nothing = False Then
                    szUserDesc = objClerkRec.Description
                End If

                ' The START_CHECK request carries only the location and table. A reply is read up
                ' to its closing response tag, and only a result of 0 leads on to the confirm
                ' message.
                objXMLRequest.AddLine("<request type=""START_CHECK"">")
                objXMLRequest.AddLine(" <location>" & Me.TableLocation & "</location>")
                objXMLRequest.AddLine(" <table>" & lTableNo & "</table>")
                objXMLRequest.AddLine("</request>")

                If SendData(objXMLRequest.Data, True) = True Then
                    ' If the reply cannot be decoded, no error state is set here, so the reply
                    ' returns with only the fields filled at the top.
                    objWait = m_objSocket.WaitForReply(10, "</response>")

                    If objWait.m_bError = False Then
                        objXMLRequest.Reset()


                        If objXMLRequest.Decode(objWait.Data, "") Then
                            Dim szLocation As String = objXMLRequest.XMLStringValue("location")
                            Dim szTable As String = objXMLRequest.XMLStringValue("table")
                            Dim iResult As Integer = objXMLRequest.XMLLongValue("result")
                            Dim szMessage As String = objXMLRequest.XMLStringValue("message")
                            Dim szBookingRef As String = objXMLRequest.XMLStringValue("bookingref")
                            Dim szGuestName As String = objXMLRequest.XMLStringValue("guestname")
                            Dim lCovers As Long = objXMLRequest.XMLLongValue("covers")

                            ' On a result of 0, the reply takes the covers, booking reference and
                            ' guest name from the response. It is also given a fresh GUID as its
                            ' check ID, which the confirm message then reports back to the service
                            ' along with the clerk's description.
                            If iResult = 0 Then
                                objReply.Covers = lCovers
                                objReply.ResCheckID = System.Guid.NewGuid.ToString()
                                objReply.BookingRef = szBookingRef
                                objReply.GuestName = szGuestName
                                objReply.ResType = cTransaction.eNumResType.eFromResTable

                                objXMLRequest.Reset()

                                objXMLRequest.AddLine("<confirm type=""START_CHECK"">")
                                objXMLRequest.AddLine(" <location>" & Me.TableLocation & "</location>")
                                objXMLRequest.AddLine(" <table>" & lTableNo & "</table>")
                                objXMLRequest.AddLine(" <checkid>" & objReply.ResCheckID & "</checkid>")
                                objXMLRequest.AddLine(" <user>" & szUserDesc & "</user>")
                                objXMLRequest.AddLine("</confirm>")

                                ' Only a failure to send the confirm is treated as an error. No
                                ' reply to the confirm is awaited.
                                If SendData(objXMLRequest.Data, False) = False Then
                                    objReply.ErrorState = eNumErrorState.eError
                                    objReply.ErrorMessage = "Failed To Send Data"
                                End If

                            Else


                                ' A refusal whose message contains this phrase is treated as
                                ' success. A new GUID check ID is issued and any error is cleared,
                                ' so the table still opens; any other non-zero result passes the
                                ' service's message on as an error.
                                If szMessage.IndexOf("There is already a check open on this table") > -1 Then 'Ok
                                    objReply.ResCheckID = System.Guid.NewGuid.ToString()
                                    objReply.ErrorState = eNumErrorState.eNoError
                                    objReply.ErrorMessage = String.Empty
                                Else
                                    objReply.ErrorState = eNumErrorState.eError
                                    objReply.ErrorMessage = szMessage
                                End If


                            End If
                        End If
                    Else
                        objReply.ErrorState = eNumErrorState.eError
                        objReply.ErrorMessage = "Failed To Get Response"
                    End If
                Else
                    objReply.ErrorState = eNumErrorState.eError
                    objReply.ErrorMessage = "Failed To Send Data To " & m_objSocket.PortString
                End If


            Case cInterfaces.cTableResInterface.enumReservationInterface.eRCloudJSON

                ' The request object gets the terminal, path, address, timeout, app ID, location
                ' and company code. It is disposed after the branch whatever the outcome.
                Dim objRCloudRequest As New cRCloudRequests(gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, TableLocation, m_szCompanyCode, String.Empty)

                Dim objCheckResult As cRCloudRequests.cGetReservationsResult

                objCheckResult = objRCloudRequest.GetReservations(dtBusinessDate, lTableNo)

                If objCheckResult.m_bError = False Then

                    Dim arrBookings As New ArrayList

                    If objCheckResult.m_arrBookings Is Nothing = False Then
                        ' Every booking returned for the business date and table is offered and
                        ' also added to arrItems. Unlike the eDesignMyNight branch, nothing is
                        ' filtered out here.
                        For Each Booking As cRCloudRequests.cRCloudBookingRec In objCheckResult.m_arrBookings

                            objStatusInfo = New cCheckStatusInfo

                            objStatusInfo.m_lPosTable = Booking.TableNo
                            objStatusInfo.TableNo = Booking.TableNo
                            objStatusInfo.BookingRef = Booking.BookingRef
                            ' The booking's numeric ID becomes the check ID, which
                            ' SelectBookingProc later matches against szReservationCheckID and
                            ' StoreTable receives.
                            objStatusInfo.ResCheckID = Booking.m_lID
                            objStatusInfo.PosStatus = String.Empty
                            objStatusInfo.m_iCovers = Booking.m_iCovers
                            objStatusInfo.GuestName = Booking.CustomerName
                            objStatusInfo.m_dtBookingTime = Booking.m_dtstart_time
                            objStatusInfo.m_eArivalStatus = eNumArivalStatus.eNotArrived
                            objStatusInfo.m_bAutoOpen = Booking.m_bAutoOpen 'Ok
                            objStatusInfo.ListStatusText = Booking.StatusText

                            ' Status mapping: eUpcoming gives not arrived and eSeated gives fully
                            ' seated. Every other status code counts as arrived, which overrides
                            ' the not-arrived default set just above.
                            Select Case Booking.m_eStatusID
                                Case cRCloudRequests.eStatusCodes.eUpcoming

                                    objStatusInfo.m_eArivalStatus = eNumArivalStatus.eNotArrived

                                Case cRCloudRequests.eStatusCodes.eSeated

                                    objStatusInfo.m_eArivalStatus = eNumArivalStatus.eFullySeated

                                Case Else

                                    objStatusInfo.m_eArivalStatus = eNumArivalStatus.eArrived

                            End Select

                            arrBookings.Add(objStatusInfo)

                            Me.AddBooking(objStatusInfo.BookingRef, String.Empty, objStatusInfo.m_dtBookingTime, objStatusInfo.GuestName, objStatusInfo.m_iCovers)

                            arrItems.Add(objStatusInfo)

                        Next
                    End If

                    ' An empty booking list still goes to SelectBookingProc, which then falls back
                    ' to the walk-in prompt.
                    SelectBookingProc(objBaseForm, objReply, arrBookings, lTableNo, objFact.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eLoadPreOrder), szReservationCheckID, szTableReservationRef, bAllocate, arrItems, bUnattended)
                Else
                    objReply.ErrorState = eNumErrorState.eError
                    objReply.ErrorMessage = objCheckResult.m_szError
                End If

                objRCloudRequest.Dispose()
                objRCloudRequest = Nothing

            Case cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight

                ' The three settings are checked in order: location, then app ID, then second
                ' secret. The first one that is empty is the error reported, and no request is
                ' made.
                If Me.TableLocation.Length > 0 Then
                    If Me.APPID.Length > 0 Then
                        If Me.ResSecondSecret.Length > 0 Then
                            Dim arrobjBookings As New ArrayList

                            Dim dtNow As Date = dtBusinessDate

                            Dim objResult As cWebRequest.cWebRequestResult
                            Dim objHeaders As New cWebRequest.cHeaderInfo
                            ' Builds the date filter as year-month-day with the month and day
                            ' zero-padded; for example, month 3 and day 7 become 03 and 07.
                            Dim szDateString As String = dtNow.Year & "-" & dtNow.Month.ToString.PadLeft(2, "0"c) & "-" & dtNow.Day.ToString.PadLeft(2, "0"c)


                            ' The Authorization header is the app ID and the second secret joined
                            ' by a colon. The log line below masks the secret part.
                            objHeaders.AddHeader("Authorization", Me.APPID & ":" & Me.ResSecondSecret)

                            Dim szURL As String = MakeDMNUrl()

                            Dim szVenueID As String = String.Empty

                            ' A venue_id filter is sent only when the table location differs from
                            ' the main location.
                            If Me.TableLocation <> Me.Location Then
                                szVenueID = Me.TableLocation
                            End If

                            Dim szParams As String = String.Empty

                            ' With the bShowAllBookings option on, the date filter is left out, so
                            ' bookings for every date are returned, capped by the limit of 1000.
                            If gblOptions.bShowAllBookings = False Then
                                cUtilities.AddParams(szParams, "date=" & szDateString)
                            End If

                            If szVenueID.Length > 0 Then
                                cUtilities.AddParams(szParams, "venue_id=" & szVenueID)
                            End If

                            cUtilities.AddParams(szParams, "status=all")
                            cUtilities.AddParams(szParams, "forceMain=1")
                            cUtilities.AddParams(szParams, "limit=1000")

                            cLog.Log(m_szAppPath, m_eLogType, "OpenTable Call: " & szURL & "v4/bookings" & szParams & " HEADER: Authorization " & Me.APPID & ":********")

                            Me.m_objWebRequests.TimeOutSeconds = m_iTimeout

                            objResult = Me.m_objWebRequests.DoGETRequest(szURL & "v4/bookings" & szParams, objHeaders, "application/json", "application/json")

                            ' Any error code other than eError counts as success, and the body is
                            ' parsed as JSON.
                            If objResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                Dim objJSON As New cSimpleJSONRead(objResult.m_szData)
                                cLog.Log(m_szAppPath, m_eLogType, "OpenTable Data: " & objResult.m_szData)
                                Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("payload.bookings")

                                ' If the payload has no bookings field, nothing further happens.
                                ' No error is set and no walk-in is offered, so the reply comes
                                ' back without a booking.
                                If objField Is Nothing = False Then

                                    ' m_iMaxArray is the highest index, not a count, because the
                                    ' loop runs 0 To lMax inclusive. A value of -1 means an empty
                                    ' array, which leads straight to the walk-in prompt.
                                    Dim lMax As Long = objField.m_iMaxArray

                                    If lMax > -1 Then

                                        Dim objBookingRec As cDesignMyNightBookingRec

                                        For iLoop As Integer = 0 To lMax
                                            objBookingRec = New cDesignMyNightBookingRec
                                            objBookingRec.Decode(objJSON, iLoop)

                                            ' Every decoded booking goes into arrItems, but only
                                            ' bookings available for seating are offered and kept
                                            ' by AddBooking. A held check can therefore still be
                                            ' found in arrItems when it is not among the bookings
                                            ' offered.
                                            Dim bAvailable As Boolean = objBookingRec.BookingAvailableForSeating

                                            objStatusInfo = New cCheckStatusInfo

                                            objStatusInfo.m_lPosTable = objBookingRec.m_lTableNo
                                            objStatusInfo.TableNo = objBookingRec.m_szTableName
                                            objStatusInfo.BookingRef = objBookingRec.m_lBooking_id
                                            objStatusInfo.ResCheckID = objBookingRec.m_szID
                                            objStatusInfo.PosStatus = String.Empty
                                            objStatusInfo.m_iCovers = objBookingRec.m_iNum_people
                                            objStatusInfo.GuestName = cUtilities.MakeName(0, "", objBookingRec.m_szFirst_name, objBookingRec.m_szLast_name)
                                            ' The booking time combines the booking's date with
                                            ' its separate time string.
                                            objStatusInfo.m_dtBookingTime = cUtilities.MakeDateFromTimeString(objBookingRec.m_dtDateOfBooking, objBookingRec.m_szTime)
                                            objStatusInfo.m_eArivalStatus = eNumArivalStatus.eNotArrived

                                            objStatusInfo.m_arrDeposits = objBookingRec.m_arrDeposits
                                            objStatusInfo.EMailAddress = objBookingRec.m_szEmail
                                            ' Pre-orders are always decoded here, but FillReply
                                            ' copies them into the reply only when the
                                            ' eLoadPreOrder flag is set.
                                            objStatusInfo.m_arrPreOrders = objBookingRec.GetPosTransaction

                                            If bAvailable = True Then

                                                ' Only the "arrived" stage changes the record,
                                                ' marking both its reservation type and its arrival
                                                ' status as arrived. Every other stage, listed or
                                                ' not, leaves it not arrived.
                                                Select Case objBookingRec.CurrentStage.ToLower
                                                    Case "arrived"
                                                        objStatusInfo.m_eResType = cTransaction.eNumResType.eArrived
                                                        objStatusInfo.m_eArivalStatus = eNumArivalStatus.eArrived

                                                    Case "", "bill", "app_in_progress", "[table_ready]"

                                                    Case Else

                                                End Select

                                                arrobjBookings.Add(objStatusInfo)

                                                Me.AddBooking(objBookingRec.m_lBooking_id, String.Empty, objStatusInfo.m_dtBookingTime, objStatusInfo.GuestName, objStatusInfo.m_iCovers)
                                            End If

                                            arrItems.Add(objStatusInfo)
                                        Next

                                        SelectBookingProc(objBaseForm, objReply, arrobjBookings, lTableNo, objFact.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eLoadPreOrder), szReservationCheckID, szTableReservationRef, bAllocate, arrItems, bUnattended)

                                    Else

                                        ' The walk-in prompt runs only when the bookings array is
                                        ' present but empty, and the log then records the business
                                        ' date that had none.
                                        PromptForWalkInProc(objBaseForm, objReply, lTableNo, szReservationCheckID, szTableReservationRef, objTrans, bUnattended)

                                        cLog.Log(m_szAppPath, m_eLogType, "No Bookings For " & cUtilities.FormatDateString(dtNow, True, "/"))
                                    End If
                                End If

                            Else
                                cLog.Log(m_szAppPath, m_eLogType, "OpenTable Err: " & objResult.m_szError)

                                ' The web request's error text becomes the reply's message, and
                                ' the same text is written to the log first.
                                objReply.ErrorMessage = objResult.m_szError
                                objReply.ErrorState = eNumErrorState.eError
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


            Case cInterfaces.cTableResInterface.enumReservationInterface.eMyCheckCloud

                ' Without a MyCheck request object, the reply is a comms error and no prompt is
                ' shown.
                If m_objMyCheckTableRequest Is Nothing = False Then

                    Dim bOk As Boolean = False

                    ' The code prompt repeats until a code opens the table or the clerk cancels. A
                    ' rejected code shows the service's error and prompts again.
                    Do While bOk = False

                        If bUnattended = False Then

                            Dim frmE As New frmEntry("Enter MyCheck Code", cMagCardConfig.eNumCardTypes.eNotUsed, 4, False, False, String.Empty)

                            frmE.ShowDialog()

                            If frmE.DialogResult = DialogResult.OK Then
                                ' An empty code sets the cancel state but leaves bOk False, so the
                                ' entry form is shown again rather than returning.
                                If frmE.ReturnString.Length > 0 Then

                                    Dim objResult As cMyCheckRequests.cTableOpenTableResult

                                    objResult = m_objMyCheckTableRequest.Table_OpenTable(frmE.ReturnString, objClerkRec, lTableNo)

                                    If objResult.m_bError = True Then
                                        objReply.ErrorMessage = objResult.m_szError
                                        objReply.ErrorState = eNumErrorState.eError

                                        Dim frmMSG As New frmMsgBox("Error", objReply.ErrorMessage)
                                        frmMSG.initOK()
                                        frmMSG.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                        frmMSG.ShowDialog()
                                        frmMSG.Dispose()
                                    Else


                                        ' A code the service accepts opens the table as prepaid.
                                        ' The order ID becomes the booking reference, and the
                                        ' entered code itself becomes the check ID.
                                        objReply.BookingRef = objResult.m_szOrderID
                                        objReply.ResState = cTransaction.eNumResStatus.ePrepaid
                                        objReply.ResType = cTransaction.eNumResType.eFromResTable
                                        objReply.GuestName = objResult.m_szCustomerName
                                        objReply.ResCheckID = frmE.ReturnString
                                        objReply.ErrorState = eNumErrorState.eNoError
                                        objReply.ErrorMessage = String.Empty

                                        bOk = True
                                    End If
                                Else
                                    objReply.ErrorMessage = String.Empty
                                    objReply.ErrorState = eNumErrorState.eCancel
                                End If
                            Else
                                objReply.ErrorMessage = String.Empty
                                objReply.ErrorState = eNumErrorState.eCancel
                                bOk = True
                            End If

                            frmE.Dispose()
                            frmE = Nothing
                        Else
                            ' Unattended, no code can be entered, so the branch returns a cancel
                            ' at once without calling the service.
                            objReply.ErrorMessage = String.Empty
                            objReply.ErrorState = eNumErrorState.eCancel
                            bOk = True
                        End If
                    Loop

                Else
                    objReply.ErrorMessage = String.Empty
                    objReply.ErrorState = eNumErrorState.eCommsError
                End If

            Case cInterfaces.cTableResInterface.enumReservationInterface.eZonalBookingProtocol


                Dim arrItems1 As New ArrayList

                Dim date1 As Date = dtBusinessDate
                Dim objSendRequestResult As cWebRequest.cWebRequestResult


                ' Requests the restaurant's diary for the business date, with the table location
                ' in the path and the zero-padded year-month-day in the query.
                objSendRequestResult = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & Me.TableLocation & "/DiaryData?date=" & date1.Year & "-" & date1.Month.ToString.PadLeft(2, "0"c) & "-" & date1.Day.ToString.PadLeft(2, "0"c), String.Empty, Me.m_eLogType)

                If objSendRequestResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then

                    cLog.Log(Me.m_szAppPath, Me.m_eLogType, "OpenTable Got Data: " & objSendRequestResult.m_szData)

                    Dim objJSON As New cJSONDecoderEx(objSendRequestResult.m_szData)

                    objJSON.Decode()

                    Dim arrTables() As String

                    Dim lResTableNo As Long
                    Dim objTable As cTableInfo
                    Dim dtVisitDateTime As Date
                    Dim eStatus As eNumArivalStatus
                    Dim objList As cTablePlanDetRec
                    Dim objTablePlanList As New cTablePlanDet
                    Dim szTableList As String

                    ' Each decoded record is one booking. MoveNext is called at the end of every
                    ' pass, including passes where none of its tables are known.
                    Do Until objJSON.EOF

                        dtVisitDateTime = cUtilities.DecodeJSONDate2(objJSON.GetString("VisitDateTime"))
                        Dim szList As String = objJSON.GetString("Tables")
                        eStatus = objJSON.GetLong("ArrivalStatus")

                        'Unset Case When Arrived But Meal Status Not Set
                        If eStatus = eNumArivalStatus.eFullySeated Then
                            ' A walk-in reported as fully seated but with a MealStatus of 0 is
                            ' downgraded to not arrived.
                            If objJSON.GetString("IsWalkIn").ToLower = "true" Then

                                If objJSON.GetLong("MealStatus") = 0 Then
                                    eStatus = eNumArivalStatus.eNotArrived
                                End If
                            End If
                        End If

                        ' The Tables value is a bracketed list. For example, "[3,5]" has its
                        ' brackets stripped and is split into "3" and "5"; empty pieces are
                        ' skipped.
                        arrTables = szList.Replace("[", "").Replace("]", "").Split(",")

                        szTableList = String.Empty

                        For Each val As String In arrTables
                            If val Is Nothing = False AndAlso val.Length > 0 Then
                                Try
                                    ' A table reference that is not a number becomes 0 and is
                                    ' still looked up through GetTable.
                                    lResTableNo = CLng(val)
                                Catch ex As Exception
                                    lResTableNo = 0
                                End Try

                                objTable = Me.GetTable(lResTableNo)
                                If objTable Is Nothing = False Then
                                    If objTable.LongTableNo > 0 Then
                                        ' Builds the comma-separated list of the tables'
                                        ' LongTableNo values. Tables that are unknown or have a
                                        ' LongTableNo of 0 or less are left out; for example,
                                        ' known tables 12 and 14 give "12,14".
                                        If szTableList.Length > 0 Then szTableList &= ","

                                        szTableList &= objTable.LongTableNo
                                    End If
                                End If
                            End If
                        Next

                        ' A booking is kept for GetTodaysBookings only if at least one of its
                        ' tables resolved to a positive table number.
                        If szTableList.Length > 0 Then
                            Me.AddBooking(objJSON.GetString("BookingReference"), szTableList, dtVisitDateTime, objJSON.GetString("CustomerFullName"), objJSON.GetInteger("Covers"))
                        End If

                        ' A second pass creates one status record per known table. A booking on
                        ' "[3,5]" with both tables known is therefore offered twice, once for each
                        ' table, each record carrying its own table reference.
                        For Each remval As String In arrTables
                            If remval Is Nothing = False AndAlso remval.Length > 0 Then
                                Try
                                    lResTableNo = CLng(remval)
                                Catch ex As Exception
                                    lResTableNo = 0
                                End Try

                                objTable = Me.GetTable(lResTableNo)

                                If objTable Is Nothing = False Then
                                    objStatusInfo = New cCheckStatusInfo

                                    ' Uses the POS table number from the table plan entry for this
                                    ' table when one is found, and the table's own LongTableNo
                                    ' otherwise.
                                    objList = objTablePlanList.FindWithTableRef(objTable.TableNo)

                                    If objList Is Nothing = False Then
                                        objStatusInfo.m_lPosTable = objList.m_TableNo
                                    Else
                                        objStatusInfo.m_lPosTable = objTable.LongTableNo
                                    End If

                                    ' ResTableRef keeps the service's raw table reference string,
                                    ' and FillReply passes it on to the reply.
                                    objStatusInfo.ResTableRef = remval

                                    objStatusInfo.AreaID = objJSON.GetLong("AreaId")

                                    objStatusInfo.TableNo = objTable.TableNo
                                    objStatusInfo.BookingRef = objJSON.GetString("BookingReference")
                                    objStatusInfo.ResCheckID = objJSON.GetString("BookingId")
                                    objStatusInfo.PosStatus = objJSON.GetString("MealStatus")
                                    objStatusInfo.m_iCovers = objJSON.GetInteger("Covers")
                                    objStatusInfo.GuestName = objJSON.GetString("CustomerFullName")
                                    objStatusInfo.m_dtBookingTime = dtVisitDateTime
                                    objStatusInfo.m_eArivalStatus = eStatus

                                    ' A MealStatus of 10 marks the record's booking as closed.
                                    If objJSON.GetLong("MealStatus") = 10 Then
                                        objStatusInfo.m_bBookingClosed = True
                                    End If

                                    ' A walk-in with no customer name is shown as "Walk In".
                                    If objJSON.GetString("IsWalkIn").ToLower = "true" Then
                                        If objStatusInfo.GuestName.Length = 0 Then objStatusInfo.GuestName = "Walk In"
                                    End If

                                    arrItems1.Add(objStatusInfo)
                                    arrItems.Add(objStatusInfo)

                                End If
                            End If
                        Next

                        objJSON.MoveNext()
                    Loop

                    ' In this branch arrItems1 and arrItems hold the same records, because
                    ' arrItems starts empty and both are filled together.
                    SelectBookingProc(objBaseForm, objReply, arrItems1, lTableNo, objFact.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eLoadPreOrder), szReservationCheckID, szTableReservationRef, bAllocate, arrItems, bUnattended)

                Else
                    cLog.Log(m_szAppPath, m_eLogType, "OpenTable Err: " & objSendRequestResult.m_szError)

                    objReply.ErrorMessage = objSendRequestResult.m_szError
                    objReply.ErrorState = eNumErrorState.eError

                End If
        End Select

        Return objReply

    End Function

    Public Sub CreateResSendFile(ByVal objTrans As cTransaction, ByVal bOnThread As Boolean, ByVal objClerk As cClerkRec, ByVal lCurrentTransNo As Long)

        ' The cached last booking is dropped before the end-of-transaction process starts, so
        ' later lookups cannot reuse a booking from the finished transaction.
        If m_objLastBookingCache Is Nothing = False Then
            m_objLastBookingCache = Nothing
        End If

        Dim objProcess As New cEndReservationBooking

        ' All the interface's connection settings, the clerk and the current transaction number
        ' are passed on, with the process type set to end the transaction. bOnThread is passed
        ' through to Start.
        objProcess.Start(Me.m_eInterface, Me.m_objOAuth, TableLocation, m_szAppPath, objTrans, m_eLogType, bOnThread, m_iPort, m_szIP, cEndReservationBooking.eProcessType.eEndTransaction, m_iTimeout, m_szLocation, m_szCompanyCode, objClerk, lCurrentTransNo, APPID, ResSecondSecret, ResURL, TableDuration, m_szVersionString)


    End Sub

    Public Sub OnStoreTransaction(ByVal objTrans As cTransaction, ByVal bOnThread As Boolean, ByVal objClerk As cClerkRec)

        Dim objProcess As New cEndReservationBooking

        ' The same start as CreateResSendFile, but with the store process type and a transaction
        ' number of 0, and without clearing the last-booking cache.
        objProcess.Start(Me.m_eInterface, Me.m_objOAuth, TableLocation, m_szAppPath, objTrans, m_eLogType, bOnThread, m_iPort, m_szIP, cEndReservationBooking.eProcessType.eStoreTransaction, m_iTimeout, m_szLocation, m_szCompanyCode, objClerk, 0, APPID, ResSecondSecret, ResURL, TableDuration, m_szVersionString)

    End Sub

    Public Function CloseTable(ByRef objTrans As cTransaction, ByVal objClerkRec As cClerkRec) As cUpdateStatusResult

        ' Closing is a status update to eClosed that passes on m_bIgnoreOpenStatus. The
        ' transaction is passed ByRef, so UpdateStatus may replace the caller's reference.
        Return UpdateStatus(objTrans, objClerkRec, cTransaction.eNumResStatus.eClosed, m_bIgnoreOpenStatus)

    End Function

    ''' <summary>The day's bookings seen while opening tables, by booking reference.</summary>
    Private ReadOnly m_arrTodaysBookings As New Hashtable

    ''' <summary>
    ''' Keeps a booking the service reported while a table was opened (szTableList: its tables'
    ''' numbers, comma separated, where the service gave them), for GetTodaysBookings. The same
    ''' reference seen again replaces the one kept.
    ''' </summary>
    Public Sub AddBooking(ByVal szBookingRef As String, ByVal szTableList As String, ByVal dtBookingTime As Date, ByVal szGuestName As String, ByVal iCovers As Integer)
        Dim objBooking As New cCheckStatusInfo
        objBooking.BookingRef = szBookingRef
        objBooking.TableNo = szTableList
        objBooking.GuestName = szGuestName
        objBooking.m_iCovers = iCovers
        objBooking.m_dtBookingTime = dtBookingTime
        ' The lock serialises writes with GetTodaysBookings. Assigning by key adds a new reference
        ' or overwrites the one already held.
        SyncLock m_arrTodaysBookings
            m_arrTodaysBookings(szBookingRef) = objBooking
        End SyncLock
    End Sub

    ''' <summary>
    ''' The bookings kept by AddBooking in time order; with bTodayOnly those of today only (the
    ''' others are dropped).
    ''' </summary>
    Public Function GetTodaysBookings(ByVal bTodayOnly As Boolean) As cGetTodaysBookingsResult
        Dim objResult As New cGetTodaysBookingsResult
        SyncLock m_arrTodaysBookings
            ' The keys are copied to a list first, because removing entries from a Hashtable while
            ' enumerating its own key collection would invalidate the enumerator.
            For Each szRef As String In m_arrTodaysBookings.Keys.Cast(Of String).ToList
                ' Entries are compared by calendar date against the local Date.Today. A booking
                ' kept from an earlier business date is removed from the table for good, not just
                ' left out of this result.
                If bTodayOnly AndAlso CType(m_arrTodaysBookings(szRef), cCheckStatusInfo).m_dtBookingTime.Date <> Date.Today Then m_arrTodaysBookings.Remove(szRef)
            Next
            ' The remaining values are sorted by booking time, earliest first, while the lock is
            ' still held.
            objResult.m_arrBookings.AddRange(m_arrTodaysBookings.Values.Cast(Of cCheckStatusInfo).OrderBy(Function(o) o.m_dtBookingTime).ToList)
        End SyncLock
        Return objResult
    End Function

    ''' <summary>The service's tables, each as its reference and its area and number, for mapping the table plan to them.</summary>
    Public Function GetTables() As ArrayList
        ' The interface is opened first so that m_arrAreas is filled before it is read.
        If m_bInit = False Then OpenInterfaceProc()
        Dim arrTables As New ArrayList
        For Each DE As DictionaryEntry In m_arrAreas
            Dim objArea As cAreaRec = CType(DE.Value, cAreaRec)
            For Each objTable As cTableInfo In objArea.m_arrTables.Values
                ' The display text is the area description and table number, trimmed. For example,
                ' an empty area description with table "12" gives "12", while area "Bar" gives
                ' "Bar 12". The table's ID, as a string, is the reference.
                arrTables.Add(New TableDisplayRec(CStr(objTable.TableID), (objArea.Description & " " & objTable.TableNo).Trim))
            Next
        Next
        Return arrTables
    End Function

    Private Shared Sub FillReply(ByVal objReply As cResult, ByVal objBooking As cCheckStatusInfo, ByVal lTableNo As Long, ByVal bLoadPreOrder As Boolean)
        ' Copies the booking's identity, guest, loyalty and table reference into the reply.
        ' PosTableNo is the table being opened, not the booking's own table. Deposits are always
        ' copied, but pre-orders only when bLoadPreOrder is set.
        objReply.ResCheckID = objBooking.ResCheckID
        objReply.BookingRef = objBooking.BookingRef
        objReply.GuestName = objBooking.GuestName
        objReply.Covers = objBooking.m_iCovers
        objReply.EMailAddress = objBooking.EMailAddress
        objReply.LoyaltyCardNo = objBooking.LoyaltyCardNo
        objReply.ResTableRef = objBooking.ResTableRef
        objReply.AreaID = objBooking.AreaID
        objReply.ResType = objBooking.m_eResType
        objReply.PosTableNo = lTableNo
        objReply.m_arrDeposits = objBooking.m_arrDeposits
        If bLoadPreOrder Then objReply.m_arrPreOrders = objBooking.m_arrPreOrders
    End Sub

    ''' <summary>
    ''' Picks the booking table lTableNo opens with: the one it already holds (szReservationCheckID,
    ''' found among the day's arrItems), else a single booking for it that the clerk confirms
    ''' (frmTableReservationConfirm; "Other" lists the day's bookings), or the one chosen from
    ''' several (frmSelectReservation, whose More Info shows frmResBookingInfo). Unattended, a
    ''' single booking is taken as it is. A walk-in follows when there is none or the clerk asks for
    ''' one. With bAllocate the booking is stored against the table.
    ''' </summary>
    Private Sub SelectBookingProc(ByVal objBaseForm As frmBase, ByVal objReply As cResult, ByVal arrBookings As ArrayList, ByVal lTableNo As Long, ByVal bLoadPreOrder As Boolean,
                                  ByVal szReservationCheckID As String, ByVal szTableReservationRef As String, ByVal bAllocate As Boolean, ByVal arrItems As ArrayList, ByVal bUnattended As Boolean)
        Dim objChosen As cCheckStatusInfo = Nothing
        ' The held check is looked up in arrItems, so it is found even when its booking was not
        ' among those offered. When found, it is used without any dialog.
        If szReservationCheckID.Length > 0 Then
            objChosen = arrItems.Cast(Of cCheckStatusInfo).FirstOrDefault(Function(o) o.ResCheckID = szReservationCheckID)
        End If
        Dim arrList As ArrayList = Nothing
        ' Exactly one booking offered: unattended, it is taken as it is. Attended, the clerk
        ' confirms it, and any other key result from an OK close opens the list of all the day's
        ' bookings instead.
        If objChosen Is Nothing AndAlso arrBookings.Count = 1 Then
            If bUnattended Then
                objChosen = CType(arrBookings(0), cCheckStatusInfo)
            Else
                Dim objConfirm As New frmTableReservationConfirm(CType(arrBookings(0), cCheckStatusInfo))
                objConfirm.ShowDialog(objBaseForm)
                Dim eDialog As DialogResult = objConfirm.DialogResult
                Dim eKey As frmTableReservationConfirm.eKeyResult = objConfirm.KeyResult
                objConfirm.Dispose()
                ' Closing the confirm dialog other than with OK cancels the whole open. No walk-in
                ' is offered.
                If eDialog <> DialogResult.OK Then
                    objReply.UserPressedCancel = True
                    Exit Sub
                End If
                If eKey = frmTableReservationConfirm.eKeyResult.eConfirm Then objChosen = CType(arrBookings(0), cCheckStatusInfo) Else arrList = arrItems
            End If
        ElseIf objChosen Is Nothing AndAlso arrBookings.Count > 1 AndAlso Not bUnattended Then
            arrList = arrBookings
        End If
        ' The list is shown again after each More Info view. It ends when the clerk selects a
        ' guest, or closes it in any other OK mode, which leaves nothing chosen and leads to the
        ' walk-in prompt.
        Do While arrList IsNot Nothing
            Dim objList As New frmSelectReservation(lTableNo, False, m_eInterface, szTableReservationRef, False, Nothing)
            For Each objBooking As cCheckStatusInfo In arrList
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.ItemData = objBooking
                objItem.SetItem(1, 1, cUtilities.FormatTime(objBooking.m_dtBookingTime, False))
                objItem.SetItem(2, 1, objBooking.GuestName & " (" & objBooking.m_iCovers & ")")
                objList.AddItem(objItem)
            Next
            objList.ShowDialog(objBaseForm)
            Dim eDialog As DialogResult = objList.DialogResult
            Dim eMode As frmSelectReservation.eReturnMode = objList.ReturnMode
            Dim objSelected As cCheckStatusInfo = TryCast(objList.SelectedItem(), cCheckStatusInfo)
            objList.Dispose()
            If eDialog <> DialogResult.OK Then
                objReply.UserPressedCancel = True
                Exit Sub
            End If
            If eMode = frmSelectReservation.eReturnMode.eInfo AndAlso objSelected IsNot Nothing Then
                ' Booking details are shown only when the lookup succeeds. A failed lookup just
                ' returns to the list.
                Dim objInfo As cGetBookingInfoResult = GetBookingInfo(objSelected.ResCheckID, objSelected.BookingRef)
                If objInfo IsNot Nothing AndAlso objInfo.m_bError = False Then
                    Dim objInfoForm As New frmResBookingInfo(objInfo, m_eInterface)
                    objInfoForm.ShowDialog(objBaseForm)
                    objInfoForm.Dispose()
                End If
            Else
                If eMode = frmSelectReservation.eReturnMode.eGuestSelected Then objChosen = objSelected
                arrList = Nothing
            End If
        Loop
        ' Nothing chosen means no booking, a declined list or an unattended run with several
        ' bookings. All of these go to the walk-in step.
        If objChosen Is Nothing Then
            PromptForWalkInProc(objBaseForm, objReply, lTableNo, szReservationCheckID, szTableReservationRef, Nothing, bUnattended)
            Exit Sub
        End If
        FillReply(objReply, objChosen, lTableNo, bLoadPreOrder)
        ' With bAllocate, the chosen booking is stored against the table only when it has a check
        ' ID. Only an eError result from StoreTable is copied into the reply; the booking details
        ' already filled are kept.
        If bAllocate AndAlso objChosen.ResCheckID.Length > 0 Then
            Dim objStore As cResult = StoreTable(objChosen.ResCheckID, lTableNo)
            If objStore.ErrorState = eNumErrorState.eError Then
                objReply.ErrorState = objStore.ErrorState
                objReply.ErrorMessage = objStore.ErrorMessage
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no booking for table lTableNo, asks the clerk for a walk-in (covers, name and the tables
    ''' it takes) and books it with the service; unattended, the table opens with no booking.
    ''' </summary>
    Private Sub PromptForWalkInProc(ByVal objBaseForm As frmBase, ByVal objReply As cResult, ByVal lTableNo As Long, ByVal szReservationCheckID As String,
                                    ByVal szTableReservationRef As String, ByVal objTrans As cTransaction, ByVal bUnattended As Boolean)
        ' Unattended, the reply is left untouched, so the table opens with no booking and no
        ' error.
        If bUnattended Then Exit Sub
        Dim objTable As cTableInfo = FindTable(-1, CStr(lTableNo), szTableReservationRef)
        ' The walk-in form starts with the table's covers, or 0 when FindTable finds no table, and
        ' with the next booking time from MakeNextBookingTime.
        Dim objWalkIn As New frmResWalkin(Me, If(objTable Is Nothing, 0, objTable.Covers), lTableNo, MakeNextBookingTime(), szTableReservationRef)
        objWalkIn.ShowDialog(objBaseForm)
        If objWalkIn.DialogResult <> DialogResult.OK Then
            objReply.UserPressedCancel = True
            Exit Sub
        End If
        Dim objBooking As cCreateBookingResult = CreateJoinedBooking(objWalkIn.BookingTime, objWalkIn.Covers, objWalkIn.SelectedTables, objWalkIn.CustomerName, lTableNo)
        ' An error state or a missing booking from CreateJoinedBooking is reported as an error
        ' with the service's message.
        If objBooking.m_eErrorState = eNumErrorState.eError OrElse objBooking.m_objBooking Is Nothing Then
            objReply.ErrorState = eNumErrorState.eError
            objReply.ErrorMessage = objBooking.m_szError
        Else
            FillReply(objReply, objBooking.m_objBooking, lTableNo, False)
            ' FillReply has copied the booking's own reservation type, so it is overwritten here
            ' to mark the reply as a walk-in. Pre-orders are never loaded for a walk-in.
            objReply.ResType = cTransaction.eNumResType.eWalkIn
        End If
    End Sub

End Class
