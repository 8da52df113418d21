' Moves a booking from one table to another on whichever reservation system the interface was
' opened for. It also provides the area and table lookups, the settings accessors and the open and
' close calls around that move. OpenInterface stores the connection settings, clamps the timeout
' and hands off to OpenInterfaceProc. MoveTable then picks a transport from m_eInterface: an XML
' request and confirm exchange over m_objSocket, OAuth GET and PUT web calls, a JSON POST with an
' authorization header, or a request object that transfers the table. The table lookups walk
' m_arrAreas, which is keyed by area ID, and FindTable tries a reservation reference before a
' table number. CloseInterface stops the timer and disconnects both sockets.
Imports EposWebComms
Imports EposDatabase
Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Net.Sockets
Imports EposComms
Partial Public Class cResTableInterface

    ''' <summary>
    ''' Builds a new result from the booking's fields and deposits before dispatching, so a branch
    ''' that fails or exits early still returns the booking details with its error state. lFromTable
    ''' is used only by the MYCHECK branch. iMaxDuration is sent only there, and only when it is
    ''' positive. objClerkRec may be Nothing, in which case an empty user is sent.
    ''' </summary>
    Public Function MoveTable(objBooking As cResult, lFromTable As Long, lTableTo As Long, iMaxDuration As Integer, objClerkRec As cClerkRec) As cResult
        Dim objResult As New cResult
        objResult.m_eReservationSystem = m_eInterface
        objResult.ResCheckID = objBooking.ResCheckID
        objResult.ResState = objBooking.ResState
        objResult.ResType = objBooking.ResType
        objResult.BookingRef = objBooking.BookingRef
        objResult.Covers = objBooking.Covers
        objResult.DepositMedia = objBooking.DepositMedia
        objResult.LoyaltySystem = objBooking.LoyaltySystem
        objResult.EMailAddress = objBooking.EMailAddress
        objResult.GuestName = objBooking.GuestName
        If objBooking.m_arrDeposits IsNot Nothing Then
            For Each objDeposit As cRoomDepositRec In objBooking.m_arrDeposits
                objResult.AddDeposit(objDeposit)
            Next
        End If
        ' An interface not listed here falls through and returns the copied booking, with the
        ' error state left as cResult created it.
        Select Case m_eInterface
            Case cInterfaces.cTableResInterface.enumReservationInterface.MYCHECK
                Dim X As New cXML
                Dim lResCheckIDLen As Integer
                lResCheckIDLen = objBooking.ResCheckID.Length
                objResult.ResCheckID = objBooking.ResCheckID
                Dim objTCPResult As cTCP.cTCPWaitResult
                Dim szClerkDesc As String = String.Empty
                If objClerkRec IsNot Nothing Then
                    szClerkDesc = objClerkRec.Description
                End If
                ' Both location tags carry the same TableLocation, so only the table numbers
                ' differ. For example, moving check ABC from table 4 to table 7 with a limit of 90
                ' sends checkid ABC, fromtable 4, totable 7 and duration 90.
                X.AddLine("<request type=""MOVE_CHECK"">")
                X.AddLine(" <fromlocation>" & TableLocation & "</fromlocation>")
                X.AddLine(" <tolocation>" & TableLocation & "</tolocation>")
                X.AddLine(" <checkid>" & objBooking.ResCheckID & "</checkid>")
                X.AddLine(" <fromtable>" & lFromTable & "</fromtable>")
                X.AddLine(" <totable>" & lTableTo & "</totable>")
                If iMaxDuration > 0 Then
                    X.AddLine(" <duration>" & iMaxDuration & "</duration>")
                End If
                X.AddLine("</request>")
                If SendData(X.Data, True) Then
                    ' Waits for a reply ending in the closing response tag. The wait uses a fixed
                    ' value of 10, not m_iTimeout.
                    objTCPResult = m_objSocket.WaitForReply(10, "</response>")
                    If objTCPResult.m_bError = False Then
                        X.Reset()
                        X.Decode(objTCPResult.Data, "")
                        ' A result of 0 means the server accepts the move, and the move is then
                        ' finished by a second confirm message that carries the clerk description
                        ' as the user. Any other value goes to the message checks below.
                        Dim iRes As Integer = CInt(X.XMLLongValue("result"))
                        Dim szError As String = X.XMLStringValue("message")
                        If iRes = 0 Then
                            X.Reset()
                            X.AddLine("<confirm type=""MOVE_CHECK"">")
                            X.AddLine(" <fromlocation>" & TableLocation & "</fromlocation>")
                            X.AddLine(" <tolocation>" & TableLocation & "</tolocation>")
                            X.AddLine(" <checkid>" & objBooking.ResCheckID & "</checkid>")
                            X.AddLine(" <fromtable>" & lFromTable & "</fromtable>")
                            X.AddLine(" <totable>" & lTableTo & "</totable>")
                            X.AddLine(" <user>" & szClerkDesc & "</user>")
                            X.AddLine("</confirm>")
                            ' The confirm is sent without waiting for a reply. Only after it is
                            ' sent are the booking fields copied onto the result again, and the
                            ' error state is not changed here.
                            If SendData(X.Data, False) Then
                                objResult.ResState = objBooking.ResState
                                objResult.ResType = objBooking.ResType
                                objResult.ResCheckID = objBooking.ResCheckID
                                objResult.Covers = objBooking.Covers
                                objResult.GuestName = objBooking.GuestName
                            Else
                                objResult.ErrorState = eNumErrorState.eError
                                objResult.ErrorMessage = "Failed To Send Data To " & m_objSocket.PortString
                                Return objResult
                            End If
                        Else
                            ' Two server messages are matched by substring and treated as success
                            ' with an empty message. When no booking is on the table, the result
                            ' returns at once. When a check is already open, control reaches the
                            ' same return below. The matching depends on the server's exact
                            ' English wording, so any other wording becomes an error.
                            If szError.IndexOf("There is no booking assigned to this table") > -1 Then
                                'Special Case Just Because A Check Exists On Another Table. Maybe We Want To Open A Check From A Res, So If No Booking On Table Then OK 
                                objResult.ErrorState = eNumErrorState.eNoError
                                objResult.ErrorMessage = String.Empty
                                Return objResult
                            End If
                            If szError.IndexOf("There is already a check open on this table") > -1 Then
                                objResult.ErrorState = eNumErrorState.eNoError
                                objResult.ErrorMessage = String.Empty
                            Else
                                ' Other server messages have underscores turned into spaces before
                                ' display, so Table_Locked becomes Table Locked.
                                szError = szError.Replace("_", " ")
                                objResult.ErrorState = eNumErrorState.eError
                                objResult.ErrorMessage = szError

                            End If
                            Return objResult
                        End If
                    Else
                        ' Reached when WaitForReply flags an error on the reply.
                        objResult.ErrorState = eNumErrorState.eError
                        objResult.ErrorMessage = "Failed To Get Response"
                        Return objResult
                    End If
                Else
                    objResult.ErrorState = eNumErrorState.eError
                    objResult.ErrorMessage = "Failed To Send Data To " & m_objSocket.PortString
                    Return objResult
                End If
            Case cInterfaces.cTableResInterface.enumReservationInterface.PARS_TS
                Dim objWebResponse As cWebRequest.cWebRequestResult
                ' Fetches the booking before the move. On a general error this logs, sets the
                ' error and leaves the Select. The result keeps the copied booking fields.
                objWebResponse = m_objOAuth.MakeGetRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & TableLocation & "/Booking/" & objBooking.ResCheckID, String.Empty, m_eLogType)
                If objWebResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    cLog.Log(m_szAppPath, m_eLogType, "MoveTable Err: " & objWebResponse.m_szError)
                    objResult.ErrorState = eNumErrorState.eError
                    objResult.ErrorMessage = objWebResponse.m_szError
                    Exit Select
                End If
                Dim objJson As New cJSONDecoderEx(objWebResponse.m_szData)
                objJson.Decode()
                Dim lAreaID As Long = objJson.GetLong("AreaId")
                Dim objTNoObj As New cTablePlanDet
                Dim szTRef As String = String.Empty
                ' Looks up the destination in the table-plan cache to get its reservation
                ' reference. If nothing is cached, the reference stays empty and FindTable matches
                ' by table number alone.
                Dim objT As cTablePlanDetRec = objTNoObj.FindCache(lTableTo)
                If objT IsNot Nothing Then
                    szTRef = objT.ResTableRef
                End If
                'Need To Find Table To By It's Table Location/Ref(i.e. Hire Coach)/Table Number
                Dim objTableInfoTo As cTableInfo = FindTable(-1, CStr(lTableTo), szTRef)
                If objTableInfoTo IsNot Nothing Then
                    Dim szJSON As String = "[" & objTableInfoTo.TableID & "]"
                    szJSON = objWebResponse.m_szData
                    Dim szToken As String = """Tables"":"
                    Dim iPos As Integer = szJSON.IndexOf(szToken)
                    If iPos > -1 Then
                        Dim szAfter As String = Mid(szJSON, iPos + szToken.Length + 1)
                        iPos = szAfter.IndexOf("""")
                        If iPos > -1 Then
                            szAfter = Mid(szAfter, 1, iPos - 1)
                            szJSON = szJSON.Replace(szAfter, "[" & objTableInfoTo.TableID & "]")
                        End If
                    End If

                    ' The PUT body is a JSON array holding only the destination's TableID, not its
                    ' table number. For TableID 12 the body is [12].
                    szJSON = "[" & objTableInfoTo.TableID & "]"
                    objWebResponse = m_objOAuth.MakePUTRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & TableLocation & "/Booking/" & objBooking.ResCheckID & "/Tables", szJSON, m_eLogType)
                    If objWebResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                        cLog.Log(m_szAppPath, m_eLogType, "MoveTable Err: " & objWebResponse.m_szError)
                        objResult.ErrorState = eNumErrorState.eError
                        objResult.ErrorMessage = objWebResponse.m_szError
                        Exit Select
                    End If
                    ' On success, the booking reference, ID, covers and guest name are read from
                    ' the PUT response, so the result shows the server's view after the move.
                    ' State and type still come from the passed booking.
                    objJson = New cJSONDecoderEx(objWebResponse.m_szData)
                    objJson.Decode()
                    objResult.ResState = objBooking.ResState
                    objResult.ResType = objBooking.ResType
                    objResult.BookingRef = objJson.GetString("BookingReference")
                    objResult.ResCheckID = objJson.GetString("BookingId")
                    objResult.Covers = CInt(objJson.GetLong("Covers"))
                    objResult.GuestName = objJson.GetString("CustomerFullName")
                    objResult.ErrorState = eNumErrorState.eNoError
                    objResult.ErrorMessage = String.Empty
                Else
                    ' Reached when FindTable matches no area table by reference or by number.
                    objResult.ErrorState = eNumErrorState.eError
                    objResult.ErrorMessage = "Failed To Find Table Ref For Table: " & lTableTo
                End If
            Case cInterfaces.cTableResInterface.enumReservationInterface.DESIGNMYNIGHT
                ' A booking with no check ID makes no request, and the copied result is returned
                ' with its error state unchanged.
                If objBooking.ResCheckID.Length = 0 Then
                    Exit Select
                End If
                Dim objC As New cWebRequest(m_szAppPath, m_szVersionString)
                Dim objWebResponse As cWebRequest.cWebRequestResult
                Dim objHeaderInfo As New cWebRequest.cHeaderInfo
                ' The Authorization header is the app ID and the second secret joined by a colon.
                objHeaderInfo.AddHeader("Authorization", m_szAppID & ":" & m_szResSecondSecret)
                Dim szDMNURL As String = MakeDMNUrl()
                Dim szDMNData As String = String.Empty
                Dim szID As String = objBooking.ResCheckID
                Dim szJSONData As String = String.Empty
                If m_objDesignMyNightEventSettings IsNot Nothing Then
                    Dim objTNoObj As New cTablePlanDet
                    Dim szTRef As String = String.Empty
                    Dim objT As cTablePlanDetRec = objTNoObj.FindCache(lTableTo)
                    If objT IsNot Nothing Then
                        szTRef = objT.ResTableRef
                    End If
                    ' The venue settings are searched by the table number as text and by the
                    ' cached reservation reference. The matched record's ID and name form the only
                    ' content of the POST body, inside an assigned_area object.
                    Dim objTRec As cDesignMyNightVenueRec.cTableRec = m_objDesignMyNightEventSettings.GetTableRecNameOrRef(CStr(lTableTo), szTRef)
                    If objTRec IsNot Nothing Then
                        szJSONData &= "{"
                        szJSONData &= """assigned_area"":{"

                        szJSONData &= cUtilities.AddJSONField("id", objTRec.m_szID, True, True)
                        szJSONData &= cUtilities.AddJSONField("name", objTRec.m_szName, True, False)

                        szJSONData &= "}"
                        szJSONData &= "}"

                        ' The request timeout is m_iTimeout, which OpenInterface keeps between 5
                        ' and 20.
                        objC.TimeOutSeconds = m_iTimeout
                        cLog.Log(m_szAppPath, m_eLogType, "MoveTable POST: " & szDMNURL & "v4/bookings/" & szID & " Data: " & szJSONData)

                        objWebResponse = objC.DoPostRequest(szDMNURL & "v4/bookings/" & szID, objHeaderInfo, szJSONData, "application/json", "application/json")
                        ' On success the response is logged and decoded, but none of its fields
                        ' are copied to the result. The caller therefore gets the booking's
                        ' original fields back.
                        If objWebResponse.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                            cLog.Log(m_szAppPath, m_eLogType, "MoveTable Data: " & objWebResponse.m_szData)
                            Dim objJSon As New cJSONDecoderEx(objWebResponse.m_szData)
                            objJSon.Decode()
                            Exit Select
                        Else
                            If objWebResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                                cLog.Log(m_szAppPath, m_eLogType, "MoveTable Err: " & objWebResponse.m_szError)
                                objResult.ErrorState = eNumErrorState.eError
                                objResult.ErrorMessage = objWebResponse.m_szError
                                Exit Select
                            End If
                        End If
                    Else
                        cLog.Log(m_szAppPath, m_eLogType, "MoveTable -  Failed To Find Table Record For Table: " & lTableTo)
                        objResult.ErrorState = eNumErrorState.eError
                        objResult.ErrorMessage = "Failed To Find Table Record For Table: " & lTableTo
                    End If
                Else
                    cLog.Log(m_szAppPath, m_eLogType, "MoveTable -  No DMN Settings")
                    objResult.ErrorState = eNumErrorState.eError
                    objResult.ErrorMessage = "No DMN Settings"
                End If
            Case cInterfaces.cTableResInterface.enumReservationInterface.RCLOUD
                ' A new request object is built on each call from gblOptions.cThisECR and the
                ' stored settings. It passes m_szIP directly rather than the trimmed ResURL, and
                ' it is disposed once the branch is done.
                Dim objRCRes As New cRCloudRequests(gblOptions.cThisECR, m_szAppPath, m_szIP, m_iTimeout, m_szAppID, TableLocation, m_szCompanyCode, String.Empty)
                ' Unlike the other branches, covers and guest name come from the booking returned
                ' by TransferTable, while the reference and check ID stay as passed.
                Dim objU As cRCloudRequests.cUpdateReservationResult = objRCRes.TransferTable(objBooking.ResCheckID, lTableTo)
                If Not objU.m_bError Then
                    objResult.ErrorState = eNumErrorState.eNoError
                    objResult.ErrorMessage = String.Empty
                    objResult.ResState = objBooking.ResState
                    objResult.ResType = objBooking.ResType
                    objResult.BookingRef = objBooking.BookingRef
                    objResult.ResCheckID = objBooking.ResCheckID
                    objResult.Covers = objU.m_objBooking.m_iCovers
                    objResult.GuestName = objU.m_objBooking.CustomerName
                Else
                    cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objU.m_szError)
                    objResult.ErrorState = eNumErrorState.eError
                    objResult.ErrorMessage = objU.m_szError
                End If
                objRCRes.Dispose()
        End Select
        Return objResult
    End Function
    ''' <summary>
    ''' Adds one column and fills it with area descriptions, skipping areas that have no tables or a
    ''' blank description. Each item's data is the area record itself. iSelIndex counts only the
    ''' added items, so it matches the item's position. For example, if the first area is skipped
    ''' and the second has ID lSelArea, index 0 is selected. If no area matches, no selection is
    ''' made here.
    ''' </summary>
    Public Sub InitAreaCombo(objCombo As CustomControl.ComboBoxEx2, lSelArea As Long)
        objCombo.AddCol(1, 800)
        objCombo.Items.Clear()
        Dim objItem As CustomControl.ComboBoxExItem
        Dim iSelIndex As Integer = 0
        For Each DE As DictionaryEntry In m_arrAreas
            Dim objArea As cAreaRec = DE.Value
            If objArea.TableCount > 0 Then
                If objArea.Description.Length > 0 Then
                    objItem = New CustomControl.ComboBoxExItem
                    objItem.SetItem(1, objArea.Description)
                    objItem.ItemData = objArea
                    objCombo.Items.Add(objItem)
                    If objArea.m_lAreaID = lSelArea Then
                        objCombo.SelectedIndex = iSelIndex
                    End If
                    iSelIndex += 1
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Stops the timer first, then disconnects the keep-alive socket and the main socket. Any
    ''' pending table request is disposed and its field cleared, so a second call skips it. The
    ''' returned result carries only the interface type.
    ''' </summary>
    Public Function CloseInterface() As cResult
        KillTimer()
        Dim objR As New cResult
        objR.m_eReservationSystem = m_eInterface
        m_objKeepAliveSocket.Disconnect()
        m_objSocket.Disconnect()
        If m_objMyCheckTableRequest IsNot Nothing Then
            m_objMyCheckTableRequest.Dispose()
            m_objMyCheckTableRequest = Nothing
        End If
        Return objR

    End Function
    ''' <summary>
    ''' Asks each area in turn and returns the first match, so when two areas hold the same
    ''' reference, the one met first in m_arrAreas wins. Returns Nothing when there is no match.
    ''' </summary>
    Private Function GetTable(lTableRef As Long) As cTableInfo
        'Finds A Table In We're Not Sure What Area
        For Each DE As DictionaryEntry In m_arrAreas
            Dim objArea As cAreaRec = DE.Value
            Dim objTable As cTableInfo = objArea.GetTable(lTableRef)
            If objTable IsNot Nothing Then
                Return objTable
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Works like GetTable, but passes the number to each area as text.
    ''' </summary>
    Private Function GetFromTableNo(lTableNo As Long) As cTableInfo
        'Finds A Table Number In We're Not Sure What Area
        For Each DE As DictionaryEntry In m_arrAreas
            Dim objArea As cAreaRec = DE.Value
            Dim objTable As cTableInfo = objArea.GetFromTableNo(CStr(lTableNo))
            If objTable IsNot Nothing Then
                Return objTable
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing both when the list was never loaded and when the ID is absent, so callers
    ''' cannot tell these cases apart. The three lookups below follow the same rule for their own
    ''' lists.
    ''' </summary>
    Private Function GetSpecialRequestRec(lID As Long) As cResDiaryDescRec
        Dim objRec As cResDiaryDescRec = Nothing
        If m_arrSpecialRequests IsNot Nothing Then
            If m_arrSpecialRequests.ContainsKey(lID) Then
                objRec = m_arrSpecialRequests(lID)
            End If
        End If
        Return objRec
    End Function
    Private Function GetCustomerTypesRec(lID As Long) As cResDiaryDescRec
        Dim objRec As cResDiaryDescRec = Nothing
        If m_arrCustomerTypes IsNot Nothing Then
            If m_arrCustomerTypes.ContainsKey(lID) Then
                objRec = m_arrCustomerTypes(lID)
            End If
        End If
        Return objRec
    End Function
    Private Function GetChannelRec(lID As Long) As cResDiaryDescRec
        Dim objRec As cResDiaryDescRec = Nothing
        If m_arrChannels IsNot Nothing Then
            If m_arrChannels.ContainsKey(lID) Then
                objRec = m_arrChannels(lID)
            End If
        End If
        Return objRec
    End Function
    Private Function GetInterestRec(lID As Long) As cResDiaryDescRec
        Dim objRec As cResDiaryDescRec = Nothing
        If m_arrIntrests IsNot Nothing Then
            If m_arrIntrests.ContainsKey(lID) Then
                objRec = m_arrIntrests(lID)
            End If
        End If
        Return objRec

    End Function
    ''' <summary>
    ''' Unlike the lookups above, this expects m_arrAreas to exist. It returns Nothing only for an
    ''' unknown ID.
    ''' </summary>
    Public Function GetArea(lAreaID As Long) As cAreaRec
        If m_arrAreas.ContainsKey(lAreaID) Then
            Return m_arrAreas(lAreaID)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Makes two passes over the areas: first by reservation reference, when a non-empty one is
    ''' given, then by table number. A positive lAreaID limits both passes to that one area, while
    ''' zero or a negative value, such as the -1 from MoveTable, searches all areas. A reference
    ''' match wins over a number match, so if the reference is on table 12 and number 7 is asked
    ''' for, table 12 is returned.
    ''' </summary>
    Public Function FindTable(lAreaID As Long, szTableNo As String, szTableReservationRef As String) As cTableInfo
        If m_arrAreas IsNot Nothing Then
            If szTableReservationRef IsNot Nothing Then
                If szTableReservationRef.Length > 0 Then
                    'Use The Reservation Ref To Find The Table Because PC Changes It's Name, So The cPName Changed
                    For Each DE As DictionaryEntry In m_arrAreas
                        Dim objArea As cAreaRec = DE.Value
                        Dim bOK As Boolean = False
                        If lAreaID > 0 Then
                            If objArea.m_lAreaID = lAreaID Then
                                bOK = True
                            End If
                        Else
                            bOK = True
                        End If
                        If bOK Then
                            Dim objT As cTableInfo = objArea.FindTableUsingRef(szTableReservationRef)
                            If objT IsNot Nothing Then
                                Return objT
                            End If
                        End If
                    Next
                End If
            End If
            For Each DE As DictionaryEntry In m_arrAreas
                Dim objArea As cAreaRec = DE.Value
                Dim bOK As Boolean = False

                If lAreaID > 0 Then
                    If objArea.m_lAreaID = lAreaID Then
                        bOK = True
                    End If
                Else
                    bOK = True
                End If
                If bOK Then
                    Dim objT As cTableInfo = objArea.FindTable(szTableNo)
                    If objT IsNot Nothing Then
                        Return objT
                    End If
                End If
            Next
        End If
        ' Used for DESIGNMYNIGHT only, when the area lists give no match. A table is then built
        ' from the venue settings with TableID 0 and TableNo set to the venue record's ID, so its
        ' TableID does not point to a local table.
        If m_eInterface = cInterfaces.cTableResInterface.enumReservationInterface.DESIGNMYNIGHT Then
            If m_objDesignMyNightEventSettings IsNot Nothing Then
                Dim objTable As cDesignMyNightVenueRec.cTableRec = m_objDesignMyNightEventSettings.GetTableRecNameOrRef(szTableNo, szTableReservationRef)
                If objTable IsNot Nothing Then
                    Dim objTableInfo As New cTableInfo
                    objTableInfo.TableID = 0
                    objTableInfo.TableNo = objTable.m_szID
                    objTableInfo.Covers = objTable.m_iMaxCovers
                    objTableInfo.MinCovers = objTable.m_iMinCovers
                    objTableInfo.TableName = objTable.m_szName
                    Return objTableInfo
                End If
            End If
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' These accessors return trimmed copies of the stored settings, and a setting never given
    ''' reads as an empty string. That lets MoveTable concatenate TableLocation into URLs and XML
    ''' without a null check.
    ''' </summary>
    Public ReadOnly Property TableLocation As String
        Get
            If m_szTableLocation Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szTableLocation)
            End If
        End Get
    End Property
    Public ReadOnly Property Location As String
        Get
            If m_szLocation Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szLocation)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored IP setting, which is the address given to OpenInterface.
    ''' </summary>
    Public ReadOnly Property ResURL As String
        Get
            If m_szIP Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szIP)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the duration copied from the interface settings in OpenInterface, with no trimming
    ''' or default.
    ''' </summary>
    Public ReadOnly Property TableDuration As Integer
        Get
            Return m_iTableDuration
        End Get
    End Property
    Public ReadOnly Property ResSecondSecret As String
        Get
            If m_szResSecondSecret Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szResSecondSecret)
            End If
        End Get
    End Property
    Public ReadOnly Property APPID As String
        Get
            If m_szAppID Is Nothing Then
                Return String.Empty
            Else
                Return Trim(m_szAppID)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Copies the connection settings, and three flags read through Flag1, from
    ''' objTableResInterface into fields. OpenInterfaceProc and later calls then read these fields.
    ''' The arguments must be supplied before any other call, because MoveTable and the lookups
    ''' depend on the fields set here.
    ''' </summary>
    Public Function OpenInterface(szAppPath As String, szCompanyCode As String, eInterFaceType As cInterfaces.cTableResInterface.enumReservationInterface, iPort As Integer, szIP As String, szTableLocation As String, szResSecondSecret As String, szAppID As String, szLocation As String, objTableResInterface As cInterfaces.cTableResInterface, szVersionString As String) As cResult
        m_eInterface = eInterFaceType
        m_szTableLocation = szTableLocation
        m_szLocation = szLocation
        m_szAppPath = szAppPath
        m_szVersionString = szVersionString
        m_iPort = iPort
        m_lDepositMedia = objTableResInterface.DepositMedia
        m_eLoyaltySystem = objTableResInterface.LoyaltySystem
        m_szIP = szIP
        m_iTableDuration = objTableResInterface.TableDuration
        m_szResSecondSecret = szResSecondSecret
        m_bIgnoreOpenStatus = objTableResInterface.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eResFlagIgnoreOpenStatus)
        m_szAppID = szAppID
        m_szCompanyCode = szCompanyCode
        m_iTimeout = objTableResInterface.TimeOut
        m_bDontAllowTransfer = objTableResInterface.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eResFlagDontAllowTableTransfer)
        m_bAllowCancel = objTableResInterface.Flag1(cInterfaces.cTableResInterface.eTableResFlags.eResFlagAllowDynamicsCancel)
        ' Clamps the timeout to the range 5 to 20, so 60 becomes 20 and 0 becomes 5.
        If m_iTimeout > 20 Then
            m_iTimeout = 20
        End If
        If m_iTimeout < 5 Then
            m_iTimeout = 5
        End If
        ' The result of OpenInterfaceProc is returned unchanged.
        Return OpenInterfaceProc()
    End Function
    ''' <summary>
    ''' Only PARS_TS reopens at end of day. It calls OpenInterfaceProc again with the stored
    ''' settings and discards that call's result.
    ''' </summary>
    Public Sub EndOfDay(dtBusDate As Date)
        If m_eInterface = cInterfaces.cTableResInterface.enumReservationInterface.PARS_TS Then
            OpenInterfaceProc()
        End If
    End Sub

End Class
