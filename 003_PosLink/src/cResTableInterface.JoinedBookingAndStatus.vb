' Creates a walk-in booking across one or more tables and reads table status back, picking a
' protocol from m_eInterface in each public method. CreateJoinedBooking builds a
' cCreateBookingResult whose header fields (covers, time, error title) are set before the branch
' for the interface runs. The branch then either fills m_objBooking from the service's reply or
' sets m_eErrorState and m_szError. CheckStatus polls the eRtouches socket with an XML request and
' returns one cCheckStatusInfo per table record, and GetTableStatus filters that array. The
' private helpers build the base URL, the epoch-millisecond date text and a single-booking lookup
' for the eDesignMyNight service.
Partial Public Class cResTableInterface

    ''' <summary>
    ''' Each element of arrTables is read as a cTableAvailInfo. An interface with no matching Case
    ''' returns the header-only result, with no booking and no error state set. lMainTableNo is not
    ''' read here; the eDesignMyNight branch uses the first table in the list as the main table.
    ''' </summary>
    Public Function CreateJoinedBooking(dtDate As Date, iCovers As Integer, arrTables As ArrayList, szCustomerName As String, lMainTableNo As Long) As cCreateBookingResult
        Dim objResult As New cCreateBookingResult
        Dim iLoop As Integer
        Dim objTableAvailInfo As cTableAvailInfo
        Dim szBookingRef As String
        Dim objReply As cTCP.cTCPWaitResult

        ' These header fields are filled before any branch runs, so even a failed call returns the
        ' requested covers and time for callers to show.
        objResult.m_iCovers = iCovers
        objResult.m_dtBookingTime = dtDate
        objResult.m_szErrorTitle = EposDatabase.cUsrTxt.Txt("Error")
        objResult.m_szError = String.Empty
        objResult.m_szTableNo = String.Empty

        ' Only eRCloud, eDesignMyNight and eResDiary are handled here.
        Select Case Me.m_eInterface
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eRCloud
                ' The requester takes its connection settings from this instance, and the last
                ' argument is passed as an empty string.
                Dim objRC As New cRCloudRequests(gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout,
                                        Me.m_szAppID, Me.TableLocation, m_szCompanyCode, String.Empty)
                ' AddWalkIn takes table numbers rather than the table records, so only TableNo is
                ' copied across, in list order.
                Dim arrTablesIDs As New ArrayList
                For Each objTableAvailInfo In arrTables
                    arrTablesIDs.Add(objTableAvailInfo.TableNo)
                Next
                Dim objResult1 As cRCloudRequests.cAddWalkinResult
                objResult1 = objRC.AddWalkIn(dtDate, iCovers, arrTablesIDs, szCustomerName)
                ' On success the service's booking is copied into a new cCheckStatusInfo, and
                ' m_lPosTable and TableNo both come from the same TableNo value.
                If Not objResult1.m_bError Then
                    objResult.m_objBooking = New cCheckStatusInfo
                    objResult.m_objBooking.m_lPosTable = objResult1.m_objBooking.TableNo
                    objResult.m_objBooking.TableNo = objResult1.m_objBooking.TableNo
                    objResult.m_objBooking.BookingRef = objResult1.m_objBooking.BookingRef
                    objResult.m_objBooking.ResCheckID = objResult1.m_objBooking.m_lID
                    objResult.m_objBooking.PosStatus = String.Empty
                    objResult.m_objBooking.m_iCovers = objResult1.m_objBooking.m_iCovers
                    objResult.m_objBooking.m_dtBookingTime = objResult1.m_objBooking.m_dtstart_time
                    ' A walk-in booked this way is marked fully seated at once, while the
                    ' eDesignMyNight branch below marks its booking eNotArrived.
                    objResult.m_objBooking.m_eArivalStatus = eNumArivalStatus.eFullySeated
                    objResult.m_objBooking.m_eResType = EposDatabase.cTransaction.eNumResType.eTableReservation
                    objResult.m_objBooking.GuestName = objResult1.m_objBooking.CustomerName
                Else
                    objResult.m_eErrorState = eNumErrorState.eError
                    objResult.m_szError = objResult1.m_szError
                End If
                ' Dispose runs on both the success and the error path, because it sits after the
                ' If block.
                objRC.Dispose()
                objRC = Nothing

            ' The request body sends the first table as the main "assigned_area". Each other table
            ' is mapped to its area record, and the de-duplicated area IDs go in
            ' "additional_assigned_areas".
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight
                Dim arrTemp As New ArrayList
                Dim objMainTable As cTableAvailInfo = Nothing

                ' The first table in list order becomes objMainTable, and every later one goes to
                ' arrTemp. For example, tables T1, T2, T3 give main T1 and extras [T2, T3].
                For Each objTableAvailInfo In arrTables
                    If objMainTable Is Nothing Then
                        objMainTable = objTableAvailInfo
                    Else
                        arrTemp.Add(objTableAvailInfo)
                    End If
                Next

                ' Work Out Assigned ID
                Dim arrAreas As New ArrayList
                Dim objTable As cTableAvailInfo
                Dim bFound As Boolean
                Dim objArea As cAssignedAreaRec

                ' An extra table whose m_szTableID finds no table record is skipped without any
                ' error.
                If arrTemp.Count > 0 Then
                    For iLoop = 0 To arrTemp.Count - 1
                        objTable = arrTemp.Item(iLoop)
                        ' Work Out Assigned Area
                        Dim objTableRec As cDesignMyNightVenueRec.cTableRec = Me.m_objDesignMyNightEventSettings.GetTableRecFromRef(objTable.m_szTableID)
                        If objTableRec IsNot Nothing Then
                            bFound = False
                            ' This is a linear search by m_szID, so two extra tables in the same
                            ' area add one entry only. For example, T2 and T3 both in area "A"
                            ' give arrAreas = [A].
                            For Each objArea In arrAreas
                                If objArea.m_szID = objTableRec.m_szID Then
                                    bFound = True
                                    Exit For
                                End If
                            Next
                            If Not bFound Then
                                objArea = New cAssignedAreaRec
                                objArea.m_szID = objTableRec.m_szID
                                objArea.m_szName = objTableRec.m_szName
                                objArea.m_szZone = objTableRec.m_szZoneID
                                arrAreas.Add(objArea)
                            End If
                        End If
                    Next
                End If

                ' With an empty arrTables no request is sent. The result then has no booking and
                ' no error.
                If objMainTable IsNot Nothing Then
                    Dim objWebRequest As New EposWebComms.cWebRequest(Me.m_szAppPath, Me.m_szVersionString)
                    Dim objHeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
                    Dim objResult1 As EposWebComms.cWebRequest.cWebRequestResult

                    ' The Authorization header value is the app ID and the second secret joined by
                    ' a colon.
                    objHeaderInfo.AddHeader("Authorization", Me.m_szAppID & ":" & Me.m_szResSecondSecret)

                    Dim szURL As String = MakeDMNUrl()
                    ' The date sent is the till's business date, not dtDate, in
                    ' yyyy-MM-ddT00:00:00 form. For example, business date 5 March gives
                    ' "...-03-05T00:00:00". The time of day comes from the main table's m_szTime.
                    Dim szDate As String = gblOptions.cThisECR.BusinessDate.Year & "-" & gblOptions.cThisECR.BusinessDate.Month.ToString.PadLeft(2, "0"c) & "-" & gblOptions.cThisECR.BusinessDate.Day.ToString.PadLeft(2, "0"c) & "T00:00:00"
                    Dim szData As String = String.Empty

                    szData &= "{"
                    szData &= EposDatabase.cUtilities.AddJSONField("venue_id", Me.m_szTableLocation, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("venue_group", Me.m_objDesignMyNightEventSettings.m_szVenueGroup, True, True)
                    ' The nested object and list are written as literal text, with their own
                    ' closing "}," and "]," separators. Inside them, the last AddJSONField call
                    ' passes False as its fourth argument, and so does the final top-level field.
                    szData &= """assigned_area"": {"
                    szData &= EposDatabase.cUtilities.AddJSONField("id", objMainTable.m_szTableID, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("name", objMainTable.m_szTableName, True, False)
                    szData &= "},"

                    ' This list holds area IDs only, joined by commas built here. With no extra
                    ' tables the key is left out completely.
                    If arrAreas.Count > 0 Then
                        Dim szList As String = String.Empty
                        Dim objAreaRec As cAssignedAreaRec

                        szData &= """additional_assigned_areas"": ["
                        For Each objAreaRec In arrAreas
                            If szList.Length > 0 Then
                                szList &= ","
                            End If
                            ' An empty field name is passed so that only the ID value is written
                            ' as a list element.
                            szList &= EposDatabase.cUtilities.AddJSONField("", objAreaRec.m_szID, True, False)
                        Next
                        szData &= szList
                        szData &= "],"
                    End If

                    ' "managed_by_venue" passes "true" with the third argument False, while
                    ' "walk_in" passes "true" with True, so the two are encoded differently.
                    szData &= EposDatabase.cUtilities.AddJSONField("managed_by_venue", "true", False, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("date", szDate, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("source", "admin", True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("time", objMainTable.m_szTime, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("num_people", iCovers, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("walk_in", "true", True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("first_name", szCustomerName, True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("duration", objMainTable.m_iDuration, False, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("status", "complete", True, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("actual_guests", iCovers, False, True)
                    szData &= EposDatabase.cUtilities.AddJSONField("current_stage", "arrived", True, False)
                    szData &= "}"

                    objWebRequest.TimeOutSeconds = Me.m_iTimeout
                    ' The full URL and body are logged before the POST is sent.
                    EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "POST: " & szURL & "v4/bookings Data: " & szData)
                    objResult1 = objWebRequest.DoPostRequest(szURL & "v4/bookings", objHeaderInfo, szData, "application/json", "application/json")
                    ' Only eNoError counts as success here, whereas GetDesignMyNightBooking treats
                    ' any code other than eError as success.
                    If objResult1.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                        EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "Data: " & objResult1.m_szData)

                        Dim objJSON As New EposDatabase.cSimpleJSONRead(objResult1.m_szData)
                        ' A successful reply with no "payload.booking" leaves the result with
                        ' neither a booking nor an error state.
                        If objJSON.GetValue("payload.booking") IsNot Nothing Then
                            Dim objRec As New cDesignMyNightBookingRec
                            objRec.Decode(objJSON, "payload.booking")
                            objResult.m_objBooking = New cCheckStatusInfo
                            objResult.m_objBooking.m_lPosTable = objRec.m_lTableNo
                            objResult.m_objBooking.TableNo = objRec.m_szTableName
                            objResult.m_objBooking.BookingRef = objRec.m_lBooking_id
                            objResult.m_objBooking.ResCheckID = objRec.m_szID
                            objResult.m_objBooking.PosStatus = String.Empty
                            objResult.m_objBooking.m_iCovers = objRec.m_iNum_people
                            ' The booking time is rebuilt from the returned booking date plus its
                            ' time string, not taken from dtDate.
                            objResult.m_objBooking.m_dtBookingTime = EposDatabase.cUtilities.MakeDateFromTimeString(objRec.m_dtDateOfBooking, objRec.m_szTime)
                            objResult.m_objBooking.m_eArivalStatus = eNumArivalStatus.eNotArrived
                            objResult.m_objBooking.m_arrDeposits = objRec.m_arrDeposits
                            objResult.m_objBooking.EMailAddress = objRec.m_szEmail
                            objResult.m_objBooking.m_eResType = EposDatabase.cTransaction.eNumResType.eTableReservation
                            objResult.m_objBooking.GuestName = szCustomerName
                        End If
                    Else
                        EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "Error: " & objResult1.m_szError)
                        objResult.m_eErrorState = eNumErrorState.eError
                        objResult.m_szError = objResult1.m_szError
                    End If
                End If

            ' Every selected table goes into one booking in the POST body.
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eResDiary
                objResult.m_szErrorTitle = EposDatabase.cUsrTxt.Txt("ResDiary Booking Error")

                Dim szTableNos As String = String.Empty
                Dim szJSON As String
                ' The loop builds two lists. One is comma-joined numeric IDs for the JSON "Tables"
                ' array, the other is ", "-joined display numbers. For example, IDs 5 and 9 with
                ' numbers "A1" and "A2" give "5,9" and "A1, A2". m_lAreaNo is overwritten on each
                ' pass, so it ends as the last table's area.
                For Each objTableAvailInfo In arrTables
                    objResult.m_lAreaNo = objTableAvailInfo.m_lAreaID
                    If szTableNos.Length > 0 Then
                        szTableNos &= ","
                        objResult.m_szTableNo &= ", "
                    End If
                    szTableNos &= objTableAvailInfo.m_lTableId
                    objResult.m_szTableNo &= objTableAvailInfo.m_szNumber
                Next

                ' The booking reference is sent empty and BookingId as 0, so the booking is
                ' created new.
                szBookingRef = String.Empty

                ' A default or placeholder date (year 1900 or earlier) makes MakeNextBookingTime
                ' supply the time instead.
                If dtDate.Year > 1900 Then
                    objResult.m_dtBookingTime = dtDate
                Else
                    objResult.m_dtBookingTime = MakeNextBookingTime()
                End If

                EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, ">>> CreateBooking Call: TableNo: " & szTableNos & " Time: " & objResult.m_dtBookingTime & " <<<")

                szJSON = String.Empty
                Dim szAditionalData As String

                szAditionalData = """TurnTime"":15,"

                szAditionalData = String.Empty
                ' The body is built by hand as text. VisitDateTime is wrapped as "\/Date(ms)\/"
                ' using JSONDateString, and CustomerFullName is sent as null although
                ' szCustomerName is passed in.
                szJSON = "{" &
                """AreaId"":" & objResult.m_lAreaNo & "," &
                """RestaurantId"":" & CStr(Me.TableLocation) & "," &
                """ArrivalStatus"":1," &
                """BookingId"":0," &
                """BookingReference"":""" & szBookingRef & """," &
                """Comments"":""""," &
                """Covers"":" & iCovers & "," &
                """CustomerComments"":null," &
                """CustomerFullName"":null," &
                """CustomerId"":0," &
                """CustomerIsVip"":false," &
                """Duration"":0," &
                """HasPayments"":false," &
                """HasPromotions"":false," &
                """IsLeaveTimeConfirmed"":false," &
                """IsTableLocked"":false," &
                """IsWalkIn"":true," &
                """MealStatus"":0," &
                """NumberOfBookings"":0," &
                """SpecialRequests"":[]," &
                """Tables"":[" & szTableNos & "]," & szAditionalData &
                """VisitDateTime"":""\/" & Me.JSONDateString(objResult.m_dtBookingTime) & "\/""" &
                "}"

                ' The request goes through the OAuth helper, with the restaurant ID taken from
                ' TableLocation in the path. The overrideCovers=true query parameter is added.
                Dim objResult1 As EposWebComms.cWebRequest.cWebRequestResult = Me.m_objOAuth.MakePOSTRequest(Me.m_szAppPath, "WebServices/Epos/V1/Restaurant/" & Me.TableLocation & "/Booking?overrideCovers=true", szJSON, "application/json; charset=utf-8", Me.m_eLogType)
                ' Only eError is treated as failure, and any other code falls through to decoding
                ' the reply.
                If objResult1.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    objResult.m_bWebException = objResult1.m_bWebException
                    objResult.m_eErrorState = eNumErrorState.eError
                    ' If no area record is found, the description falls back to "AREA " plus the
                    ' area number.
                    Dim objArea As cAreaRec = Me.GetArea(objResult.m_lAreaNo)
                    Dim szAreaDesc As String = "AREA " & objResult.m_lAreaNo
                    If objArea IsNot Nothing Then
                        szAreaDesc = objArea.Description
                    End If
                    ' The advisory block lists area, current time, tables, covers and booking
                    ' time. It is put in front of the service's message so the user sees the
                    ' context first.
                    Dim szAdvisoryText As String = "Area: " & szAreaDesc & vbNewLine &
                                                   "Current Time: " & EposDatabase.cUtilities.FormatTime(Date.Now, False) & vbNewLine &
                                                   "Table: " & objResult.m_szTableNo & vbNewLine &
                                                   "Covers: " & objResult.m_iCovers & vbNewLine &
                                                   "Booking Time: " & EposDatabase.cUtilities.FormatTime(objResult.m_dtBookingTime, False) & vbNewLine
                    ' The raw error text is kept unless an "ErrorMessage" value can be cut out of
                    ' it.
                    If objResult1.m_szError IsNot Nothing AndAlso objResult1.m_szError.Length > 0 Then
                        Dim iPos As Integer = -1
                        objResult.m_szError = objResult1.m_szError
                        If iPos = -1 Then
                            ' The offsets assume the text ErrorMessage":" is followed by the
                            ' value. For {"ErrorMessage":"Table busy"}, IndexOf gives 2 and Mid
                            ' from 18 starts at "Table busy"}". The next quote is at 10, so the
                            ' message becomes "Table busy".
                            iPos = objResult1.m_szError.IndexOf("ErrorMessage")
                            If iPos > -1 Then
                                objResult1.m_szError = Mid(objResult1.m_szError, iPos + 16)
                                Dim iPos2 As Integer = objResult1.m_szError.IndexOf("""")
                                If iPos2 > -1 Then
                                    objResult.m_szError = Mid(objResult1.m_szError, 1, iPos2)
                                End If
                            End If
                        End If

                    End If
                    ' The advisory text is added in every error case, including when the service
                    ' gave no message.
                    objResult.m_szError = szAdvisoryText & objResult.m_szError
                Else
                    ' Fields missing from the reply are left to the decoder's GetString and
                    ' GetLong defaults. TableNo and m_lPosTable are not set in this branch.
                    Dim objDecoder As New EposDatabase.cJSONDecoderEx(objResult1.m_szData)
                    objDecoder.Decode()

                    objResult.m_objBooking = New cCheckStatusInfo
                    objResult.m_objBooking.BookingRef = objDecoder.GetString("BookingReference")
                    objResult.m_objBooking.ResCheckID = objDecoder.GetString("BookingId")
                    objResult.m_objBooking.PosStatus = objDecoder.GetString("MealStatus")
                    objResult.m_objBooking.m_iCovers = objDecoder.GetLong("Covers")
                    objResult.m_objBooking.m_eResType = EposDatabase.cTransaction.eNumResType.eTableReservation
                    objResult.m_objBooking.GuestName = szCustomerName
                    ' The numeric ArrivalStatus from the reply is stored directly as the arrival
                    ' status enum.
                    objResult.m_objBooking.m_eArivalStatus = objDecoder.GetLong("ArrivalStatus")

                End If
        End Select

        ' Any "\/" in the error text becomes a space, which covers the escaped date wrappers the
        ' body and replies can contain.
        If objResult.m_szError IsNot Nothing Then
            objResult.m_szError = objResult.m_szError.Replace("\/", " ")
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' bError is only ever set to True, never cleared, so the caller must start it at False. It is
    ''' left unchanged for interfaces other than eRtouches, which return Nothing.
    ''' </summary>
    Public Function CheckStatus(ByRef bError As Boolean) As cCheckStatusInfo()
        Dim objResult As New cResult
        Dim objStatus() As cCheckStatusInfo = Nothing
        Dim objReply As cTCP.cTCPWaitResult
        Dim iCount As Integer

        objResult.m_eReservationSystem = Me.m_eInterface

        Select Case Me.m_eInterface
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eRtouches
                Dim objXML As New cXML
                ' The request asks for the status of every table at this location in one call.
                objXML.AddLine("<request type=""CHECK_STATUS"">")
                objXML.AddLine(" <location>" & Me.TableLocation & "</location>")
                objXML.AddLine("</request>")
                ' SendData must succeed before waiting. The reply is then read until the
                ' "</response>" terminator arrives or 10 time units pass.
                If Me.SendData(objXML.Data, True) Then
                    objReply = Me.m_objSocket.WaitForReply(10, "</response>")
                    If Not objReply.m_bError Then
                        Dim lResultVal As Integer
                        objXML.Reset()
                        ' A decode failure, a nonzero "result" or a socket wait error all set
                        ' bError and leave objStatus as Nothing.
                        If objXML.Decode(objReply.Data, "") Then
                            lResultVal = objXML.XMLLongValue("result")
                            Dim szMessage As String = objXML.XMLStringValue("message")
                            If lResultVal = 0 Then
                                If objXML.XMLDoc IsNot Nothing Then
                                    ' Table records are taken as the nodes exactly three levels
                                    ' below the document's child nodes, and each record's own
                                    ' child elements are the fields.
                                    For Each objXMLNode1 As System.Xml.XmlNode In objXML.XMLDoc.ChildNodes
                                        For Each objXMLNode2 As System.Xml.XmlNode In objXMLNode1.ChildNodes
                                            For Each objXMLNode As System.Xml.XmlNode In objXMLNode2.ChildNodes
                                                ' The array slot is created only when a record's
                                                ' first child is seen, so a record with no child
                                                ' elements never adds an entry.
                                                Dim bFirst As Boolean = True
                                                For Each objXMLNodeTable As System.Xml.XmlNode In objXMLNode.ChildNodes
                                                    ' The array grows by one element per record using
                                                    ' ReDim Preserve, and iCount always equals the
                                                    ' number of filled slots.
                                                    If bFirst Then
                                                        If iCount = 0 Then
                                                            ReDim objStatus(iCount)
                                                        Else
                                                            ReDim Preserve objStatus(iCount)
                                                        End If
                                                        objStatus(iCount) = New cCheckStatusInfo
                                                        bFirst = False
                                                    End If

                                                    Select Case objXMLNodeTable.Name.ToLower
                                                        Case "number"
                                                            objStatus(iCount).TableNo = objXMLNodeTable.InnerText

                                                        Case "bookingref"
                                                            objStatus(iCount).BookingRef = objXMLNodeTable.InnerText

                                                        Case "checkid"
                                                            objStatus(iCount).ResCheckID = objXMLNodeTable.InnerText

                                                        Case "posstatus"
                                                            objStatus(iCount).PosStatus = objXMLNodeTable.InnerText

                                                        Case "postable"
                                                            objStatus(iCount).m_lPosTable = CLng(objXMLNodeTable.InnerText)

                                                    End Select
                                                Next
                                                ' iCount moves on only after a record has produced a
                                                ' slot, so the next record starts a new element.
                                                If Not bFirst Then
                                                    iCount += 1
                                                End If
                                            Next
                                        Next
                                    Next
                                End If

                            Else
                                ' A nonzero result code counts as failure. The decoded "message"
                                ' is read but not returned.
                                bError = True
                            End If
                        Else
                            bError = True
                        End If
                    Else
                        bError = True
                    End If
                Else
                    ' On a send failure the error is recorded in the local cResult, and the caller
                    ' only sees bError.
                    objResult.ErrorState = eNumErrorState.eCommsError
                    objResult.ErrorMessage = "Failed To Send Data To " & Me.m_objSocket.PortString
                    bError = True
                End If
            Case Else
        End Select

        ' The result is Nothing when no records were found, when the call failed, or when the
        ' interface is not eRtouches.
        Return objStatus
    End Function

    ''' <summary>
    ''' The table status is found by running a full CheckStatus poll and scanning the array it
    ''' returns. The method returns Nothing on error, on an empty reply or when nothing matches.
    ''' </summary>
    Public Function GetTableStatus(ByVal lTableNo As Long) As cCheckStatusInfo
        Dim bError As Boolean

        Dim objStat() As cCheckStatusInfo = Me.CheckStatus(bError)
        If Not bError AndAlso objStat IsNot Nothing Then
            For Each objStatRec As cCheckStatusInfo In objStat
                ' The table number is matched as exact text. For example, 12 matches "12" but not
                ' "012", and the first match wins.
                If objStatRec.TableNo = lTableNo.ToString Then
                    Return objStatRec
                End If
            Next
        End If

        Return Nothing
    End Function
#Region " GET DESIGNMYNIGHT BOOKING "
    ''' <summary>
    ''' Produces the milliseconds between 1970-01-01 and dtDate, rounded, in the "Date(n)" form that
    ''' the caller wraps in \/ \/. For example, 1970-01-02 00:00 gives "Date(86400000)".
    ''' </summary>
    Private Function JSONDateString(ByVal dtDate As Date) As String
        Dim szDate As String = String.Empty
        Dim dtEpoch As New Date(1970, 1, 1)

        ' When the configured zone is not "GMT Standard Time" and dtDate is in daylight saving
        ' time, the hour is taken off before the span is measured.
        If m_szTimeZone <> "GMT Standard Time" AndAlso EposDatabase.cTimeZoneInfo.IsDaylightSavingTime(dtDate) Then
            dtDate = dtDate.AddHours(-1)
        End If

        Dim tSpan As TimeSpan = dtDate - dtEpoch
        ' Rounding to 0 places drops sub-millisecond fractions before the value is turned into a
        ' Long.
        Dim lDateNumber As Long = Math.Round(tSpan.TotalMilliseconds, 0)
        Return "Date(" & lDateNumber & ")"
    End Function

    ''' <summary>
    ''' The base address used for every call to this service is built here.
    ''' </summary>
    Private Function MakeDMNUrl() As String
        Dim szURL As String = Me.ResURL
        ' An empty ResURL falls back to the service's public API address.
        If szURL.Length = 0 Then
            szURL = "https://api.designmynight.com/"
        End If
        ' A trailing slash is ensured so that callers can add "v4/bookings" directly. For example,
        ' "host/api" becomes "host/api/".
        If Not szURL.EndsWith("/") Then
            szURL = szURL & "/"
        End If
        Return szURL
    End Function

    ''' <summary>
    ''' Fetches one booking by reference. It returns Nothing on a request error or when the reply
    ''' has no "payload.booking".
    ''' </summary>
    Private Function GetDesignMyNightBooking(szBookingRef As String) As cDesignMyNightBookingRec
        Dim objResult As cDesignMyNightBookingRec = Nothing
        Dim objWebRequestResult As EposWebComms.cWebRequest.cWebRequestResult
        Dim objHeaderInfo As New EposWebComms.cWebRequest.cHeaderInfo
        ' The Authorization header uses the same app-ID-and-second-secret form as
        ' CreateJoinedBooking, but here through the public properties.
        objHeaderInfo.AddHeader("Authorization", Me.APPID & ":" & Me.ResSecondSecret)
        Dim szURL As String = MakeDMNUrl()
        Dim szAddedURL As String = String.Empty
        EposDatabase.cUtilities.AddParams(szAddedURL, "booking_id=" & szBookingRef)
        EposDatabase.cUtilities.AddParams(szAddedURL, "status=all")
        ' The log line shows the app ID and masks the secret as "***".
        EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "GetBookingInfo Call: " & szURL & "v4/bookings/" & szBookingRef & " HEADER: Authorization " & Me.APPID & ":***")
        Me.m_objWebRequests.TimeOutSeconds = Me.m_iTimeout
        objWebRequestResult = Me.m_objWebRequests.DoGETRequest(szURL & "v4/bookings/" & szBookingRef, objHeaderInfo, "application/json", "application/json")
        ' Only eError counts as failure here, so any other code is parsed as a reply.
        If objWebRequestResult.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            Dim objJSON As New EposDatabase.cSimpleJSONRead(objWebRequestResult.m_szData)
            EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "GetDesignMyNightBooking Data: " & objWebRequestResult.m_szData)
            Dim objFieldRec As EposDatabase.cSimpleJSONRead.cFieldRec = objJSON.GetValue("payload.booking")
            If objFieldRec IsNot Nothing Then
                ' If "payload.booking" is an array, only element 0 is decoded, because the loop
                ' exits after its first pass.
                If objFieldRec.m_iMaxArray > -1 Then
                    For iLoop As Integer = 0 To objFieldRec.m_iMaxArray
                        objResult = New cDesignMyNightBookingRec
                        objResult.Decode(objJSON, iLoop)
                        Exit For
                    Next
                Else
                    ' When the booking is a single object rather than an array, it is decoded by
                    ' its path.
                    objResult = New cDesignMyNightBookingRec
                    objResult.Decode(objJSON, "payload.booking")
                End If
            End If
        Else
            EposDatabase.cLog.Log(Me.m_szAppPath, Me.m_eLogType, "GetBookingInfo Err: " & objWebRequestResult.m_szError)
        End If

        ' The result is Nothing if the request failed or the payload held no booking.
        Return objResult
    End Function

#End Region
End Class
