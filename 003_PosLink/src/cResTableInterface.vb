' Connects the till to an external table-reservation service, with the service chosen by
' m_eInterface. It holds the socket, timer, OAuth and web-request state for the service and
' exposes the connection state through InterfaceStatus. SendData pushes data over m_objSocket and
' sets m_eInterFaceState from the result. OrderStatusText and initCourseCombo turn course and
' table statuses into display text, and MakeNextBookingTime rounds the clock to a quarter-hour
' booking slot. JoinTables hands off to JoinTableWithRef, and JoinTableWithRef and SplitTables
' post a booking's area assignment to Design My Night, naming the added tables or clearing them.
Imports EposDatabase

Partial Public Class cResTableInterface
  ''' <summary>
  ''' Raw TCP link used by SendData, which also reconnects it or disconnects it when a send fails.
  ''' </summary>
  Dim m_objSocket As cTCP
  Dim m_objKeepAliveSocket As cTCP
  ''' <summary>
  ''' Set to eOpen after a successful send and to eClosed when a reconnect fails, and read back
  ''' through InterfaceStatus.
  ''' </summary>
  Dim m_eInterFaceState As eNumInterFaceState
  Dim m_bIgnoreOpenStatus As Boolean
  Dim m_bInit As Boolean

  ''' <summary>
  ''' Chooses the branch taken in OrderStatusText, Packagename, JoinTableWithRef and SplitTables.
  ''' </summary>
  Dim m_eInterface As EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface
  Dim m_szCompanyCode As String
  ''' <summary>
  ''' Applied as TimeOutSeconds on each Design My Night web request built below.
  ''' </summary>
  Dim m_iTimeout As Integer
  Dim m_bDontAllowTransfer As Boolean 'If true then tables would need preallocating to the different covers/seats
  Dim m_bAllowCancel As Boolean
  Dim m_dtServiceStartTime As DateTime
  ''' <summary>
  ''' Joined with m_szResSecondSecret as "appid:secret" to form the Authorization header value for
  ''' Design My Night calls.
  ''' </summary>
  Dim m_szAppID As String
  Dim m_szResSecondSecret As String
  Dim m_iPort As Integer
  Dim m_lDepositMedia As Long

  Dim m_iTableDuration As Integer
  Dim m_objTimer As System.Threading.Timer
  Dim m_objOAuth As cOAuth

  Dim m_objMyCheckTableRequest As cMyCheckRequests
  Dim m_objWebRequests As EposWebComms.cWebRequest

  Dim m_objLastBookingCache As cRCloudRequests.cGetBookingResult


  Public ReadOnly Property InterfaceStatus() As eNumInterFaceState
    Get
      Return m_eInterFaceState
    End Get
  End Property


  Public ReadOnly Property InterfaceType As EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface
    Get
      Return m_eInterface
    End Get
  End Property

  Public ReadOnly Property DontAllowTransfer As Boolean
    Get
      Return m_bDontAllowTransfer
    End Get
  End Property

  ''' <summary>
  ''' Fills a one-column combo (width 300) with statuses, and each item's ItemData holds the
  ''' eNumResStatus value. The combo always starts with "No Status" and always ends with Cleaning
  ''' and Cleaned. Between them go the configured course-status reason codes, or the four default
  ''' courses if none are configured.
  ''' </summary>
  Public Shared Sub initCourseCombo(ByVal objCombo As CustomControl.ComboBoxEx2)
    objCombo.AddCol(1, 300)

    Dim objItem As New CustomControl.ComboBoxExItem
    objItem.SetItem(1, "No Status")
    objItem.ItemData = cTransaction.eNumResStatus.eNoStatus
    objCombo.Items.Add(objItem)

    Dim objReasonCodes As New cReasonCodes
    Dim arr As SortedList
    ' The sorted list comes from the reason-code cache for course statuses, and it decides which
    ' of the two branches fills the middle of the combo.
    arr = objReasonCodes.GetCacheArray(cReasonCodes.eReasonCodes.eCourseStatus)
    ' If even one course-status code is configured, the Drinks, Starters, Main and Dessert
    ' defaults are all left out.
    If arr.Count > 0 Then 'use defined course status
      Dim objRec As cReasonCodesRec
      Dim objEntry As DictionaryEntry
      For Each objEntry In arr
        objRec = CType(objEntry.Value, cReasonCodesRec)

        Dim eStatus As cTransaction.eNumResStatus
        eStatus = cTransaction.GetCourseStatusNo(objRec.m_lCodeNo)

        ' A code is skipped if its number does not map to a status (GetCourseStatusNo returns 0)
        ' or if its description is blank, so such codes never reach the combo.
        If eStatus <> 0 AndAlso objRec.Description.Length > 0 Then
          objItem = New CustomControl.ComboBoxExItem
          objItem.SetItem(1, objRec.Description)
          objItem.ItemData = eStatus
          objCombo.Items.Add(objItem)
        End If
      Next
    Else
      ' Fallback list used only when no course-status reason codes exist.
      objItem = New CustomControl.ComboBoxExItem
      objItem.SetItem(1, "Drinks")
      objItem.ItemData = cTransaction.eNumResStatus.eDrinks
      objCombo.Items.Add(objItem)

      objItem = New CustomControl.ComboBoxExItem
      objItem.SetItem(1, "Starters")
      objItem.ItemData = cTransaction.eNumResStatus.eStarter
      objCombo.Items.Add(objItem)

      objItem = New CustomControl.ComboBoxExItem
      objItem.SetItem(1, "Main")
      objItem.ItemData = cTransaction.eNumResStatus.eMain
      objCombo.Items.Add(objItem)

      objItem = New CustomControl.ComboBoxExItem
      objItem.SetItem(1, "Dessert")
      objItem.ItemData = cTransaction.eNumResStatus.eDessert
      objCombo.Items.Add(objItem)
    End If

    objItem = New CustomControl.ComboBoxExItem
    objItem.SetItem(1, "Cleaning")
    objItem.ItemData = cTransaction.eNumResStatus.eCleaning
    objCombo.Items.Add(objItem)

    objItem = New CustomControl.ComboBoxExItem
    objItem.SetItem(1, "Cleaned")
    objItem.ItemData = cTransaction.eNumResStatus.eCleaned
    objCombo.Items.Add(objItem)
  End Sub

  ''' <summary>
  ''' Gives the display text for a table's order status. Each course status from Drinks to Course 15
  ''' looks up the course-status reason code with the same position number (Drinks 1, Starters 2 ...
  ''' Course 15 is 15). A non-blank configured description wins over the built-in label. For
  ''' example, eMain with code 3 described as "Entree" returns "Entree", and with no code 3, or a
  ''' blank one, it returns "Mains".
  ''' </summary>
  Private Function OrderStatusText(ByVal eStatus As cTransaction.eNumResStatus) As String
    Select Case eStatus
      Case cTransaction.eNumResStatus.eBillPrinted
        Return "Bill Printed"
      Case cTransaction.eNumResStatus.eCleaned
        Return "Cleaned"
      Case cTransaction.eNumResStatus.eCleaning
        Return "Cleaning"
      Case cTransaction.eNumResStatus.eClosed
        Return "Closed"
      Case cTransaction.eNumResStatus.eDrinks
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        ' Code number 1 is the first course. The numbers line up with the order used by
        ' GetCourseStatusNo in initCourseCombo.
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 1)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Drinks"
        End If
      Case cTransaction.eNumResStatus.eStarter
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 2)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Starters"
        End If
      Case cTransaction.eNumResStatus.eMain
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 3)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Mains"
        End If
      Case cTransaction.eNumResStatus.eDessert
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 4)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Desserts"
        End If
      Case cTransaction.eNumResStatus.eCourse5
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 5)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 5"
        End If
      Case cTransaction.eNumResStatus.eCourse6
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 6)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 6"
        End If
      Case cTransaction.eNumResStatus.eCourse7
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 7)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 7"
        End If
      Case cTransaction.eNumResStatus.eCourse8
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 8)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 8"
        End If
      Case cTransaction.eNumResStatus.eCourse9
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 9)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 9"
        End If
      Case cTransaction.eNumResStatus.eCourse10
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 10)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 10"
        End If
      Case cTransaction.eNumResStatus.eCourse11
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 11)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 11"
        End If
      Case cTransaction.eNumResStatus.eCourse12
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 12)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 12"
        End If
      Case cTransaction.eNumResStatus.eCourse13
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 13)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 13"
        End If
      Case cTransaction.eNumResStatus.eCourse14
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 14)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 14"
        End If
      Case cTransaction.eNumResStatus.eCourse15
        Dim objReasonCodes As New cReasonCodes
        Dim objCode As cReasonCodesRec
        objCode = objReasonCodes.FindCache(cReasonCodes.eReasonCodes.eCourseStatus, 15)
        If objCode IsNot Nothing AndAlso objCode.Description.Length > 0 Then
          Return objCode.Description
        Else
          Return "Course 15"
        End If
      ' No status and any status not listed below both give an empty string, so callers can't tell
      ' them apart by the text.
      Case cTransaction.eNumResStatus.eNoStatus
        Return ""
      Case cTransaction.eNumResStatus.eOpen
        ' For Design My Night an open table is labelled "Seated", and for every other interface it
        ' is "Open".
        If m_eInterface = EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight Then
          Return "Seated"
        Else
          Return "Open"
        End If
      Case cTransaction.eNumResStatus.ePaid
        Return "Paid"
      Case Else
        Return String.Empty
    End Select
  End Function

  ''' <summary>
  ''' Sends a string over the TCP link and returns whether the last attempt succeeded. The first
  ''' packet gets two attempts and later packets get one. After a failed send the socket is
  ''' reconnected, and if that fails it is disconnected and the state becomes eClosed. On the first
  ''' packet the second attempt still runs even after a failed reconnect. Example: first packet,
  ''' send fails, reconnect succeeds, resend succeeds, so the result is True and the state is eOpen.
  ''' For a later packet, a failed send tries a reconnect but never resends, so the result is False.
  ''' </summary>
  Private Function SendData(ByVal szData As String, ByVal bFirstPacket As Boolean) As Boolean
    Dim bRet As Boolean
    Dim iRetries As Integer = 2
    If Not bFirstPacket Then
      iRetries = 1
    End If

    For i As Integer = 1 To iRetries
      ' No log type is passed, so the packet contents are not written to the log here.
      bRet = m_objSocket.SendTCPData(szData, False, EposDatabase.cLog.eLogType.eNone)
      If bRet Then
        m_eInterFaceState = eNumInterFaceState.eOpen
        Exit For
      End If
      If Not m_objSocket.Reconnect() Then
        m_objSocket.Disconnect()
        m_eInterFaceState = eNumInterFaceState.eClosed
      End If
    Next
    Return bRet
  End Function

  ''' <summary>
  ''' Human-readable name of the configured reservation service, with "Unknown" for any value not
  ''' listed.
  ''' </summary>
  Public ReadOnly Property Packagename As String
    Get
      Select Case m_eInterface
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eNone
          Return "None"
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eZentavio
          Return "Zentavio"
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eRestaurantDiary
          Return "Restaurant Diary"
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight
          Return "Design My Night"
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eMyCheck
          Return "MyCheck"
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eRCloud
          Return "RCloud"
        Case Else
          Return "Unknown"
      End Select
    End Get
  End Property

  ''' <summary>
  ''' Rounds the current time to the nearest quarter hour (:00, :15, :30, :45) with seconds dropped.
  ''' It first walks forward a minute at a time to the next quarter. If that is 7.5 minutes or more
  ''' away, it walks back from the current minute instead. Example: at 19:37 the forward search
  ''' reaches 19:45, which is 8 minutes away, so it returns 19:30. At 19:38 the gap is 7 minutes, so
  ''' it returns 19:45. A time already on a quarter returns itself.
  ''' </summary>
  Public Function MakeNextBookingTime() As DateTime
    Dim dtClock As DateTime = DateTime.Now
    ' Seconds and milliseconds are cut off so the gap below is always a whole number of minutes.
    ' That means the 7.5 limit in effect splits at 8 minutes.
    Dim dtNow As New DateTime(dtClock.Year, dtClock.Month, dtClock.Day, dtClock.Hour, dtClock.Minute, 0)
    Dim dtTime As New DateTime(dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, 0)
    Dim tsDiff As TimeSpan

    Do
      Select Case dtTime.Minute
        Case 0, 15, 30, 45
          Exit Do
      End Select
      ' AddMinutes carries past the hour and midnight, so 23:53 moves forward to 00:00 on the next
      ' day.
      dtTime = dtTime.AddMinutes(1)
    Loop

    tsDiff = dtTime - dtNow
    ' A gap of 7 or fewer minutes keeps the later slot, and 8 to 14 minutes falls back to the
    ' earlier one.
    If tsDiff.TotalMinutes >= 7.5 Then
      dtTime = New DateTime(dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, 0)
      Do
        Select Case dtTime.Minute
          Case 0, 15, 30, 45
            Exit Do
        End Select
        dtTime = dtTime.AddMinutes(-1)
      Loop
    End If

    Return dtTime
  End Function

  ''' <summary>
  ''' Nothing happens unless the table list has entries and the main table has status info. The
  ''' reservation reference is the last non-empty ResCheckID on the main table. If none is found,
  ''' JoinTableWithRef receives an empty string and does nothing.
  ''' </summary>
  Public Sub JoinTables(ByVal objMainTable As CustomControl.TablePlanDetRec, ByVal arrTables As ArrayList)
    System.Threading.Thread.Sleep(0)
    Dim szResRef As String

    If arrTables IsNot Nothing AndAlso arrTables.Count > 0 AndAlso objMainTable IsNot Nothing AndAlso objMainTable.StatusInfo.Count > 0 Then
      szResRef = String.Empty
      For Each objInfo As CustomControl.cTablePlanStatusInfo In objMainTable.StatusInfo
        If objInfo.ResCheckID.Length > 0 Then
          szResRef = objInfo.ResCheckID
        End If
      Next
      JoinTableWithRef(szResRef, arrTables)
    End If
  End Sub

  ''' <summary>
  ''' Adds the given tables to a Design My Night booking as extra assigned areas, and any other
  ''' interface is ignored. Failures are only logged, and nothing is returned to the caller.
  ''' </summary>
  Public Sub JoinTableWithRef(ByVal szResReference As String, ByVal arrTables As ArrayList)
    Dim bFound As Boolean

    ' An empty reference skips the whole call.
    If szResReference.Length > 0 Then
      Select Case m_eInterface
        Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight
          ' If the booking can't be fetched, or it has no assigned-area list, no request is sent.
          Dim objBooking As cDesignMyNightBookingRec = GetDesignMyNightBooking(szResReference)
          If objBooking IsNot Nothing Then
            Dim objWebRequest As New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
            Dim objResult As EposWebComms.cWebRequest.cWebRequestResult
            Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
            objHeader.AddHeader("Authorization", m_szAppID & ":" & m_szResSecondSecret)
            Dim szUrl As String = MakeDMNUrl()
            Dim szData As String = String.Empty

            If objBooking.m_arrAssignedAreas IsNot Nothing Then
              Dim objArea As cAssignedAreaRec
              Dim arrAssigned As New ArrayList
              Dim objTable As CustomControl.TablePlanDetRec
              Dim szAreas As String

              For i As Integer = 0 To arrTables.Count - 1
                objTable = CType(arrTables(i), CustomControl.TablePlanDetRec)
                ' Each table is matched by its table number as text or by its ResTableRef. A table
                ' with no matching venue table is left out of the request.
                Dim objTableRec As cDesignMyNightVenueRec.cTableRec = m_objDesignMyNightEventSettings.GetTableRecNameOrRef(CStr(objTable.m_lTableNo), objTable.ResTableRef)
                If objTableRec IsNot Nothing Then
                  bFound = False
                  ' Linear search that removes duplicate area IDs. If tables 4 and 5 map to the
                  ' same venue area, that area is listed once.
                  For Each objArea In arrAssigned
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
                    arrAssigned.Add(objArea)
                  End If
                End If
              Next

              ' The body keeps the booking's current primary area (its id and name) under
              ' assigned_area and lists the collected area IDs in additional_assigned_areas.
              szData &= "{"
              szData &= """assigned_area"":{"
              szData &= cUtilities.AddJSONField("id", objBooking.m_szAssignedAreaID, True, True)
              szData &= cUtilities.AddJSONField("name", objBooking.m_szAssignedAreaName, True, False)
              szData &= "},"

              szAreas = String.Empty
              szData &= """additional_assigned_areas"": ["
              For Each objArea In arrAssigned
                ' A comma goes only between entries, so an empty list still makes a valid empty
                ' array.
                If szAreas.Length > 0 Then
                  szAreas &= ","
                End If
                szAreas &= cUtilities.AddJSONField("", objArea.m_szID, True, False)
              Next
              szData &= szAreas
              szData &= "]"
              szData &= "}"

              objWebRequest.TimeOutSeconds = m_iTimeout
              ' The full URL and JSON body are logged before the POST.
              cLog.Log(m_szAppPath, m_eLogType, "POST: " & szUrl & "v4/bookings/" & szResReference & " Data: " & szData)
              objResult = objWebRequest.DoPostRequest(szUrl & "v4/bookings/" & szResReference, objHeader, szData, "application/json", "application/json")
              ' Any result other than eError is treated as success, and the response is decoded
              ' without its content being checked.
              If objResult.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                Dim objDecoder As New cJSONDecoderEx(objResult.m_szData)
                objDecoder.Decode()
              Else
                cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objResult.m_szError)
              End If
            End If
          End If
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Removes the extra tables from a Design My Night booking. It keeps the booking's primary area
  ''' and sends an empty additional-area list. The reference used is the last non-empty ResCheckID
  ''' found across all the given tables, so if they carry different references only that last one is
  ''' updated.
  ''' </summary>
  Public Sub SplitTables(ByVal arrTables As ArrayList)
    System.Threading.Thread.Sleep(0)
    Dim szResRef As String
    Dim objTable As CustomControl.TablePlanDetRec

    If arrTables IsNot Nothing AndAlso arrTables.Count > 0 Then
      szResRef = String.Empty
      For Each objTable In arrTables
        For Each objInfo As CustomControl.cTablePlanStatusInfo In objTable.StatusInfo
          If objInfo.ResCheckID.Length > 0 Then
            szResRef = objInfo.ResCheckID
          End If
        Next
      Next

      ' With no reference on any table, no request is made.
      If szResRef.Length > 0 Then
        Select Case m_eInterface
          Case EposDatabase.cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight
            Dim objBooking As cDesignMyNightBookingRec = GetDesignMyNightBooking(szResRef)
            If objBooking IsNot Nothing Then
              Dim objWebRequest As New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
              Dim objResult As EposWebComms.cWebRequest.cWebRequestResult
              Dim objHeader As New EposWebComms.cWebRequest.cHeaderInfo
              objHeader.AddHeader("Authorization", m_szAppID & ":" & m_szResSecondSecret)
              Dim szUrl As String = MakeDMNUrl()
              Dim szData As String = String.Empty

              ' The booking must have an assigned-area list before the reset is sent, the same
              ' check JoinTableWithRef makes.
              If objBooking.m_arrAssignedAreas IsNot Nothing Then
                szData &= "{"
                szData &= """assigned_area"":{"
                szData &= cUtilities.AddJSONField("id", objBooking.m_szAssignedAreaID, True, True)
                szData &= cUtilities.AddJSONField("name", objBooking.m_szAssignedAreaName, True, False)
                szData &= "},"
                ' The empty array replaces whatever extra areas the booking had, which undoes an
                ' earlier JoinTableWithRef on the same booking.
                szData &= """additional_assigned_areas"": ["
                szData &= "]"
                szData &= "}"

                objWebRequest.TimeOutSeconds = m_iTimeout
                cLog.Log(m_szAppPath, m_eLogType, "POST: " & szUrl & "v4/bookings/" & szResRef & " Data: " & szData)
                objResult = objWebRequest.DoPostRequest(szUrl & "v4/bookings/" & szResRef, objHeader, szData, "application/json", "application/json")
                ' Error handling matches JoinTableWithRef: only eError is logged, and the caller
                ' gets no result.
                If objResult.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                  Dim objDecoder As New cJSONDecoderEx(objResult.m_szData)
                  objDecoder.Decode()
                Else
                  cLog.Log(m_szAppPath, m_eLogType, "UpdateStatus Err: " & objResult.m_szError)
                End If
              End If
            End If
        End Select
      End If
    End If
  End Sub

End Class
