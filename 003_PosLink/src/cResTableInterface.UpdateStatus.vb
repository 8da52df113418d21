' Pushes a reservation status change for a table's transaction out to whichever reservation
' interface is configured, and builds the list of statuses an operator can pick from. UpdateStatus
' is the entry point: it sends nothing when the transaction has no ResCheckID or already holds the
' requested status. Otherwise it dispatches on m_eInterface to an inline XML-over-TCP request,
' UpdateRCloudStatus, UpdateDeignMyNightStatus or UpdateResDiaryStatus, and each of these fills
' the same cUpdateStatusResult passed ByRef. Course statuses are translated through the
' reservation-status reason codes: StatusCodeForCourse_Long and StatusCodeForCourse_String map
' eDrinks to eCourse16 onto code numbers 1 to 15 and read the matching record's numeric or text
' item data. GetStatusItems builds the picker from those same reason codes, and StoreTable sends a
' bare status request that carries only a table number and check ID.
Imports Microsoft.VisualBasic.Strings

Partial Public Class cResTableInterface


    ''' <summary>
    ''' Translates eStatus into a cRCloudRequests status code and sends it for the reservation.
    ''' eBillPrinted, eCleaned, eCleaning, eSaleFinalised and eDrinks to eDessert map to fixed
    ''' codes, while eCourse6 to eCourse16 take their code from the reason-code table. Every other
    ''' status, eSeated included, gives eNONE, so no request is made and objRes keeps whatever
    ''' UpdateStatus put in it. bIgnoreOpenStatus is accepted but not read here.
    ''' </summary>
    Private Sub UpdateRCloudStatus(ByRef objRes As cUpdateStatusResult, ByVal eStatus As EposDatabase.cTransaction.eNumResStatus, ByVal szResCheckID As String, ByVal bIgnoreOpenStatus As Boolean)
        ' Built from the ECR options and this interface's connection settings, and disposed after
        ' the request below.
        Dim objR As New cRCloudRequests(mainModule.gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, TableLocation, m_szCompanyCode, String.Empty)
        Dim eCode As cRCloudRequests.eStatusCodes

        eCode = cRCloudRequests.eStatusCodes.eNONE

        Select Case eStatus
            Case EposDatabase.cTransaction.eNumResStatus.eBillPrinted
                eCode = cRCloudRequests.eStatusCodes.eBillPrinted
            Case EposDatabase.cTransaction.eNumResStatus.eCleaned
                eCode = cRCloudRequests.eStatusCodes.eCleaned
            Case EposDatabase.cTransaction.eNumResStatus.eCleaning
                eCode = cRCloudRequests.eStatusCodes.eCleaning
            Case EposDatabase.cTransaction.eNumResStatus.eSaleFinalised
                eCode = cRCloudRequests.eStatusCodes.eSaleFinalised

            Case EposDatabase.cTransaction.eNumResStatus.eDrinks
                eCode = cRCloudRequests.eStatusCodes.eDrinks
            Case EposDatabase.cTransaction.eNumResStatus.eStarters
                eCode = cRCloudRequests.eStatusCodes.eStarters
            Case EposDatabase.cTransaction.eNumResStatus.eMain
                eCode = cRCloudRequests.eStatusCodes.eMain
            Case EposDatabase.cTransaction.eNumResStatus.eDessert
                eCode = cRCloudRequests.eStatusCodes.eDessert
            Case EposDatabase.cTransaction.eNumResStatus.eCourse6
                Try
                    ' The configured LongItemData is cast straight into the enum, so the reason
                    ' code must hold a number the remote side accepts. An exception during the
                    ' lookup or the cast falls back to eNONE, which suppresses the send.
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse7
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse8
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse9
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse10
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse11
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse12
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse13
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse14
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse15
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse16
                Try
                    eCode = CType(StatusCodeForCourse_Long(eStatus), cRCloudRequests.eStatusCodes)
                Catch ex As Exception
                    eCode = cRCloudRequests.eStatusCodes.eNONE
                End Try
            Case Else
                eCode = cRCloudRequests.eStatusCodes.eNONE
        End Select


        ' With eNONE, objRes is left untouched, so the caller's default no-error state stands.
        If Not eCode = cRCloudRequests.eStatusCodes.eNONE Then
            Dim objUpdateResult As cRCloudRequests.cUpdateReservationResult

            objUpdateResult = objR.UpdateReservation(szResCheckID, eCode)
            ' On success, eStatus is copied into m_eResState so UpdateStatus derives the new
            ' description from it. On failure m_eResState is left as it was, and only the error
            ' state and text change after the failure is logged.
            If Not objUpdateResult.m_bError Then
                With objRes
                    .m_eErrorState = eNumErrorState.eNoError
                    .m_szError = String.Empty

                    .m_eResState = eStatus
                End With
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objUpdateResult.m_szError)

                With objRes
                    .m_eErrorState = eNumErrorState.eError
                    .m_szError = objUpdateResult.m_szError
                End With
            End If


        End If

        objR.Dispose()
        objR = Nothing


    End Sub

    ''' <summary>
    ''' Maps eStatus to a stage text, posts it as current_stage for the booking, then confirms the
    ''' change by reading the stage back from the response. eSaleFinalised, eCleaned, eCleaning and
    ''' eBillPrinted use fixed texts, and every course status from eDrinks to eCourse16 takes its
    ''' text from the reason codes. eSeated sends "seated" only when bIgnoreOpenStatus is False. Any
    ''' status left with empty text sends nothing.
    ''' </summary>
    Private Sub UpdateDeignMyNightStatus(ByRef objRes As cUpdateStatusResult, ByVal eStatus As EposDatabase.cTransaction.eNumResStatus, ByVal szResCheckID As String, ByVal bIgnoreOpenStatus As Boolean)
        Dim szStatus As String


        szStatus = String.Empty

        ' Normalises a Nothing error text to empty, because several paths below return without
        ' assigning it.
        If IsNothing(objRes.m_szError) Then objRes.m_szError = String.Empty

        Select Case eStatus
            Case EposDatabase.cTransaction.eNumResStatus.eSaleFinalised
                szStatus = "left"
            Case EposDatabase.cTransaction.eNumResStatus.eCleaned
                szStatus = "cleaned"
            Case EposDatabase.cTransaction.eNumResStatus.eCleaning
                szStatus = "cleaning"
            Case EposDatabase.cTransaction.eNumResStatus.eBillPrinted
                szStatus = "bill"

            Case EposDatabase.cTransaction.eNumResStatus.eDrinks
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eStarters
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eMain
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eDessert
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
                ' Only eDessert has a fallback text. Other course statuses with no enabled
                ' reason-code text end up empty and are not sent.
                If szStatus.Length = 0 Then szStatus = "dessert"

            Case EposDatabase.cTransaction.eNumResStatus.eCourse6
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse7
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse8
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse9
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse10
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse11
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse12
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse13
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse14
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse15
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try
            Case EposDatabase.cTransaction.eNumResStatus.eCourse16
                Try
                    szStatus = StatusCodeForCourse_String(eStatus)
                Catch ex As Exception
                    szStatus = String.Empty
                End Try

            Case EposDatabase.cTransaction.eNumResStatus.eSeated
                ' bIgnoreOpenStatus is True only when UpdateStatus was not called with
                ' bFromFunction and m_bIgnoreOpenStatus is set.
                If Not bIgnoreOpenStatus Then szStatus = "seated"
        End Select

        ' Both the stage text and the booking ID must be non-empty; otherwise objRes is returned
        ' as the caller set it.
        If szStatus.Length > 0 AndAlso szResCheckID.Length > 0 Then
            Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
            Dim objData As EposWebComms.cWebRequest.cWebRequestResult = Nothing

            ' UpdateStatus only reaches this method after checking that APPID and ResSecondSecret
            ' are both non-empty.
            objHeader.AddHeader("Authorization", APPID & ":" & ResSecondSecret)

            Dim szReqURL As String = MakeDMNUrl()
            Dim szBookingID As String = String.Empty
            szBookingID = szResCheckID

            ' Spaces become underscores and the text is lower-cased when written to JSON, so a
            ' reason-code text of "Main Course" is sent as "main_course". The same transformed
            ' text is used in the read-back comparison below.
            szStatus = szStatus.Replace(" ", "_")


            Dim szPostData As String = String.Empty
            szPostData &= "{"
            ' The body is a single current_stage field wrapped in braces.
            szPostData &= EposDatabase.cUtilities.AddJSONField("current_stage", szStatus.ToLower, True, False)
            szPostData &= "}"

            ' m_objWebRequests is shared, so the timeout is set again before each post.
            m_objWebRequests.TimeOutSeconds = m_iTimeout

            ' The endpoint is MakeDMNUrl() with "v4/bookings/" and the ID appended by plain
            ' concatenation, so the base URL must already end with its separator. The same URL and
            ' body are logged before the post.
            Dim szDMNPostError As String = "POST: " & szReqURL & "v4/bookings/" & szBookingID & " Data: " & szPostData
            EposDatabase.cLog.Log(m_szAppPath, m_eLogType, szDMNPostError)

            objData = m_objWebRequests.DoPostRequest(szReqURL & "v4/bookings/" & szBookingID, objHeader, szPostData, "application/json", "application/json")
            ' A transport-level success is provisionally recorded here, including m_eResState, and
            ' is then checked against the returned booking.
            If (objData.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError) Then
                With objRes
                    .m_eErrorState = eNumErrorState.eNoError
                    .m_eResState = eStatus
                End With

                Dim objRead As New EposDatabase.cSimpleJSONRead(objData.m_szData)

                Dim objBooking As New cDesignMyNightBookingRec

                objBooking.Decode(objRead, "payload.booking")

                ' The sent stage is compared case-insensitively with CurrentStage decoded from
                ' "payload.booking". A mismatch turns the result into an error even though the
                ' post succeeded. m_eResState keeps eStatus in that case.
                If szStatus.ToLower = objBooking.CurrentStage.ToLower Then
                    objRes.m_szError = String.Empty
                    objRes.m_eErrorState = eNumErrorState.eNoError
                Else
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "Failed To Update Status Return IS " & objBooking.m_szStatus)

                    objRes.m_szError = "Failed To Update Status: " & szStatus
                    objRes.m_eErrorState = eNumErrorState.eError
                End If

            Else
                ' Transport failure: the web request's error text is logged and passed back
                ' unchanged.
                EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objData.m_szError)

                objRes.m_szError = objData.m_szError
                objRes.m_eErrorState = eNumErrorState.eError
            End If
        End If



    End Sub

    ''' <summary>
    ''' Returns the numeric item data configured for a course status, or 0. The course is mapped to
    ''' a code number from eDrinks = 1 through eCourse16 = 15. The cached eReservationStatusCodes
    ''' record with that number is then read. For example, eCourse6 gives code 5, and if record 5 is
    ''' enabled with LongItemData 42 the result is 42.
    ''' </summary>
    Private Function StatusCodeForCourse_Long(ByVal eCourseCode As EposDatabase.cTransaction.eNumResStatus) As Int64
        Dim objRec As EposDatabase.cReasonCodesRec
        Dim objTable As New EposDatabase.cReasonCodes
        Dim lCodeNo As Int64

        lCodeNo = 0
        Select Case eCourseCode
            Case EposDatabase.cTransaction.eNumResStatus.eDrinks
                lCodeNo = 1
            Case EposDatabase.cTransaction.eNumResStatus.eStarters
                lCodeNo = 2
            Case EposDatabase.cTransaction.eNumResStatus.eMain
                lCodeNo = 3
            Case EposDatabase.cTransaction.eNumResStatus.eDessert
                lCodeNo = 4
            Case EposDatabase.cTransaction.eNumResStatus.eCourse6
                lCodeNo = 5
            Case EposDatabase.cTransaction.eNumResStatus.eCourse7
                lCodeNo = 6
            Case EposDatabase.cTransaction.eNumResStatus.eCourse8
                lCodeNo = 7
            Case EposDatabase.cTransaction.eNumResStatus.eCourse9
                lCodeNo = 8
            Case EposDatabase.cTransaction.eNumResStatus.eCourse10
                lCodeNo = 9
            Case EposDatabase.cTransaction.eNumResStatus.eCourse11
                lCodeNo = 10
            Case EposDatabase.cTransaction.eNumResStatus.eCourse12
                lCodeNo = 11
            Case EposDatabase.cTransaction.eNumResStatus.eCourse13
                lCodeNo = 12
            Case EposDatabase.cTransaction.eNumResStatus.eCourse14
                lCodeNo = 13
            Case EposDatabase.cTransaction.eNumResStatus.eCourse15
                lCodeNo = 14
            Case EposDatabase.cTransaction.eNumResStatus.eCourse16
                lCodeNo = 15
        End Select

        ' Non-course statuses leave lCodeNo at 0 and skip the lookup. A missing, disabled or
        ' non-positive record also ends at Return 0.
        If lCodeNo > 0 Then
            objRec = objTable.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eReservationStatusCodes, lCodeNo)
            If Not objRec Is Nothing Then
                If objRec.m_bDisabled = False AndAlso objRec.LongItemData > 0 Then
                    Return objRec.LongItemData
                End If

            End If
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Text counterpart of StatusCodeForCourse_Long, using the same 1 to 15 code mapping. It
    ''' returns the record's ItemData only when the record is enabled and the text is non-empty, and
    ''' String.Empty otherwise; UpdateDeignMyNightStatus treats empty as nothing to send.
    ''' </summary>
    Private Function StatusCodeForCourse_String(ByVal eCourseCode As EposDatabase.cTransaction.eNumResStatus) As String
        Dim objRec As EposDatabase.cReasonCodesRec
        Dim objTable As New EposDatabase.cReasonCodes
        Dim lCodeNo As Int64

        lCodeNo = 0
        Select Case eCourseCode
            Case EposDatabase.cTransaction.eNumResStatus.eDrinks
                lCodeNo = 1
            Case EposDatabase.cTransaction.eNumResStatus.eStarters
                lCodeNo = 2
            Case EposDatabase.cTransaction.eNumResStatus.eMain
                lCodeNo = 3
            Case EposDatabase.cTransaction.eNumResStatus.eDessert
                lCodeNo = 4
            Case EposDatabase.cTransaction.eNumResStatus.eCourse6
                lCodeNo = 5
            Case EposDatabase.cTransaction.eNumResStatus.eCourse7
                lCodeNo = 6
            Case EposDatabase.cTransaction.eNumResStatus.eCourse8
                lCodeNo = 7
            Case EposDatabase.cTransaction.eNumResStatus.eCourse9
                lCodeNo = 8
            Case EposDatabase.cTransaction.eNumResStatus.eCourse10
                lCodeNo = 9
            Case EposDatabase.cTransaction.eNumResStatus.eCourse11
                lCodeNo = 10
            Case EposDatabase.cTransaction.eNumResStatus.eCourse12
                lCodeNo = 11
            Case EposDatabase.cTransaction.eNumResStatus.eCourse13
                lCodeNo = 12
            Case EposDatabase.cTransaction.eNumResStatus.eCourse14
                lCodeNo = 13
            Case EposDatabase.cTransaction.eNumResStatus.eCourse15
                lCodeNo = 14
            Case EposDatabase.cTransaction.eNumResStatus.eCourse16
                lCodeNo = 15
        End Select

        If lCodeNo > 0 Then
            objRec = objTable.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eReservationStatusCodes, lCodeNo)
            If Not objRec Is Nothing Then
                If objRec.m_bDisabled = False AndAlso objRec.ItemData.Length > 0 Then
                    Return objRec.ItemData
                End If

            End If
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Sends a reservation status change for objTrans through the configured interface and returns
    ''' the outcome, along with the status text for m_eResState. The result starts as no error with
    ''' an empty message, and each branch may overwrite it. Passing bFromFunction as True forces
    ''' bIgnoreOpenStatus to False, so eSeated is still sent by UpdateDeignMyNightStatus.
    ''' </summary>
    Public Function UpdateStatus(ByRef objTrans As EposDatabase.cTransaction, ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eStatus As EposDatabase.cTransaction.eNumResStatus, ByVal bFromFunction As Boolean) As cUpdateStatusResult
        Dim szClerk As String
        Dim objRes As New cUpdateStatusResult
        Dim bIgnoreOpenStatus As Boolean
        objRes.m_eErrorState = eNumErrorState.eNoError
        objRes.m_szError = String.Empty
        bIgnoreOpenStatus = False
        If Not bFromFunction Then
            bIgnoreOpenStatus = m_bIgnoreOpenStatus
        Else
            bIgnoreOpenStatus = False
        End If

        ' A transaction with no reservation check ID is treated as success, with m_eResState 0 and
        ' nothing sent.
        If objTrans.ResCheckID.Length > 0 Then
            ' Requesting the status the transaction already has is a no-op that echoes the current
            ' status back.
            If Not objTrans.ResStatus = eStatus Then
                ' An interface value not listed below leaves the default no-error result.
                Select Case m_eInterface
                    Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eThirdPartyInterface

                        ' The third-party request carries the status as text from OrderStatusText,
                        ' not as the enum value.
                        Dim szSeatStatus As String = OrderStatusText(eStatus)
                        Dim objReply As cTCP.cTCPWaitResult
                        Dim objXML As New cXML


                        szClerk = String.Empty
                        If Not objClerkRec Is Nothing Then
                            szClerk = objClerkRec.Description
                        End If

                        ' The request gives the location, objTrans.Offset as the table, the check
                        ' ID, the status text and the clerk's description, which is empty when no
                        ' clerk record was passed.
                        objXML.AddLine("<request type=""UPDATE_STATUS"">")
                        objXML.AddLine(" <location>" & TableLocation & "</location>")
                        objXML.AddLine(" <table>" & objTrans.Offset & "</table>")
                        objXML.AddLine(" <checkid>" & objTrans.ResCheckID & "</checkid>")
                        objXML.AddLine(" <status>" & szSeatStatus & "</status>")
                        objXML.AddLine(" <user>" & szClerk & "</user>")
                        objXML.AddLine("</request>")

                        If SendData(objXML.Data, True) Then
                            ' The reply is read up to the closing response tag. A send failure and
                            ' a receive failure each report their own message.
                            objReply = m_objSocket.WaitForReply(10, "</response>")
                            If Not objReply.m_bError Then
                                Dim lRes As Int32
                                Dim szMsg As String

                                objXML.Reset()
                                objXML.Decode(objReply.Data, "")

                                ' A result of 0 means success; any other value reports the reply's
                                ' message as the error. This branch never sets m_eResState, so the
                                ' description below comes from its default value.
                                lRes = CType(objXML.XMLLongValue("result"), Int32)
                                szMsg = objXML.XMLStringValue("message")

                                If lRes = 0 Then
                                    objRes.m_eErrorState = eNumErrorState.eNoError
                                    objRes.m_szError = String.Empty
                                Else
                                    objRes.m_eErrorState = eNumErrorState.eError
                                    objRes.m_szError = szMsg
                                End If
                            Else
                                objRes.m_eErrorState = eNumErrorState.eError
                                objRes.m_szError = "Failed To Get Response"
                            End If

                        Else
                            objRes.m_eErrorState = eNumErrorState.eError
                            objRes.m_szError = "Failed To Send Data To " & m_objSocket.PortString
                        End If
                    Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eRCloudExchange
                        UpdateRCloudStatus(objRes, eStatus, objTrans.ResCheckID, bIgnoreOpenStatus)
                    Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight
                        ' Location, APPID and ResSecondSecret are checked in that order. The first
                        ' missing one is reported as a localised message through cUsrTxt.Txt, and
                        ' no request is made.
                        If TableLocation.Length > 0 Then
                            If APPID.Length > 0 Then
                                If ResSecondSecret.Length > 0 Then
                                    UpdateDeignMyNightStatus(objRes, eStatus, objTrans.ResCheckID, bIgnoreOpenStatus)
                                Else
                                    objRes.m_szError = EposDatabase.cUsrTxt.Txt("No Second Secret / Key Configured")
                                    objRes.m_eErrorState = eNumErrorState.eError
                                End If
                            Else
                                objRes.m_szError = EposDatabase.cUsrTxt.Txt("No APP ID Configured")
                                objRes.m_eErrorState = eNumErrorState.eError
                            End If
                        Else
                            objRes.m_szError = EposDatabase.cUsrTxt.Txt("No Location Configured")
                            objRes.m_eErrorState = eNumErrorState.eError
                        End If
                    ' With no interface, the change is accepted locally and nothing is sent.
                    Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eNoInterface
                        objRes.m_szError = String.Empty
                        objRes.m_eErrorState = eNumErrorState.eNoError
                    Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eResDiary
                        UpdateResDiaryStatus(objRes, eStatus, objTrans.ResCheckID, bIgnoreOpenStatus)
                End Select
            Else
                objRes.m_eErrorState = eNumErrorState.eNoError
                objRes.m_eResState = objTrans.ResStatus
            End If
        Else
            objRes.m_eErrorState = eNumErrorState.eNoError
            objRes.m_eResState = 0
        End If

        ' The description is always recomputed from the final m_eResState, so the no-check-ID path
        ' returns OrderStatusText(0).
        objRes.m_szStatusDescription = OrderStatusText(objRes.m_eResState)

        Return objRes
    End Function

    ''' <summary>
    ''' Builds the selectable status items, each with its eNumResStatus value in ItemData and its
    ''' label set through SetItem. The order is Seated, then the course items, then Bill Printed,
    ''' Cleaning and Left. Course items come from the reservation-status reason codes when any are
    ''' cached, and otherwise from four fixed defaults.
    ''' </summary>
    Public Function GetStatusItems() As System.Collections.ArrayList
        Dim objList As New System.Collections.ArrayList
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem

        objItem = New CustomControl.RoundedListview.RoundedListViewItem
        objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eSeated
        objItem.SetItem(1, 1, "Seated")
        objList.Add(objItem)

        Dim objReasonCodes As New EposDatabase.cReasonCodes
        Dim objReasonList As SortedList

        ' GetCacheArray returns a SortedList, so course items appear in the list's key order.
        objReasonList = objReasonCodes.GetCacheArray(EposDatabase.cReasonCodes.eReasonCodes.eReservationStatusCodes)
        If objReasonList.Count > 0 Then
            Dim objEnum As System.Collections.IDictionaryEnumerator
            Dim objEntry As System.Collections.DictionaryEntry
            Dim objRec As EposDatabase.cReasonCodesRec
            objEnum = objReasonList.GetEnumerator
            While objEnum.MoveNext
                objEntry = CType(objEnum.Current, System.Collections.DictionaryEntry)
                objRec = CType(objEntry.Value, EposDatabase.cReasonCodesRec)

                ' GetCourseStatusNo maps the code number back to a course status. Codes that map
                ' to 0 and records with an empty description are skipped. Unlike
                ' StatusCodeForCourse_Long and StatusCodeForCourse_String, this loop does not
                ' check m_bDisabled.
                Dim eCourseCode As EposDatabase.cTransaction.eNumResStatus = EposDatabase.cTransaction.GetCourseStatusNo(objRec.m_lCodeNo)

                If Not eCourseCode = 0 AndAlso objRec.Description.Length > 0 Then

                    objItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objItem.ItemData = eCourseCode
                    objItem.SetItem(1, 1, objRec.Description)
                    objList.Add(objItem)
                End If
            End While
        Else
            ' Fallback used only when no reservation-status reason codes are cached: the four
            ' basic courses with fixed English labels.
            objItem = New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eDrinks
            objItem.SetItem(1, 1, "Drinks")
            objList.Add(objItem)

            objItem = New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eStarters
            objItem.SetItem(1, 1, "Starters")
            objList.Add(objItem)

            objItem = New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eMain
            objItem.SetItem(1, 1, "Mains")
            objList.Add(objItem)

            objItem = New CustomControl.RoundedListview.RoundedListViewItem
            objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eDessert
            objItem.SetItem(1, 1, "Dessert")
            objList.Add(objItem)
        End If

        ' These closing statuses are always offered, whatever reason codes exist.
        objItem = New CustomControl.RoundedListview.RoundedListViewItem
        objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eBillPrinted
        objItem.SetItem(1, 1, "Bill Printed")
        objList.Add(objItem)

        objItem = New CustomControl.RoundedListview.RoundedListViewItem
        objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eCleaning
        objItem.SetItem(1, 1, "Cleaning")
        objList.Add(objItem)

        objItem = New CustomControl.RoundedListview.RoundedListViewItem
        objItem.ItemData = EposDatabase.cTransaction.eNumResStatus.eSaleFinalised
        objItem.SetItem(1, 1, "Left")
        objList.Add(objItem)

        Return objList
    End Function

    ''' <summary>
    ''' Sends an UPDATE_STATUS request for the given check ID and table number with empty status and
    ''' user fields. Only the third-party interface does anything; for every other interface the
    ''' result comes back with just m_eReservationSystem set.
    ''' </summary>
    Public Function StoreTable(ByVal szCheckID As String, ByVal ltableNo As Long) As cResult
        Dim objRes As New cResult
        Dim objReply As cTCP.cTCPWaitResult
        Dim objXML As New cXML


        ' Records which interface handled the call, so callers can tell what happened even when
        ' nothing was sent.
        objRes.m_eReservationSystem = m_eInterface
        Select Case m_eInterface
            Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eThirdPartyInterface

                Dim szSeatStatus As String = String.Empty
                Dim szClerk As String = String.Empty

                objXML.AddLine("<request type=""UPDATE_STATUS"">")
                objXML.AddLine(" <location>" & TableLocation & "</location>")
                objXML.AddLine(" <table>" & ltableNo & "</table>")
                objXML.AddLine(" <checkid>" & szCheckID & "</checkid>")
                objXML.AddLine(" <status>" & szSeatStatus & "</status>")
                objXML.AddLine(" <user>" & szClerk & "</user>")
                objXML.AddLine("</request>")

                If SendData(objXML.Data, True) Then
                    ' The reply is decoded but none of its values are read, so only a failure to
                    ' send or to receive a reply sets an error.
                    objReply = m_objSocket.WaitForReply(10, "</response>")
                    If Not objReply.m_bError Then
                        objXML.Reset()
                        objXML.Decode(objReply.Data, "")
                    Else
                        objRes.ErrorState = eNumErrorState.eError
                        objRes.ErrorMessage = "Failed To Get Response"
                    End If
                Else
                    objRes.ErrorState = eNumErrorState.eError
                    objRes.ErrorMessage = "Failed To Send Data To " & m_objSocket.PortString
                End If
        End Select

        Return objRes
    End Function

End Class
