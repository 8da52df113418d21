' Fetches booked PlayLink bookings from the web service and shows them both in a list and on a
' calendar grouped by business date. The caller must call InitBookings to fill the form, because
' Load only moves the calendar to today. A booking can be chosen by double-clicking a list row, by
' double-clicking a calendar appointment, or by pressing OK with an appointment selected. Each of
' these sets SelDate and SelectedHeader and closes with OK. Add New closes with Yes only when the
' calendar date is not before the business date. The caller reads the two properties after the
' form closes.
Imports SoapApis.PlayLinkReference
Imports EposDatabase

Public Class frmPlayLinkBooking
    Private m_dtSelDate As Date
    Private m_dtBusDate As Date
    Private m_objSelHeader As cPlayLinkBookingHeadRec
    ''' <summary>
    ''' Maps a booking's business date to a cBookingsRecs holding all bookings for that date;
    ''' InitBookings fills it and OnDayChange reads it.
    ''' </summary>
    Private m_arrBookings As New Hashtable

    ''' <summary>
    ''' A wrapper so each date key holds a growing list of bookings.
    ''' </summary>
    Private Class cBookingsRecs
        Public m_arrBookings As New ArrayList
    End Class

#Region "Public Propertys"
    Public ReadOnly Property SelDate() As Date
        Get
            Return m_dtSelDate
        End Get
    End Property

    Public ReadOnly Property SelectedHeader() As cPlayLinkBookingHeadRec
        Get
            Return m_objSelHeader
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Calls the base CloseForm with the result and then also closes the form.
    ''' </summary>
    Private Sub DoCloseForm(ByVal objRes As Windows.Forms.DialogResult)
        CloseForm(objRes)
        Me.Close()
    End Sub

    Public Sub New(ByVal bShowAddNew As Boolean, ByVal dtBusinessDate As Date)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        Me.WantAddNewButton = bShowAddNew
        ' The time part is dropped so date checks compare whole days, for example 14:30 on a day
        ' becomes midnight of that day.
        m_dtBusDate = New Date(dtBusinessDate.Year, dtBusinessDate.Month, dtBusinessDate.Day)
        lstBookings.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "Ref")
        lstBookings.AddCol(2, 1, "XX/XX/XXXX", StringAlignment.Near, "Date")
        lstBookings.AddCol(3, 1, "XX:XX", StringAlignment.Near, "Time")
        lstBookings.AddCol(4, 1, "XXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")
        lstBookings.AddCol(5, 1, "XXXXX", StringAlignment.Near, "Units")
        lstBookings.ShowHeaders = True

        lstBookings.ItemPadding = 12

    End Sub

    ''' <summary>
    ''' Joins the non-empty title, first name and last name with single spaces, for example "Mr",
    ''' Nothing and "Smith" give "Mr Smith"; if all are empty the result is an empty string.
    ''' </summary>
    Private Function FormatGuestName(ByVal objRec As cPlayLinkBookingHeadRec) As String
        Dim szName As String = String.Empty

        If (objRec.m_szTitle IsNot Nothing) Then
            If (objRec.m_szTitle.Length > 0) Then
                If (szName.Length > 0) Then
                    szName &= " "
                End If
                szName &= objRec.m_szTitle
            End If
        End If

        If (objRec.m_szFirstName IsNot Nothing) Then
            If (objRec.m_szFirstName.Length > 0) Then
                If (szName.Length > 0) Then
                    szName &= " "
                End If
                szName &= objRec.m_szFirstName
            End If
        End If

        If (objRec.m_szLastName IsNot Nothing) Then
            If (objRec.m_szLastName.Length > 0) Then
                If (szName.Length > 0) Then
                    szName &= " "
                End If
                szName &= objRec.m_szLastName
            End If
        End If

        Return szName
    End Function

    ''' <summary>
    ''' Loads all bookings, fills the list and the date map, and adds counts to the calendar. It
    ''' returns the service reply, or an error reply if no reply came back.
    ''' </summary>
    Public Function InitBookings() As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        Dim objReq As cPosLinkPlayLinkRequests
        objReq = New cPosLinkPlayLinkRequests(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objReply As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult
        ' Only bookings with the booked status are requested.
        objReply = objReq.GetPlayLinkBookings(-1, 0, 0, 0, eBookingStatus.eBooked)
        If (objReply IsNot Nothing) Then
            ' On a connection failure the reply is returned as it is and no rows are added.
            If (objReply.m_eErrorCode <> eNumErrorStatus.eCouldNotGetConnection) Then
                If (objReply.m_arrBookings IsNot Nothing) Then
                    Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
                    Dim objRecs As cBookingsRecs

                    For Each objBooking As cPlayLinkBookingHeadRec In objReply.m_arrBookings
                        objItem = New CustomControl.RoundedListview.RoundedListViewItem
                        objItem.SetItem(1, 1, objBooking.m_lBookingRef)
                        objItem.SetItem(2, 1, objBooking.m_dtArriveTime.Day.ToString.PadLeft(2, "0") & "/" & _
                                        objBooking.m_dtArriveTime.Month.ToString.PadLeft(2, "0") & "/" & objBooking.m_dtArriveTime.Year)
                        objItem.SetItem(3, 1, objBooking.m_dtArriveTime.Hour.ToString.PadLeft(2, "0") & ":" & _
                                        objBooking.m_dtArriveTime.Minute.ToString.PadLeft(2, "0"))
                        objItem.SetItem(4, 1, FormatGuestName(objBooking))
                        objItem.SetItem(5, 1, objBooking.m_iTotalUnits)
                        objItem.ItemData = objBooking
                        Me.lstBookings.AddItem(objItem)

                        ' The key is the booking's business date as a Date, so a later lookup
                        ' matches only when the whole value, including any time part, is equal.
                        If (m_arrBookings.ContainsKey(objBooking.m_dtBusDate) = False) Then
                            objRecs = New cBookingsRecs
                            m_arrBookings.Add(objBooking.m_dtBusDate, objRecs)
                        Else
                            objRecs = m_arrBookings(objBooking.m_dtBusDate)
                        End If

                        objRecs.m_arrBookings.Add(objBooking)

                        ' The calendar count is added on the arrival time, while the grouping
                        ' above uses the business date, so the two need not fall on the same day.
                        CalendarControl1.addCount(objBooking.m_dtArriveTime, 1)
                    Next
                End If
            End If
        Else
            ' A missing reply is replaced by an error result that carries the request's last
            ' exception, so callers always get an object back.
            objReply = New cGetPlayLinkBookingsResult
            objReply.m_eErrorCode = eNumErrorStatus.eCouldNotGetConnection
            objReply.m_szError = objReq.LastException
        End If
        ' Appointments are cleared after loading; they are added only when a day change runs
        ' OnDayChange.
        CalendarControl1.ClearAppointments()

        objReq.Dispose()
        objReq = Nothing

        Return objReply
    End Function

    Private Sub frmPlayLinkBooking_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Date.Now includes the current time of day, not only the date.
        CalendarControl1.SelectedDate = Date.Now
    End Sub

    Private Sub frmPlayLinkBooking_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        m_dtSelDate = CalendarControl1.SelectedDate
        ' The chosen date is compared with the midnight business date, so any time on the business
        ' day itself passes and earlier days show an error.
        If (m_dtSelDate >= m_dtBusDate) Then
            DoCloseForm(Windows.Forms.DialogResult.Yes)
        Else
            Dim objMsg As New frmMsgBox("Error", "Date Not Allowed Before: " & cUtilities.FormatDateString(m_dtBusDate, False, "/"))
            objMsg.initOK()
            objMsg.ShowDialog()
            objMsg.Dispose()
        End If
    End Sub

    Private Sub frmPlayLinkBooking_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        DoCloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmPlayLinkBooking_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ' OK needs a selected calendar appointment; a selected list row alone is not enough.
        If (CalendarControl1.SelectedApointment IsNot Nothing) Then
            m_dtSelDate = CalendarControl1.SelectedDate
            m_objSelHeader = CalendarControl1.SelectedApointment.ItemData
            DoCloseForm(Windows.Forms.DialogResult.OK)
        Else
            Dim objMsg As New frmMsgBox("Error", "No Booking Selected")
            objMsg.initOK()
            objMsg.ShowDialog()
            objMsg.Dispose()
        End If
    End Sub

    Private Sub CalendarControl1_OnChangeDay(ByVal sender As Object, ByVal e As CustomControl.CalendarControl.CalanderControlEventArgs) Handles CalendarControl1.OnChangeDay
        OnDayChange(e.DateSelected)
    End Sub

    Private Sub OnDayChange(ByVal dtDate As Date)
        ' Clearing first means only the chosen day's bookings are shown.
        CalendarControl1.ClearAppointments()
        If (m_arrBookings.ContainsKey(dtDate)) Then
            Dim objRecs As cBookingsRecs = m_arrBookings(dtDate)
            If (objRecs IsNot Nothing) Then
                For Each objBooking As cPlayLinkBookingHeadRec In objRecs.m_arrBookings
                    ' Each appointment reads as "HH:MM - name" and carries its booking in ItemData
                    ' for the OK and double-click handlers.
                    CalendarControl1.AddApointMent(objBooking.m_dtArriveTime.Hour.ToString.PadLeft(2, "0") & ":" & objBooking.m_dtArriveTime.Minute().ToString.PadLeft(2, "0") & " - " & FormatGuestName(objBooking), objBooking)
                Next
            End If
        End If
    End Sub

    Private Sub CalendarControl1_OnDoubleClickApointMent(ByVal sender As Object, ByVal e As CustomControl.CalendarControl.CalanderApointMentEventArgs) Handles CalendarControl1.OnDoubleClickApointMent
        m_dtSelDate = CalendarControl1.SelectedDate
        m_objSelHeader = e.ApointMent.ItemData
        DoCloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub lstBookings_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstBookings.OnItemDoubleClicked
        Dim objBooking As cPlayLinkBookingHeadRec = e.Item.ItemData
        ' This path takes the booking's own business date as SelDate, while the calendar paths use
        ' the calendar's selected date.
        m_dtSelDate = objBooking.m_dtBusDate
        m_objSelHeader = objBooking

        DoCloseForm(Windows.Forms.DialogResult.OK)
    End Sub
End Class
