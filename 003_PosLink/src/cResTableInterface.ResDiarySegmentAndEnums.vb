' Holds the private model of a reservation diary segment, several result and status enums, the
' per-interface dispatch for ending or storing a reservation booking, and a small time-range type.
' A segment is filled from XML nodes through its Add methods: areas first, then tables, which
' attach only to areas already added, along with services and date scopes. The segment is then
' queried for whether a date falls in a scope or a service, and for its earliest service start
' today. DoWork picks one reservation back end by the configured interface and sends it either an
' end-of-transaction or a store-transaction update.
Imports System.Text
Imports System.Xml
Imports EposDatabase
Imports EposDatabase.cInterfaces.cTableResInterface
Imports EposWebComms
Imports Newtonsoft.Json

Partial Public Class cResTableInterface
    ''' <summary>
    ''' Private to this class; members take the default values 0 to 11 in the order declared,
    ''' starting with eNoStatus as 0.
    ''' </summary>
    Private Enum eRestaurantDiaryCourseStatus
        eNoStatus
        eOpen
        eDrinks
        eStarter
        eMain
        eDessert
        eBill
        eCleaning
        ePaid
        eCleaned
        eClosed
        eCleanedAndReady
    End Enum
    ''' <summary>
    ''' Areas are keyed by area ID so that tables can be looked up and attached to them; services
    ''' and time scopes are kept as plain lists in the order they were added.
    ''' </summary>
    Private Class cResDiarySegment
        Public m_szName As String
        Public m_lSegmentID As Long
        Private m_arrAreas As New Hashtable
        Private m_arrServices As New ArrayList
        Private m_arrTimeScopes As New ArrayList

        ''' <summary>
        ''' The caller's table is cleared first, then the ByRef variable is pointed at this
        ''' segment's own Hashtable. The caller ends up sharing the segment's area table, so any
        ''' later change through that reference also changes the segment.
        ''' </summary>
        Public Sub PopulateAreas(ByRef arrAreas As Hashtable)
            arrAreas.Clear()
            arrAreas = m_arrAreas
        End Sub

        ''' <summary>
        ''' Both ends of each scope are inclusive, and the first matching scope returns True. With
        ''' no scopes at all the result is False.
        ''' </summary>
        Public Function InDate(dtDate As Date) As Boolean
            If m_arrTimeScopes.Count > 0 Then
                For Each objScope As cTimeScope In m_arrTimeScopes
                    If dtDate >= objScope.m_dtFromDate AndAlso dtDate <= objScope.m_dtToDate Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Compares the full Date values of each service's start and end, both inclusive. A segment
        ''' with no services never counts as in service.
        ''' </summary>
        Public Function InService(dtdate As Date) As Boolean
            If m_arrServices.Count > 0 Then
                For Each objService As cService In m_arrServices
                    If dtdate >= objService.m_dtStartTime AndAlso dtdate <= objService.m_dtEndTime Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Moves each service's start time of day onto today's date and keeps the earliest one. For
        ''' example, services starting at 18:30 and 12:00 give today at 12:00. With no services the
        ''' function falls through and returns the default Date.
        ''' </summary>
        Public Function ServiceStartTime() As Date
            If m_arrServices.Count > 0 Then
                Dim dtTime, dtStartTime As Date
                For Each objService As cService In m_arrServices
                    Try
                        dtStartTime = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, objService.m_dtStartTime.Hour, objService.m_dtStartTime.Minute, objService.m_dtStartTime.Second)
                    Catch ex As Exception
                    End Try
                    ' dtTime starts as the default Date, whose year is 1, so the first service
                    ' always sets the initial value here.
                    If dtTime.Year < 1900 Then
                        dtTime = dtStartTime 'Initial assignment
                    ElseIf dtStartTime < dtTime Then
                        dtTime = dtStartTime
                    End If
                Next
                Return dtTime
            End If
        End Function

        ''' <summary>
        ''' Times are read from the XML as full Date values. The service ID, time slot interval and
        ''' last booking time are stored but never read by this segment.
        ''' </summary>
        Public Class cService
            Public m_dtStartTime As Date
            Public m_dtEndTime As Date
            Public m_dtLastBookingTime As Date
            Public m_szName As String
            Public m_lServiceID As Long
            Public m_lTimeSlotInterval As Long
        End Class

        Public Class cTimeScope
            Public m_dtFromDate, m_dtToDate As Date
        End Class

        ''' <summary>
        ''' The area ID is the key. A repeated ID is ignored, so the first description read for that
        ''' ID is kept.
        ''' </summary>
        Public Sub AddArea(objNode As XmlNode)
            If objNode IsNot Nothing Then
                Dim objAreaRec As New cAreaRec
                With objAreaRec
                    .m_lAreaID = EposDatabase.cUtilities.GetNodeVal(objNode, "AreaId")
                    .Description = EposDatabase.cUtilities.GetNodeString(objNode, "Description")
                    If m_arrAreas.ContainsKey(.m_lAreaID) = False Then
                        m_arrAreas.Add(.m_lAreaID, objAreaRec)
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Services are appended with no duplicate check, so the same service ID can appear more
        ''' than once.
        ''' </summary>
        Public Sub AddService(objNode As XmlNode)
            If objNode IsNot Nothing Then
                Dim objServiceRec As New cService
                With objServiceRec
                    .m_dtStartTime = EposDatabase.cUtilities.GetNodeDate(objNode, "StartTime")
                    .m_dtEndTime = EposDatabase.cUtilities.GetNodeDate(objNode, "EndTime")
                    .m_dtLastBookingTime = EposDatabase.cUtilities.GetNodeDate(objNode, "LastBookingTime")
                    .m_lServiceID = EposDatabase.cUtilities.GetNodeVal(objNode, "ServiceId")
                    .m_lTimeSlotInterval = EposDatabase.cUtilities.GetNodeVal(objNode, "TimeSlotInterval")
                    .m_szName = EposDatabase.cUtilities.GetNodeString(objNode, "Name")
                End With
                m_arrServices.Add(objServiceRec)
            End If
        End Sub

        ''' <summary>
        ''' A table is added only when its AreaId already exists in m_arrAreas; otherwise it is
        ''' silently dropped. For that reason AddArea must be called for an area before AddTables is
        ''' called for its tables.
        ''' </summary>
        Public Sub AddTables(objNode As XmlNode)
            If objNode IsNot Nothing Then
                Dim objTable As New cTableInfo
                With objTable
                    .AreaId = EposDatabase.cUtilities.GetNodeVal(objNode, "AreaId")
                    .TableID = EposDatabase.cUtilities.GetNodeVal(objNode, "TableId")
                    .Covers = EposDatabase.cUtilities.GetNodeVal(objNode, "Covers")
                    .TableNo = EposDatabase.cUtilities.GetNodeString(objNode, "Number")
                    If m_arrAreas.ContainsKey(.AreaId) Then
                        CType(m_arrAreas(.AreaId), cAreaRec).AddTable(objTable)
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Each FromDate/ToDate pair becomes one range for InDate to check.
        ''' </summary>
        Public Sub AddTimeScope(objNode As XmlNode)
            If objNode IsNot Nothing Then
                Dim objTimeScope As New cTimeScope
                With objTimeScope
                    .m_dtFromDate = EposDatabase.cUtilities.GetNodeDate(objNode, "FromDate")
                    .m_dtToDate = EposDatabase.cUtilities.GetNodeDate(objNode, "ToDate")
                    m_arrTimeScopes.Add(objTimeScope)
                End With
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Simple ID and title pair; the title starts as an empty string rather than Nothing.
    ''' </summary>
    Private Class cResDiaryDescRec
        Public m_lID As Long
        Public m_szTitle As String = String.Empty
    End Class

    ''' <summary>
    ''' Result codes numbered from 0, in the order declared.
    ''' </summary>
    Public Enum enumZentavioResultCodes
        eSuccess
        eFail
        eSoftwareError
        eDatabaseError
    End Enum
    Public Enum eNumArivalStatus
        eNotArrived
        eFullySeated
        ePartiallySeated
        eWaitingInBar
        eArrived
    End Enum
    Public Enum eNumErrorState
        eNoError
        eError
        eCancel
        eCommsError
    End Enum
    Public Enum eNumInterFaceState
        eClosed
        eOpen
    End Enum

    Partial Public Class cEndReservationBooking

        Public Enum eProcessType
            eEndTransaction
            eStoreTransaction
        End Enum

        ''' <summary>
        ''' Runs a single reservation update for the back end chosen by m_eInterface, using the
        ''' process type in m_eType. Some interfaces act only on eEndTransaction, and every branch
        ''' except the TCP one does nothing when there is no reservation check ID.
        ''' </summary>
        Private Sub DoWork()
            Select Case m_eInterface
                Case cInterfaces.cTableResInterface.enumReservationInterface.eQueueBuster_TCP
                    If m_eType = eProcessType.eEndTransaction Then
                        ' Only end of transaction is sent over TCP: the receipt XML goes to the
                        ' configured IP and port. Disconnect runs even when Connect fails.
                        Dim objTCP As New cTCP(False, m_szAppPath, 0)
                        If objTCP.Connect(m_iPort, m_szIP, 5) Then
                            objTCP.SendTCPData(m_szReceiptXML, False, cLog.eLogType.None)
                        End If
                        objTCP.Disconnect()
                    End If

                Case cInterfaces.cTableResInterface.enumReservationInterface.eMyCheck
                    If m_szResCheckID.Length > 0 Then
                        ' The ECR options and PosLink version come from the global options; the
                        ' object is disposed once the status calls finish.
                        Dim objReq As New cMyCheckRequests(mainModule.gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szLocation, m_szCompanyCode, mainModule.gblOptions.cThisECR.PosLinkVersion, Nothing, m_szTableLocation, m_szVersionString)
                        Select Case m_eType
                            Case eProcessType.eEndTransaction
                                ' On end of transaction the status is set to closed before the
                                ' table is closed. A store sends the current m_eReservationStatus
                                ' instead and leaves the table open.
                                objReq.Table_UpdateStatus(m_szResCheckID, m_objCurrentClerk, m_lTableNo, m_arrTransItems, m_objTotals, cTransaction.eNumResStatus.eClosed, "EndTransaction")
                                objReq.Table_CloseTable(m_szResCheckID, m_objCurrentClerk, m_lCurrentTransNo)
                            Case eProcessType.eStoreTransaction
                                objReq.Table_UpdateStatus(m_szResCheckID, m_objCurrentClerk, m_lTableNo, m_arrTransItems, m_objTotals, m_eReservationStatus, "StoreTransaction")
                        End Select
                        objReq.Dispose()
                        objReq = Nothing
                    End If

                Case cInterfaces.cTableResInterface.enumReservationInterface.eNewEposRes
                    If m_szResCheckID.Length > 0 Then
                        Select Case m_eType
                            Case eProcessType.eEndTransaction
                                cLog.Log(m_szAppPath, m_eLogType, "** CreateResSendFile ** Closing Booking: " & m_szResCheckID & " Table: " & m_lTableNo & " Value: " & m_dSaleTotal)
                                ' Fetches the current booking first, so its duration, visit time
                                ' and type can be read and the booking updated from that JSON.
                                Dim objResult = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & m_szTableLocation & "/Booking/" & m_szResCheckID, "", m_eLogType)
                                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                    Dim objJSON As New cJSONDecoderEx(objResult.m_szData)
                                    objJSON.Decode()
                                    Dim lOriginalDuration As Long = objJSON.GetLong("Duration")
                                    Dim dtBaseTime As Date = cUtilities.DecodeJSONDate2(objJSON.GetString("VisitDateTime"))
                                    Dim lMins As Long = 0
                                    Dim eType As cTransaction.eNumResType = objJSON.GetInteger("Type")
                                    Dim lDuration As Long = lOriginalDuration
                                    'Check to see if this was a Come and pay transaction and if the visit time has moved

                                    If lOriginalDuration <> 0 AndAlso eType = cTransaction.eNumResType.eNumResType_ComeAndPay Then
                                        ' For come-and-pay bookings, counts whole 15-minute steps
                                        ' from the visit time up to now. For example, a visit at
                                        ' 10:00 with now at 10:40 steps to 10:15 (15), then 10:30
                                        ' (30), then 10:45, which is past now and not counted,
                                        ' giving 30. A visit time still in the future skips the
                                        ' loop and gives 0.
                                        Do While dtBaseTime < Date.Now
                                            dtBaseTime = dtBaseTime.AddMinutes(15)
                                            If dtBaseTime <= Date.Now Then
                                                lMins += 15
                                            End If
                                        Loop
                                        ' The shortened duration has a floor of 15 minutes. It
                                        ' replaces the booked duration only when it is shorter, so
                                        ' a 120-minute booking closed after 30 minutes becomes 30.
                                        ' A booked duration of 0 is never changed.
                                        If lMins = 0 Then lMins = 15
                                        If lMins < lOriginalDuration Then
                                            lDuration = lMins
                                        End If
                                    End If
                                    UpdateBookingObject(objJSON, m_dSaleTotal, lDuration, "EndTransaction")

                                Else
                                    cLog.Log(m_szAppPath, m_eLogType, "CreateResSendFile Err1: " & objResult.m_szError)
                                End If

                                ' The receipt is posted even when the booking GET failed. Only an
                                ' eError result is copied into m_objResult, and the "Booking
                                ' Closed" line is logged either way.
                                objResult = m_objOAuth.MakePOSTRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & m_szTableLocation & "/Booking/" & m_szResCheckID & "/Receipt", m_szReceiptXML, "text/xml", m_eLogType)
                                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                    cLog.Log(m_szAppPath, m_eLogType, "CreateResSendFile Err2: " & objResult.m_szError)
                                    m_objResult.m_bError = True
                                    m_objResult.m_szError = objResult.m_szError
                                End If
                                cLog.Log(m_szAppPath, m_eLogType, ">> CreateResSendFile Booking Closed: " & m_szResCheckID & " Table: " & m_lTableNo & " Value: " & m_dSaleTotal)

                            Case eProcessType.eStoreTransaction
                                cLog.Log(m_szAppPath, m_eLogType, "** CreateResSendFile ** Storing Booking: " & m_szResCheckID & " Table: " & m_lTableNo & " Value: " & m_dSaleTotal)
                                ' Storing refreshes the booking with the sale total and its
                                ' unchanged duration. No receipt is posted on this path.
                                Dim objResult = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & m_szTableLocation & "/Booking/" & m_szResCheckID, "", m_eLogType)
                                If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                                    Dim objJSON As New cJSONDecoderEx(objResult.m_szData)
                                    objJSON.Decode()
                                    Dim lOriginalDuration As Long = objJSON.GetLong("Duration")
                                    UpdateBookingObject(objJSON, m_dSaleTotal, lOriginalDuration, "StoreTransaction")
                                Else
                                    cLog.Log(m_szAppPath, m_eLogType, "CreateResSendFile Storing Booking Err1: " & objResult.m_szError)
                                End If

                        End Select
                    End If

                Case cInterfaces.cTableResInterface.enumReservationInterface.eRCloudRes
                    If m_eType = eProcessType.eEndTransaction Then
                        If m_szResCheckID.Length > 0 Then
                            ' Only end of transaction is sent here, as a sale-finalised status
                            ' update on the reservation.
                            Dim objReq As New cRCloudRequests(mainModule.gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, m_szTableLocation, m_szCompanyCode, String.Empty)
                            Dim objRes = objReq.UpdateReservation(m_szResCheckID, cRCloudRequests.eStatusCodes.eSaleFinalised)
                            Dim bError = objRes.m_bError
                            objReq.Dispose()
                        End If
                    End If

                Case cInterfaces.cTableResInterface.enumReservationInterface.eDMNRes
                    If m_eType = eProcessType.eEndTransaction Then
                        If m_szResCheckID.Length > 0 Then
                            Dim objReq As New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
                            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult
                            Dim objHeaderInfo As New cWebRequest.cHeaderInfo
                            ' The Authorization header is the app ID and the second secret joined
                            ' by a colon.
                            objHeaderInfo.AddHeader("Authorization", m_szAppID & ":" & m_szResSecondSecret)
                            Dim szURL As String = m_szResURL
                            ' An empty configured URL falls back to the built-in default. A
                            ' trailing slash is added when missing so that "v4/bookings/" joins
                            ' onto the base correctly.
                            If szURL.Length = 0 Then szURL = "https://api.designmynight.com/"
                            If szURL.EndsWith("/") = False Then szURL &= "/"
                            Dim szID As String = String.Empty
                            szID = m_szResCheckID
                            Dim szPostData As String = String.Empty

                            ' The sale total is converted to Decimal before being written as the
                            ' only field, actual_spend, in the JSON body.
                            Dim decTotal As Decimal = CType(m_dSaleTotal, Decimal)


                            szPostData &= "{"
                            szPostData &= cUtilities.AddJSONField("actual_spend", decTotal, True, False)

                            szPostData &= "}"

                            objReq.TimeOutSeconds = m_iTimeout
                            cLog.Log(m_szAppPath, m_eLogType, "POST: " & szURL & "v4/bookings/" & szID & " Data: " & szPostData)
                            objResult = objReq.DoPostRequest(szURL & "v4/bookings/" & szID, objHeaderInfo, szPostData, "application/json", "application/json")
                            ' Only an eError result is logged. No error is recorded in m_objResult
                            ' for this interface.
                            If objResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objResult.m_szError)
                            Else
                                'Success so we don't actually need to do anything - but parse the data as a test...
                                Dim objJSON As New cJSONDecoderEx(objResult.m_szData)
                                objJSON.Decode()
                            End If
                        End If
                    End If

            End Select
        End Sub


    End Class

    ''' <summary>
    ''' A separate time range type at the outer class level, distinct from the nested
    ''' cResDiarySegment.cTimeScope, which uses different field names.
    ''' </summary>
    Public Class cTimeScope
        Public m_dtTimeFrom As Date
        Public m_dtTimeTo As Date
    End Class


End Class
