' Holds one booking decoded from a JSON document through cSimpleJSONRead, together with nested
' records for pre-ordered items, their option groups and option values. One Decode overload reads
' fields under a dotted root path. The other reads the x-th entry of "payload.bookings", adds
' notes, comments, admin notes, deposits and a table number, and then calls DecodePreOrders with
' that entry's indexed path. GetPosTransaction flattens the kept pre-orders into POS transaction
' rows, and BookingAvailableForSeating derives seating eligibility from stage and status. Every
' array is appended to rather than reset, so decoding twice into one instance accumulates entries.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.cUtilities

Partial Public Class cResTableInterface
	
    Private Partial Class cDesignMyNightBookingRec
        Public m_szID As String
        Public m_arrAdminNotes() As String
        Public m_szAssigned_to As String
        Public m_lBooking_id As Long
        Public m_arrComments() As String
        Public m_dtCreated_date As Date
        Public m_szCreatedDate As String
        Public m_szcompleted_date As String
        Public m_szcompleted_by As String
        Public m_szlast_updated As String
        Public m_szdate As String
        Private m_iactual_guests As Integer
        Private m_iestimated_value As Integer
        Private m_szCurrentStage As String
        Public m_dtDateOfBooking As Date
        ''' <summary>
        ''' One cRoomDepositRec per element of the booking's "deposits" array, appended in array
        ''' order by the payload overload of Decode.
        ''' </summary>
        Public m_arrDeposits() As cRoomDepositRec
        Public m_szEmail As String
        Public m_szFirst_name As String
        Public m_szcustomer_id As String
        Public m_szTableName As String
        Public m_lTableNo As Long
        ''' <summary>
        ''' Copy of the reader's array values for "labels"; it is replaced, not merged, on each
        ''' payload decode.
        ''' </summary>
        Public m_arrLabels As ArrayList
        ''' <summary>
        ''' Created only when the notes text has at least one non-empty line, so it stays Nothing
        ''' for blank or absent notes.
        ''' </summary>
        Public m_arrNotes As ArrayList
        Public m_szLast_name As String
        Public m_bManaged_by_venue As Boolean
        Public m_iNum_people As Integer
        Public m_dValue As Double
        Public m_szPhone As String
        Public m_szSource As String
        Public m_szStatus As String
        Public m_bWalkIn As Boolean
        Public m_szTime As String
        Public m_iDuration As Integer
        Private m_szCustomFieldValue As String
        Private m_szNotes As String
        Private m_szInfo As String
        Public m_szUser_id As String
        Public m_szVenue_group As String
        Public m_szVenue_id As String
        Public m_szAssignedAreaID As String
        Public m_szAssignedAreaName As String
        ''' <summary>
        ''' Filled one element per "assigned_areas" entry by either Decode overload; repeated
        ''' decodes append further areas after the existing ones.
        ''' </summary>
        Public m_arrAssignedAreas() As cAssignedAreaRec
        Public m_arrPreOrders() As cPreorderRec

        ''' <summary>The booking's stage at the venue ("arrived", "seated", "left"...); empty when unset.</summary>
        Public ReadOnly Property CurrentStage As String
            Get
                Return If(m_szCurrentStage, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Set only by the payload overload of Decode; returns an empty string when that overload
        ''' was not used or gave Nothing.
        ''' </summary>
        Public ReadOnly Property CustomFieldValue As String
            Get
                Return If(m_szCustomFieldValue, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Set only by the payload overload of Decode; Nothing is turned into an empty string so
        ''' callers can test Length directly.
        ''' </summary>
        Public ReadOnly Property Info As String
            Get
                Return If(m_szInfo, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Reads a booking whose fields sit directly under szRoot, using dotted keys. Absent keys
        ''' read through GetValue leave the field's earlier value untouched, while
        ''' GetString/GetInteger/GetDouble fields are always overwritten with whatever the reader
        ''' returns. This overload reads no preorders, notes, comments, deposits, labels or table
        ''' number.
        ''' </summary>
        Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String)
            Dim objPair As cSimpleJSONRead.cFieldRec
            Dim x As Integer
            Dim iCount As Integer
            Dim objAssignedArea As cAssignedAreaRec = Nothing

            ' The dot is appended only for a non-empty root: "booking" gives keys like
            ' "booking._id", and an empty root leaves keys such as "_id" at the top level.
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            objPair = objReader.GetValue(szRoot & "_id")
            If Not (objPair Is Nothing) Then
                m_szID = objPair.StringValue
            End If

            objPair = objReader.GetValue(szRoot & "created_date")
            If Not (objPair Is Nothing) Then
                ' Both the parsed date and its raw text are kept, so callers can display or
                ' compare the original string.
                m_dtCreated_date = objPair.DateValue
                m_szCreatedDate = objPair.StringValue
            End If

            m_szcompleted_date = objReader.GetString(szRoot & "completed_date")
            m_szcompleted_by = objReader.GetString(szRoot & "completed_by")
            m_szlast_updated = objReader.GetString(szRoot & "last_updated")

            m_iactual_guests = objReader.GetInteger(szRoot & "actual_guests")
            m_iestimated_value = objReader.GetInteger(szRoot & "estimated_value")
            m_szdate = objReader.GetString(szRoot & "date")

            m_szAssignedAreaID = objReader.GetString(szRoot & "assigned_area.id")
            m_szAssignedAreaName = objReader.GetString(szRoot & "assigned_area.name")

            objPair = objReader.GetValue(szRoot & "current_stage")
            ' Stage falls back to an empty string instead of Nothing because
            ' BookingAvailableForSeating calls Length and ToLower on it.
            If Not (objPair Is Nothing) Then m_szCurrentStage = objPair.StringValue Else m_szCurrentStage = String.Empty
            objPair = objReader.GetValue(szRoot & "booking_id")
            If Not (objPair Is Nothing) Then m_lBooking_id = objPair.LongValue

            objPair = objReader.GetValue(szRoot & "source")
            If Not (objPair Is Nothing) Then m_szSource = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "assigned_to")
            If Not (objPair Is Nothing) Then m_szAssigned_to = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "managed_by_venue")
            If Not (objPair Is Nothing) Then m_bManaged_by_venue = objPair.BoolValue

            objPair = objReader.GetValue(szRoot & "status")
            If Not (objPair Is Nothing) Then m_szStatus = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "walk_in")
            If Not (objPair Is Nothing) Then m_bWalkIn = objPair.BoolValue

            objPair = objReader.GetValue(szRoot & "venue_id")
            If Not (objPair Is Nothing) Then m_szVenue_id = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "assigned_areas")
            If Not (objPair Is Nothing) Then
                ' The loop runs only when the reader reports a highest index of 0 or more; for
                ' example, a m_iMaxArray of 2 produces three areas, indices 0 to 2.
                If objPair.m_iMaxArray > -1 Then
                    For x = 0 To objPair.m_iMaxArray

                        objAssignedArea = New cAssignedAreaRec
                        ' The three-argument GetString form addresses field "id" inside element x
                        ' of the "assigned_areas" array under the same root.
                        objAssignedArea.m_szID = objReader.GetString(szRoot & "assigned_areas", x, "id")
                        objAssignedArea.m_szName = objReader.GetString(szRoot & "assigned_areas", x, "name")
                        objAssignedArea.m_szZone = objReader.GetString(szRoot & "assigned_areas", x, "zone")


                        ' The array grows by one slot per area through ReDim Preserve, so the next
                        ' index is the current length, or 0 while the array is still Nothing.
                        If m_arrAssignedAreas Is Nothing Then iCount = 0 Else iCount = m_arrAssignedAreas.Length

                        ReDim Preserve m_arrAssignedAreas(iCount)
                        m_arrAssignedAreas(iCount) = objAssignedArea

                    Next
                End If
            End If

            objPair = objReader.GetValue(szRoot & "venue_group")
            If Not (objPair Is Nothing) Then m_szVenue_group = objPair.StringValue


            ' "date" is read twice: as raw text into m_szdate above and here as a parsed Date, set
            ' only when the key exists.
            objPair = objReader.GetValue(szRoot & "date")
            If Not (objPair Is Nothing) Then m_dtDateOfBooking = objPair.DateValue

            objPair = objReader.GetValue(szRoot & "time")
            If Not (objPair Is Nothing) Then m_szTime = objPair.StringValue


            objPair = objReader.GetValue(szRoot & "num_people")
            If Not (objPair Is Nothing) Then m_iNum_people = objPair.IntValue

            ' Value is assigned unconditionally, so an absent key overwrites any earlier value
            ' with the reader's result.
            m_dValue = objReader.GetDouble(szRoot & "value")

            objPair = objReader.GetValue(szRoot & "user_id")
            If Not (objPair Is Nothing) Then m_szUser_id = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "first_name")
            If Not (objPair Is Nothing) Then m_szFirst_name = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "customer_id")
            If Not (objPair Is Nothing) Then m_szcustomer_id = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "last_name")
            If Not (objPair Is Nothing) Then m_szLast_name = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "phone")
            If Not (objPair Is Nothing) Then m_szPhone = objPair.StringValue

            objPair = objReader.GetValue(szRoot & "email")
            If Not (objPair Is Nothing) Then m_szEmail = objPair.StringValue

            ' A name is supplied only when no first_name key was found and the booking is flagged
            ' as a walk-in; an empty first_name string is left as it is.
            If m_szFirst_name Is Nothing Then
                If m_bWalkIn = True Then
                    m_szFirst_name = "Walkin"
                End If
            End If

        End Sub

        ''' <summary>
        ''' Flattens the transactions of every kept pre-order into one new list, in pre-order order
        ''' and then in the order each GetTransaction returns. The list is empty when no pre-orders
        ''' were decoded, and a Nothing result from a pre-order adds nothing.
        ''' </summary>
        Public Function GetPosTransaction() As ArrayList

            Dim arrList As ArrayList = New ArrayList()
            Dim Row As cPreorderRec
            Dim objPosRows As cPosTransaction()
            Dim Value As cPosTransaction

            If (m_arrPreOrders Is Nothing) = False Then

                For Each Row In m_arrPreOrders

                    objPosRows = Row.GetTransaction()

                    If Not objPosRows Is Nothing Then

                        For Each Value In objPosRows
                            arrList.Add(Value)
                        Next

                    End If

                Next

            End If

            Return arrList

        End Function

        ''' <summary>
        ''' Appends every pre-order found under szRoot &amp; "preorders" except those whose trimmed
        ''' status is "deleted" in any letter case. szRoot must already end in a dot, as the payload
        ''' Decode supplies it, for example "payload.bookings[3].".
        ''' </summary>
        Private Sub DecodePreOrders(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String)

            Dim objPair As cSimpleJSONRead.cFieldRec
            Dim x As Integer
            Dim iCount As Integer
            Dim objPreOrderRec As cPreorderRec

            objPair = objReader.GetValue(szRoot & "preorders")
            If Not (objPair Is Nothing) Then

                If objPair.m_iMaxArray > -1 Then
                    For x = 0 To objPair.m_iMaxArray

                        objPreOrderRec = New cPreorderRec
                        ' The pre-order decodes itself from the array's own field path and index,
                        ' so nested paths come from the reader instead of being rebuilt here.
                        objPreOrderRec.Decode(objReader, objPair.m_szField, x)

                        ' Status trims and maps Nothing to empty, so " Deleted " is lowered to
                        ' "deleted" and skipped, while an empty status is kept.
                        If objPreOrderRec.Status.ToLower <> "deleted" Then

                            If m_arrPreOrders Is Nothing Then iCount = 0 Else iCount = m_arrPreOrders.Length

                            ReDim Preserve m_arrPreOrders(iCount)
                            m_arrPreOrders(iCount) = objPreOrderRec

                        End If

                    Next
                End If

            End If

        End Sub

        ''' <summary>
        ''' Starts false, then the first three checks can make it true and the last three can force
        ''' it back to false, so the later checks win. Stage "arrived" with status "in_progress"
        ''' gives false; an empty stage with status "complete" gives true; stage "seated" gives
        ''' false whatever the status. It needs m_szCurrentStage set, which both Decode overloads
        ''' guarantee by storing an empty string when the stage is absent.
        ''' </summary>
        Public ReadOnly Property BookingAvailableForSeating As Boolean
            Get

                Dim bAvailable As Boolean = False

                If m_szCurrentStage.Length = 0 Then bAvailable = True
                If m_szCurrentStage.ToLower = "arrived" Then bAvailable = True
                If m_szStatus IsNot Nothing AndAlso m_szStatus.ToLower = "complete" Then bAvailable = True

                If m_szCurrentStage.ToLower = "left" Then bAvailable = False
                If m_szCurrentStage.ToLower = "seated" Then bAvailable = False

                If m_szStatus IsNot Nothing AndAlso m_szStatus.ToLower = "in_progress" Then bAvailable = False


                Return bAvailable

            End Get

        End Property

        ''' <summary>
        ''' Reads entry x of the "payload.bookings" array through the indexed GetValue/GetString
        ''' forms. Beyond the fields read by the root-path overload it also fills labels, custom
        ''' field value, duration, info, notes, comments, admin notes, deposits and the table name
        ''' and number, and it finishes by decoding this entry's pre-orders.
        ''' </summary>
        Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal x As Integer)
            Dim objPair As cSimpleJSONRead.cFieldRec
            Dim objDepositRecord As cSimpleJSONRead.cFieldRec
            Dim y As Integer
            Dim iCount As Integer

            objPair = objReader.GetValue("payload.bookings", x, "_id")
            If Not (objPair Is Nothing) Then m_szID = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "created_date")
            If Not (objPair Is Nothing) Then m_dtCreated_date = objPair.DateValue

            objPair = objReader.GetValue("payload.bookings", x, "current_stage")
            If Not (objPair Is Nothing) Then m_szCurrentStage = objPair.StringValue Else m_szCurrentStage = String.Empty

            objPair = objReader.GetValue("payload.bookings", x, "booking_id")
            If Not (objPair Is Nothing) Then m_lBooking_id = objPair.LongValue

            objPair = objReader.GetValue("payload.bookings", x, "labels")
            If Not (objPair Is Nothing) Then m_arrLabels = New ArrayList(objPair.m_arrArrayVals)

            objPair = objReader.GetValue("payload.bookings", x, "source")
            If Not (objPair Is Nothing) Then m_szSource = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "assigned_to")
            If Not (objPair Is Nothing) Then m_szAssigned_to = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "managed_by_venue")
            If Not (objPair Is Nothing) Then m_bManaged_by_venue = objPair.BoolValue

            objPair = objReader.GetValue("payload.bookings", x, "status")
            If Not (objPair Is Nothing) Then m_szStatus = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "walk_in")
            If Not (objPair Is Nothing) Then m_bWalkIn = objPair.BoolValue

            objPair = objReader.GetValue("payload.bookings", x, "venue_id")
            If Not (objPair Is Nothing) Then m_szVenue_id = objPair.StringValue

            ' The area's id and name are always assigned from GetString; the name is read again
            ' below through GetValue to derive the table number only when the key exists.
            m_szAssignedAreaID = objReader.GetString("payload.bookings", x, "assigned_area.id")
            m_szAssignedAreaName = objReader.GetString("payload.bookings", x, "assigned_area.name")

            objPair = objReader.GetValue("payload.bookings", x, "assigned_areas")
            If Not (objPair Is Nothing) Then
                If objPair.m_iMaxArray > -1 Then
                    For y = 0 To objPair.m_iMaxArray

                        Dim newAssignedArea = New cAssignedAreaRec

                        newAssignedArea.m_szID = objReader.GetString("payload.bookings", x, "assigned_areas", y, "id")
                        newAssignedArea.m_szName = objReader.GetString("payload.bookings", x, "assigned_areas", y, "name")
                        newAssignedArea.m_szZone = objReader.GetString("payload.bookings", x, "assigned_areas", y, "zone")

                        If m_arrAssignedAreas Is Nothing Then iCount = 0 Else iCount = m_arrAssignedAreas.Length
                        ReDim Preserve m_arrAssignedAreas(iCount)
                        m_arrAssignedAreas(iCount) = newAssignedArea

                    Next
                End If
            End If

            objPair = objReader.GetValue("payload.bookings", x, "venue_group")
            If Not (objPair Is Nothing) Then m_szVenue_group = objPair.StringValue


            objPair = objReader.GetValue("payload.bookings", x, "date")
            If Not (objPair Is Nothing) Then m_dtDateOfBooking = objPair.DateValue

            m_szCustomFieldValue = objReader.GetString("payload.bookings", x, "custom_field_value")
            m_iDuration = objReader.GetInteger("payload.bookings", x, "duration")
            m_szInfo = objReader.GetString("payload.bookings", x, "info")
            m_szNotes = objReader.GetString("payload.bookings", x, "notes")

            ' Notes are split on line feeds, and only non-empty pieces are kept: "a\n\nb" yields
            ' "a" and "b". Carriage returns are not removed, so CRLF text keeps a trailing CR on
            ' each line.
            If m_szNotes.Length > 0 Then

                Dim arrLines() As String = m_szNotes.Split(vbLf)
                Dim sz As String

                For Each sz In arrLines
                    If Not (sz Is Nothing) Then
                        If sz.Length > 0 Then
                            If m_arrNotes Is Nothing Then m_arrNotes = New ArrayList
                            m_arrNotes.Add(sz)
                        End If
                    End If
                Next

            End If


            objPair = objReader.GetValue("payload.bookings", x, "time")
            If Not (objPair Is Nothing) Then m_szTime = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "num_people")
            If Not (objPair Is Nothing) Then m_iNum_people = objPair.IntValue

            objPair = objReader.GetValue("payload.bookings", x, "user_id")
            If Not (objPair Is Nothing) Then m_szUser_id = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "first_name")
            If Not (objPair Is Nothing) Then m_szFirst_name = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "customer_id")
            If Not (objPair Is Nothing) Then m_szcustomer_id = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "last_name")
            If Not (objPair Is Nothing) Then m_szLast_name = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "phone")
            If Not (objPair Is Nothing) Then m_szPhone = objPair.StringValue

            objPair = objReader.GetValue("payload.bookings", x, "email")
            If Not (objPair Is Nothing) Then m_szEmail = objPair.StringValue

            If m_szFirst_name Is Nothing Then
                If m_bWalkIn = True Then
                    m_szFirst_name = "Walkin"
                End If
            End If

            ' The table number comes from the area name: "Table 12" is lowered to "table 12",
            ' loses "table" to give " 12", loses spaces to give "12", and StringToLong turns that
            ' into 12.
            objPair = objReader.GetValue("payload.bookings", x, "assigned_area.name")
            If Not (objPair Is Nothing) Then
                m_szTableName = objPair.StringValue
                Dim sz As String = m_szTableName.ToLower
                sz = sz.Replace("table", "")
                sz = sz.Replace(" ", "")
                m_lTableNo = EposDatabase.cUtilities.StringToLong(sz)
            End If

            ' Each comment's "comment" text is split into lines, and the non-empty lines from
            ' every comment are appended to one flat array, so the boundaries between comments are
            ' not kept.
            objPair = objReader.GetValue("payload.bookings", x, "comments")
            If Not (objPair Is Nothing) Then
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        For y = 0 To objPair.m_iMaxArray
                            objDepositRecord = objReader.GetValue("payload.bookings", x, "comments", y, "comment")
                            If Not (objDepositRecord Is Nothing) Then
                                If objDepositRecord.StringValue.Length > 0 Then
                                    Dim arrLines() As String = objDepositRecord.StringValue.Split(vbLf)
                                    Dim sz As String

                                    For Each sz In arrLines
                                        If Not (sz Is Nothing) Then
                                            If sz.Length > 0 Then
                                                If m_arrComments Is Nothing Then iCount = 0 Else iCount = m_arrComments.Length
                                                ReDim Preserve m_arrComments(iCount)
                                                m_arrComments(iCount) = sz
                                            End If
                                        End If
                                    Next

                                End If
                            End If

                        Next
                    End If
                End If
            End If

            ' Admin notes follow the same line-splitting rule as comments but read the "note"
            ' field of each "admin_notes" element into m_arrAdminNotes.
            objPair = objReader.GetValue("payload.bookings", x, "admin_notes")
            If Not (objPair Is Nothing) Then
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        For y = 0 To objPair.m_iMaxArray
                            objDepositRecord = objReader.GetValue("payload.bookings", x, "admin_notes", y, "note")
                            If Not (objDepositRecord Is Nothing) Then
                                If objDepositRecord.StringValue.Length > 0 Then

                                    Dim arrLines() As String = objDepositRecord.StringValue.Split(vbLf)
                                    Dim sz As String

                                    For Each sz In arrLines
                                        If Not (sz Is Nothing) Then
                                            If sz.Length > 0 Then
                                                If m_arrAdminNotes Is Nothing Then iCount = 0 Else iCount = m_arrAdminNotes.Length
                                                ReDim Preserve m_arrAdminNotes(iCount)
                                                m_arrAdminNotes(iCount) = sz
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            objPair = objReader.GetValue("payload.bookings", x, "deposits")
            If Not (objPair Is Nothing) Then
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        ' The deposit slot is created before its fields are read, so every array
                        ' element yields a record even when all of its fields are missing, and
                        ' those fields keep their defaults.
                        For y = 0 To objPair.m_iMaxArray
                            If m_arrDeposits Is Nothing Then iCount = 0 Else iCount = m_arrDeposits.Length
                            ReDim Preserve m_arrDeposits(iCount)
                            m_arrDeposits(iCount) = New cRoomDepositRec

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "id")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_szID = objDepositRecord.StringValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "amount")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_dAmount = objDepositRecord.DoubleValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "date")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_dtDate = objDepositRecord.DateValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "notes")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_szNotes = objDepositRecord.StringValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "type")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_szType = objDepositRecord.StringValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "status")
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_szStatus = objDepositRecord.StringValue

                            objDepositRecord = objReader.GetValue("payload.bookings", x, "deposits", y, "payment_ref")
                            ' The JSON "payment_ref" field is stored in m_szRef.
                            If Not (objDepositRecord Is Nothing) Then m_arrDeposits(iCount).m_szRef = objDepositRecord.StringValue

                        Next
                    End If
                End If
            End If

            ' The root is built as an indexed path ending in a dot, so DecodePreOrders reads
            ' "payload.bookings[x].preorders" for this same entry.
            Me.DecodePreOrders(objReader, "payload.bookings[" & x & "].")
        End Sub

        ''' <summary>
        ''' One selectable value inside a pre-order item's option group.
        ''' </summary>
        Public Class cPreOrderItemOptionsValuesRec

            Public m_szlabel As String
            Public m_dcalories As Double
            Public m_lplu As Long
            Public m_bselected As Boolean
            Public m_dprice_change As Decimal
            Public m_iModifier_Group As Integer

            ''' <summary>
            ''' Reads element x of the array at szRoot. GetDouble results are converted implicitly
            ''' to Decimal for price_change, which Option Strict Off allows.
            ''' </summary>
            Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String, ByVal x As Integer)

                m_szlabel = objReader.GetString(szRoot, x, "label")
                m_dcalories = objReader.GetDouble(szRoot, x, "calories")
                m_dprice_change = objReader.GetDouble(szRoot, x, "price_change")
                m_lplu = objReader.GetLong(szRoot, x, "plu")
                m_bselected = objReader.GetBool(szRoot, x, "selected")
                m_iModifier_Group = objReader.GetInteger(szRoot, x, "Modifier_Group")


            End Sub

        End Class

        ''' <summary>
        ''' One option group on a pre-order item, holding its label, description, min and max, and
        ''' the values decoded from its "values" array.
        ''' </summary>
        Public Class cPreOrderItemOptionsRec

            Public m_szlabel As String
            Public m_szdescription As String
            Public m_imin As Integer
            Public m_iMax As Integer
            Public m_arrValues() As cPreOrderItemOptionsValuesRec

            Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String, ByVal x As Integer)
                Dim objPair As cSimpleJSONRead.cFieldRec
                Dim y As Integer
                Dim iCount As Integer

                m_szlabel = objReader.GetString(szRoot, x, "label")
                m_szdescription = objReader.GetString(szRoot, x, "description")
                m_imin = objReader.GetInteger(szRoot, x, "min")
                m_iMax = objReader.GetInteger(szRoot, x, "max")

                ' The values path is built as "root[x].values", and each value then decodes from
                ' the field path that the reader reports for that array.
                objPair = objReader.GetValue(szRoot & "[" & x & "].values")
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        For y = 0 To objPair.m_iMaxArray

                            Dim newcPreOrderItemOptionsValuesRec As cPreOrderItemOptionsValuesRec = New cPreOrderItemOptionsValuesRec
                            newcPreOrderItemOptionsValuesRec.Decode(objReader, objPair.m_szField, y)

                            If m_arrValues Is Nothing Then iCount = 0 Else iCount = m_arrValues.Length
                            ReDim Preserve m_arrValues(iCount)
                            m_arrValues(iCount) = newcPreOrderItemOptionsValuesRec

                        Next

                    End If
                End If


            End Sub

        End Class

        ''' <summary>
        ''' A pre-ordered item with prices, PLU, quantity, option groups and child items. Child
        ''' items are decoded recursively with this same class, so nesting can go as deep as the
        ''' JSON does.
        ''' </summary>
        Public Class cPreOrderItemRec

            Public m_szId As String
            Public m_dbase_price As Decimal
            Public m_doptions_price As Decimal
            Public m_dprice As Decimal
            Public m_ddiscount_value As Decimal
            Public m_dtotal As Decimal
            Public m_szdescription As String
            Public m_szname As String
            Public m_lplu As Long
            Public m_szsub_type As String
            Public m_dsurcharge As Decimal
            Public m_sztype As String
            Public m_iQty As Integer
            Public m_szoptions_string As String

            Public m_arrOptions() As cPreOrderItemOptionsRec
            Public m_arrItems() As cPreOrderItemRec

            Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String, ByVal x As Integer)
                Dim objPair As cSimpleJSONRead.cFieldRec
                Dim y As Integer
                Dim iCount As Integer

                m_szId = objReader.GetString(szRoot, x, "id")
                ' The price fields come from GetDouble and are converted implicitly to Decimal
                ' under Option Strict Off.
                m_dbase_price = objReader.GetDouble(szRoot, x, "base_price")
                m_doptions_price = objReader.GetDouble(szRoot, x, "options_price")
                m_dprice = objReader.GetDouble(szRoot, x, "price")
                m_ddiscount_value = objReader.GetDouble(szRoot, x, "discount_value")
                m_dtotal = objReader.GetDouble(szRoot, x, "total")
                m_szdescription = objReader.GetString(szRoot, x, "description")
                m_szname = objReader.GetString(szRoot, x, "name")
                m_lplu = objReader.GetLong(szRoot, x, "plu")
                m_szsub_type = objReader.GetString(szRoot, x, "sub_type")
                m_dsurcharge = objReader.GetDouble(szRoot, x, "surcharge")
                m_sztype = objReader.GetString(szRoot, x, "type")
                m_iQty = objReader.GetInteger(szRoot, x, "quantity")
                m_szoptions_string = objReader.GetString(szRoot, x, "options_string")


                ' Options are read from "root[x].options" and child items from "root[x].items";
                ' both arrays are appended, so a second decode adds to the existing entries.
                objPair = objReader.GetValue(szRoot & "[" & x & "].options")
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        For y = 0 To objPair.m_iMaxArray

                            Dim Item As cPreOrderItemOptionsRec = New cPreOrderItemOptionsRec
                            Item.Decode(objReader, objPair.m_szField, y)

                            If m_arrOptions Is Nothing Then iCount = 0 Else iCount = m_arrOptions.Length
                            ReDim Preserve m_arrOptions(iCount)
                            m_arrOptions(iCount) = Item

                        Next

                    End If
                End If

                objPair = objReader.GetValue(szRoot & "[" & x & "].items")
                If Not (objPair Is Nothing) Then
                    If objPair.m_iMaxArray > -1 Then
                        For y = 0 To objPair.m_iMaxArray

                            Dim Item As cPreOrderItemRec = New cPreOrderItemRec
                            ' The recursive decode uses the child array's own field path as its
                            ' root, so each level addresses its elements as that path plus an
                            ' index.
                            Item.Decode(objReader, objPair.m_szField, y)

                            If m_arrItems Is Nothing Then iCount = 0 Else iCount = m_arrItems.Length
                            ReDim Preserve m_arrItems(iCount)
                            m_arrItems(iCount) = Item

                        Next

                    End If
                End If


            End Sub


        End Class

        Partial Public Class cPreorderRec

            ''' <summary>
            ''' Fields of one pre-order; its decoding and GetTransaction are defined in the other
            ''' part of this partial class.
            ''' </summary>
            Public m_szid As String
            Public m_dtcreated_date As Date
            Public m_szName As String
            Public m_szemail As String
            Public m_dtotal_cost As Decimal
            Public m_damount_paid As Decimal
            Public m_dservice_charge_percentage As Decimal
            Public m_dservice_charge_amount As Decimal
            Private m_szstatus As String
            Public m_szsource As String
            Public m_arrItems() As cPreOrderItemRec
            ''' <summary>
            ''' Returns the status trimmed, or an empty string when none was set; DecodePreOrders
            ''' relies on this to filter out "deleted" entries safely.
            ''' </summary>
            Public ReadOnly Property Status As String
                Get
                    If m_szstatus Is Nothing Then
                        Return String.Empty
                    Else
                        Return Trim(m_szstatus)
                    End If
                End Get
            End Property

        End Class

    End Class


End Class
