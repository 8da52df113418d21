' Builds a list of upcoming free tables for one of several reservation back ends and pushes
' meal-course status changes for a booking to the Epos web service. GetNextFreeTables makes sure
' the interface is open, then branches on m_eInterface. Each branch calls its remote service,
' reads that service's reply format, and appends one cTableAvailInfo per usable slot to a single
' result object. UpdateResDiaryStatus maps a transaction status onto a diary course status and
' sends it with a PUT through the shared OAuth helper. Both methods report failure through the
' error state and message on the result object they fill, not by throwing.
Option Explicit On
Imports System.Xml

Imports EposDatabase
Imports EposDatabase.cDatabase
Imports EposDatabase.cDesignMyNight
Imports EposDatabase.cInterfaces

Partial Public Class cResTableInterface

#Region "Attributes"
    'True if this table interface has been initialised

    'Which interface type

    'Company code

    'ONCE table booking api web request timeout

    'The registered App ID for the ONCE API

    'The ResDiary app's IP address or name

    'The table duration in minutes (typically 120 = 2 hours)

    'Base path of epos app

    'How to log

    'OAuth setup


#End Region

#Region "Get Next Free Tables"
    ''' <summary>
    ''' Get table availability for next few days for a specified number of covers
    ''' </summary>
    Public Function GetNextFreeTables(ByVal iCovers As Integer) As cGetNextFreeTablesResult
        ' Errors never escape as exceptions from the branches below; each branch records them in
        ' objRes, which is always returned.
        Dim objRes As cGetNextFreeTablesResult


        ' The result starts as a success with an empty message, so any interface value not handled
        ' by the Select returns success with no tables added.
        objRes = New cGetNextFreeTablesResult()
        objRes.m_szError = String.Empty
        objRes.m_eErrorState = eNumErrorState.eNoError

        ' Opens the interface on first use, so callers need not open it before asking for
        ' availability.
        If (m_bInit = False) Then
            OpenInterfaceProc()
        End If

        ' Shared by every branch as the slot being appended; each branch recomputes it from the
        ' current array length before each append.
        Dim iTable As Integer        'Table index
        iTable = 0

        Select Case m_eInterface
            Case cTableResInterface.enumReservationInterface.eRestaurantSquare

                ' The request object is built from the interface settings (app path, IP, timeout,
                ' app ID, table location, company code) and is disposed once the reply has been
                ' copied.
                Dim obj As New cRCloudRequests(gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, Me.TableLocation, m_szCompanyCode, String.Empty)
                Dim objNextRes As cRCloudRequests.cGetNextFreeTablesResult

                ' Takes no covers argument, so iCovers has no effect on this branch and every
                ' returned record is passed through.
                objNextRes = obj.GetNextFreeTables()
                If (objNextRes.m_bError = False) Then
                    Dim arr As New ArrayList

                    ' A reply with no booking list leaves m_arrTables as it was and still counts
                    ' as success.
                    If (objNextRes.m_arrBookings Is Nothing = False) Then
                        For Each objRec As cRCloudRequests.cRCloudFreeTableRec In objNextRes.m_arrBookings

                            ' Grows the array by one for each record: with 3 entries already
                            ' present, iTable becomes 3 and ReDim Preserve to upper bound 3 gives
                            ' 4 slots with the old 3 kept.
                            If (objRes.m_arrTables Is Nothing) Then
                                iTable = 0
                            Else
                                iTable = objRes.m_arrTables.Length
                            End If

                            ReDim Preserve objRes.m_arrTables(iTable)

                            objRes.m_arrTables(iTable) = New cTableAvailInfo(objRec.TableNo, 0)
                            objRes.m_arrTables(iTable).TableNo = objRec.TableNo
                            objRes.m_arrTables(iTable).m_szTime = objRec.m_szTime
                            objRes.m_arrTables(iTable).m_iCovers = objRec.m_iCovers
                            objRes.m_arrTables(iTable).m_lAreaID = 0
                            ' This service supplies no separate table ID or area, so the table
                            ' number doubles as the ID and the area is fixed at 0.
                            objRes.m_arrTables(iTable).m_lTableId = objRec.TableNo
                            objRes.m_arrTables(iTable).m_dtTime = objRec.DateAndTime
                        Next


                    End If
                Else
                    ' On failure the service's own message is passed up unchanged and no tables
                    ' are added.
                    objRes.m_szError = objNextRes.m_szError
                    objRes.m_eErrorState = eNumErrorState.eError
                End If

                ' Runs on both the success and the error path, after all data has been copied out
                ' of objNextRes.
                obj.Dispose()
                obj = Nothing

            Case cTableResInterface.enumReservationInterface.eDesignMyNight
                Dim szURL As String, szData As String, szDate As String, szTime As String
                Dim Result As EposWebComms.cWebRequest.cWebRequestResult
                Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
                Dim iDuration As Integer     'Table duration in minutes


                ' Every returned slot is given this same duration; it is also sent in the request
                ' body.
                iDuration = m_iTableDuration

                ' The Authorization header is the app ID and the second secret joined by a colon.
                objHeader.AddHeader("Authorization", Me.APPID & ":" & Me.ResSecondSecret)
                Dim szHost As String = MakeDMNUrl()


                ' Uses TableLocation in the venue path when it differs from Location; when the two
                ' are equal the result is the same value anyway.
                Dim szLocation As String
                szLocation = Me.Location
                If (Me.TableLocation <> Me.Location) Then
                    szLocation = Me.TableLocation
                End If

                'DMN returns availability for the next few days from when you call it
                'It does not require time nor date

                'But the covers is mandatory - ensure we have a non-zero value
                If (iCovers < 2) Then
                    ' iCovers is passed by value, so raising 0 or 1 to 2 changes only this call; a
                    ' request for 4 stays 4.
                    iCovers = 2              'Arbitary
                End If

                ' Builds zero-padded local date and time strings, for example month 3 and day 5
                ' become "03" and "05", and 9:07 becomes "09:07". They are sent in the body and
                ' later stored on each slot.
                szDate = DateTime.Now.Year & "-" & DateTime.Now.Month.ToString.PadLeft(2, "0") & "-" & DateTime.Now.Day.ToString.PadLeft(2, "0")
                szTime = DateTime.Now.Hour.ToString.PadLeft(2, "0") & ":" & DateTime.Now.Minute.ToString.PadLeft(2, "0")

                ' The body has the shape {"booking": {date, time, num_people, duration}}. String
                ' fields pass True as the third argument to AddJSONField and numeric fields pass
                ' False. The last field passes False as the fourth argument.
                szData = ""
                szData &= "{"
                szData &= """booking"": {"
                szData &= EposDatabase.cUtilities.AddJSONField("date", szDate, True, True)
                szData &= EposDatabase.cUtilities.AddJSONField("time", szTime, True, True)
                szData &= EposDatabase.cUtilities.AddJSONField("num_people", iCovers, False, True)
                szData &= EposDatabase.cUtilities.AddJSONField("duration", iDuration, False, False)
                szData &= "}"
                szData &= "}"
                ' The timeout is set on the shared m_objWebRequests object, so it also stays in
                ' force for later requests made through that object.
                m_objWebRequests.TimeOutSeconds = m_iTimeout
                ' Asks the venue for its areas, with suggested times included.
                szURL = szHost & "v4/venues/" & szLocation & "/booking-availability?action=getAreas&includeSuggestedTime=true"

                ' Logs the full URL and body before the call, and the raw reply afterwards, so
                ' both sides of the exchange show up in the log.
                EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogType, "POST: " & szURL & " Data: " & szData)

                ' Only an eError code is treated as failure here; any other code goes on to parse
                ' m_szData.
                Result = m_objWebRequests.DoPostRequest(szURL, objHeader, szData, "application/json", "application/json")
                If (Result.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError) Then
                    objRes.m_szError = Result.m_szError
                    objRes.m_eErrorState = eNumErrorState.eError
                Else
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogType, "Data From GetNextFreeTables: " & Result.m_szData)

                    ' The reply is read as JSON, and areas are looked up by dotted path and array
                    ' index.
                    Dim objDataRead As New cSimpleJSONRead(Result.m_szData)
                    Dim objValue As cSimpleJSONRead.cFieldRec
                    Dim objArea As cDesignMyNightAreaRec
                    Dim iIndex As Integer, dtAvailable As DateTime
                    ' The current time with seconds dropped, used as a fallback when an area's
                    ' available time is not set.
                    Dim dtDefault As New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, 0)

                    objValue = objDataRead.GetValue("payload.areas")
                    If (objValue Is Nothing = False) Then
                        ' m_iMaxArray is the highest index, so -1 means an empty areas array and
                        ' no slots are added; a value of 2 means three areas are decoded, at
                        ' indexes 0, 1 and 2.
                        If (objValue.m_iMaxArray > -1) Then
                            For iIndex = 0 To objValue.m_iMaxArray

                                objArea = New cDesignMyNightAreaRec()
                                objArea.Decode(objDataRead, iIndex)

                                dtAvailable = objArea.m_dtAvailableTime
                                ' An area is kept only if its available time is not before its
                                ' bookable-from time; areas that fail this test are skipped
                                ' entirely.
                                If (dtAvailable >= objArea.m_dtBookableFrom) Then

                                    If (objRes.m_arrTables Is Nothing) Then
                                        iTable = 0
                                    Else
                                        iTable = objRes.m_arrTables.Length
                                    End If

                                    ReDim Preserve objRes.m_arrTables(iTable)

                                    objRes.m_arrTables(iTable) = New cTableAvailInfo(objArea.m_szName, 0)
                                    objRes.m_arrTables(iTable).m_dtTime = dtAvailable
                                    objRes.m_arrTables(iTable).m_iMinCovers = objArea.m_iMinPeople
                                    objRes.m_arrTables(iTable).m_iMaxCovers = objArea.m_iMaxPeople
                                    ' Covers is set to the area's maximum party size, so callers
                                    ' reading m_iCovers see capacity and not the requested covers.
                                    objRes.m_arrTables(iTable).m_iCovers = objArea.m_iMaxPeople
                                    objRes.m_arrTables(iTable).m_lAreaID = 0
                                    objRes.m_arrTables(iTable).m_szZone = objArea.Zone
                                    objRes.m_arrTables(iTable).m_lTableId = objArea.m_lTableNo
                                    objRes.m_arrTables(iTable).m_szNumber = objArea.m_szName
                                    objRes.m_arrTables(iTable).m_iDuration = iDuration
                                    objRes.m_arrTables(iTable).m_szDate = szDate
                                    objRes.m_arrTables(iTable).m_szTime = szTime

                                    'How on earth do we get the date and time here? Seem to be missing from this call
                                    If (objRes.m_arrTables(iTable).m_dtTime.Year < 2000) Then
                                        ' A year before 2000 marks a time that was never filled
                                        ' in, for example DateTime.MinValue, which has year 1;
                                        ' such slots get the current minute instead.
                                        objRes.m_arrTables(iTable).m_dtTime = dtDefault
                                    End If

                                    'Find matching table defined for the event from the area name
                                    Dim objTable As cDesignMyNightVenueRec.cTableRec
                                    ' Looks up the event's table by area name; when no table
                                    ' matches, m_szTableID and m_szTableName stay unset but the
                                    ' slot is still returned.
                                    objTable = m_objDesignMyNightEventSettings.GetTableRec(objArea.m_szName)
                                    If (objTable Is Nothing = False) Then
                                        objRes.m_arrTables(iTable).m_szTableID = objTable.m_szID
                                        objRes.m_arrTables(iTable).m_szTableName = objTable.m_szName
                                    End If

                                    iTable += 1
                                End If
                            Next
                        End If
                    End If

                End If

            ' This interface supports no availability lookup and reports an error state with an
            ' empty message.
            Case cTableResInterface.enumReservationInterface.eRestaurantCo

                objRes.m_eErrorState = eNumErrorState.eError
                objRes.m_szError = String.Empty

            ' Reads XML availability records from the Epos web service and keeps only the tables
            ' this interface already knows about.
            Case cTableResInterface.enumReservationInterface.eEpos
                Dim Result As EposWebComms.cWebRequest.cWebRequestResult
                Dim arr As ArrayList, lngTableID As Long, dtTime As Date, iTableCovers As Integer, objTable As cTableInfo, szTableNumber As String
                Dim objThisNode As XmlNode, objNestedNode As XmlNode
                Dim objXML As cXML, objNode As XmlNode

                ' An authenticated GET for the table location; the reply is expected as XML.
                Result = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & Me.TableLocation & "/NextFreeTables", "text/xml", Me.m_eLogType)

                If (Result.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                    objRes.m_eErrorState = eNumErrorState.eNoError
                    objRes.m_szError = String.Empty

                    objXML = New cXML()
                    ' The response content type is passed along with the data so that cXML can
                    ' decode the body.
                    objXML.Decode(Result.m_szData, Result.m_szResponseContent)

                    ' Each child of each top-level node is one availability record, holding
                    ' AvailableTime, Covers, TableIds and TableNumber elements.
                    For Each objNode In objXML.XMLNodes("")
                        For Each objThisNode In objNode
                            ' A new table-ID list and an empty table number for each record, so
                            ' IDs from one record do not carry over into the next.
                            arr = New ArrayList

                            szTableNumber = String.Empty
                            For Each objNestedNode In objThisNode
                                Select Case objNestedNode.Name
                                    Case "AvailableTime"
                                        dtTime = cUtilities.DecodeXMLDate2(objNestedNode.InnerText)
                                    Case "Covers"
                                        iTableCovers = cUtilities.StringToInt(objNestedNode.InnerText)
                                    ' A record may list several table IDs, and each one becomes a
                                    ' separate slot that shares the record's time, covers and
                                    ' number.
                                    Case "TableIds"
                                        For Each item As XmlNode In objNestedNode.ChildNodes
                                            arr.Add(cUtilities.StringToLong(item.InnerText))
                                        Next
                                    Case "TableNumber"
                                        szTableNumber = (cUtilities.StringtoString(objNestedNode.InnerText))
                                End Select
                            Next

                            If (arr.Count > 0) Then
                                For Each lngTableID In arr
                                    ' IDs of zero or below are skipped, and so are IDs that
                                    ' GetTable cannot resolve; the resolved table gives the slot
                                    ' its area ID.
                                    If (lngTableID > 0) Then
                                        objTable = Me.GetTable(lngTableID)
                                        If (objTable Is Nothing = False) Then
                                            Dim bOK As Boolean = False
                                            ' A positive iCovers keeps only records with at least
                                            ' that many covers: a request for 4 keeps a record of
                                            ' 6 and drops a record of 2. Zero or a negative value
                                            ' keeps every record.
                                            If (iCovers > 0) Then
                                                If (iTableCovers >= iCovers) Then bOK = True Else bOK = False
                                            Else
                                                bOK = True
                                            End If
                                            If (bOK) Then
                                                If (objRes.m_arrTables Is Nothing) Then
                                                    iTable = 0
                                                Else
                                                    iTable = objRes.m_arrTables.Length
                                                End If

                                                ' Same append-by-one growth as the other branches,
                                                ' so entries stay in reply order.
                                                ReDim Preserve objRes.m_arrTables(iTable)

                                                objRes.m_arrTables(iTable) = New cTableAvailInfo(szTableNumber, objTable.AreaId)
                                                objRes.m_arrTables(iTable).m_dtTime = dtTime
                                                objRes.m_arrTables(iTable).m_iCovers = iTableCovers
                                                objRes.m_arrTables(iTable).m_lAreaID = objTable.AreaId
                                                objRes.m_arrTables(iTable).m_lTableId = lngTableID
                                                objRes.m_arrTables(iTable).m_szNumber = szTableNumber
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                Else

                    ' Failure is logged with the service's message, and the same message is
                    ' returned to the caller.
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogType, "GetNextFreeTables Err: " & Result.m_szError)
                    objRes.m_eErrorState = eNumErrorState.eError
                    objRes.m_szError = Result.m_szError
                End If
        End Select

        ' If nothing was appended, m_arrTables keeps its initial value, so callers must allow for
        ' no tables being present.
        Return objRes
    End Function
#End Region

#Region "Update Res Diary Status"
    ''' <summary>
    ''' Fills the caller's objRes in place. On success, and whenever no request is sent, m_eResState
    ''' is set to eStatus; on a failed PUT it is left unchanged.
    ''' </summary>
    Private Sub UpdateResDiaryStatus(ByRef objRes As cUpdateStatusResult, ByVal eStatus As EposDatabase.cTransaction.eNumResStatus, ByVal szResCheckID As String, ByVal bIgnoreOpenStatus As Boolean)
        Dim Result As EposWebComms.cWebRequest.cWebRequestResult, ePresetStatus As eRestaurantDiaryCourseStatus, bUpdateRD As Boolean

        ' When bIgnoreOpenStatus is set, an eOpen status is not sent anywhere and is still
        ' reported as applied.
        bUpdateRD = True
        If (bIgnoreOpenStatus) Then
            'Don't update actual clear response to open
            If (eStatus = cTransaction.eNumResStatus.eOpen) Then
                bUpdateRD = False
            End If
        End If

        If (bUpdateRD) Then
            ' Starts at 0, and statuses not listed in the Select keep this value when the
            ' eNoStatus test below is made.
            ePresetStatus = 0
            Select Case eStatus
                ' Fixed statuses map one-to-one onto course statuses; eNeutral maps to eNoStatus,
                ' which means no request is sent.
                Case cTransaction.eNumResStatus.eNeutral
                    ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                Case cTransaction.eNumResStatus.eOpen
                    ePresetStatus = eRestaurantDiaryCourseStatus.eOpen
                Case cTransaction.eNumResStatus.eBill       'Bill
                    ePresetStatus = eRestaurantDiaryCourseStatus.eBill
                Case cTransaction.eNumResStatus.eClean      'Cleaning
                    ePresetStatus = eRestaurantDiaryCourseStatus.eCleaning
                Case cTransaction.eNumResStatus.ePaid       'Paid
                    ePresetStatus = eRestaurantDiaryCourseStatus.ePaid
                Case cTransaction.eNumResStatus.eCleaned    'Cleaned
                    ePresetStatus = eRestaurantDiaryCourseStatus.eCleaned
                Case cTransaction.eNumResStatus.eClosed     'Closed
                    ePresetStatus = eRestaurantDiaryCourseStatus.eClosed
                ' The course-called statuses first ask StatusCodeForCourse_Long for a code. If
                ' that call throws or returns eNoStatus, the fixed course status for drinks,
                ' starter, main or dessert is used instead.
                Case cTransaction.eNumResStatus.eDrinksCalled       'Drinks called 
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                    If (ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus) Then ePresetStatus = eRestaurantDiaryCourseStatus.eDrinks
                Case cTransaction.eNumResStatus.eStarterCalled       'Starter called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                    If (ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus) Then ePresetStatus = eRestaurantDiaryCourseStatus.eStarter
                Case cTransaction.eNumResStatus.eMainCalled       'Main called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                    If (ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus) Then ePresetStatus = eRestaurantDiaryCourseStatus.eMain
                Case cTransaction.eNumResStatus.eDessertCalled       'Dessert called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                    If (ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus) Then ePresetStatus = eRestaurantDiaryCourseStatus.eDessert
                ' The extra round statuses have no fallback: if StatusCodeForCourse_Long throws or
                ' returns eNoStatus, nothing is sent and the call still reports success.
                Case cTransaction.eNumResStatus.eRound1Called       '1st extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound2Called       '2nd extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound3Called       '3rd extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound4Called       '4th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound5Called       '5th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound6Called       '6th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound7Called       '7th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound8Called       '8th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound9Called       '9th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound10Called       '10th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
                Case cTransaction.eNumResStatus.eRound11Called       '11th extra web menu round called
                    Try
                        ePresetStatus = StatusCodeForCourse_Long(eStatus)
                    Catch ex As Exception
                        ePresetStatus = eRestaurantDiaryCourseStatus.eNoStatus
                    End Try
            End Select

            ' eNoStatus is the signal to skip the network call entirely.
            If (ePresetStatus <> eRestaurantDiaryCourseStatus.eNoStatus) Then
                ' The course status is sent as the body of a PUT to the booking's MealStatus
                ' resource, with the booking identified by szResCheckID.
                Result = m_objOAuth.MakePUTRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & Me.TableLocation & "/Booking/" & szResCheckID & "/MealStatus", ePresetStatus, Me.m_eLogType)

                ' Only an eError code counts as failure; it is logged and its message copied into
                ' objRes.
                If (Result.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError) Then
                    EposDatabase.cLog.Log(m_szAppPath, Me.m_eLogType, "UpdateStatus Err: " & Result.m_szError)
                    objRes.m_eErrorState = eNumErrorState.eError
                    objRes.m_szError = Result.m_szError
                Else
                    objRes.m_eErrorState = eNumErrorState.eNoError
                    objRes.m_szError = String.Empty
                    objRes.m_eResState = eStatus
                End If
            Else
                'Do nothing
                objRes.m_eErrorState = eNumErrorState.eNoError
                objRes.m_szError = String.Empty
                objRes.m_eResState = eStatus
            End If
        Else
            'Ignoring
            objRes.m_eErrorState = eNumErrorState.eNoError
            objRes.m_szError = String.Empty
            objRes.m_eResState = eStatus
        End If
    End Sub
#End Region

End Class
