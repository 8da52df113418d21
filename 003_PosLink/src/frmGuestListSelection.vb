''' <summary>
''' Shows a popup list of guests in checked-in room bookings fetched from the reservation service,
''' so the user can pick one. The constructor fixes the search filter to checked-in status and fills
''' the room-type combo, and Load adds the Room and Guest Name columns and starts the first query.
''' Each query runs on its own thread in DoWork, which waits for the previous query thread, clears
''' the list and calls GetRoomListFiltered. It then either adds one row per named guest through
''' PopulateData or puts the outcome in the list's empty-list text. Choosing a different type in the
''' combo starts another query; OK, a double-click on an item or Cancel closes the form, and callers
''' then read SelectedItem to get the chosen row's cRoomTotals.
''' </summary>
Public Class frmGuestListSelection
    Inherits frmPopupBase

    ''' <summary>
    ''' Adds a column to the listview
    ''' </summary>
    ''' <param name="iColNo">Column number</param>
    ''' <param name="szWidthChars">Width of column based on number of chars (dynamic font measuring)</param>
    ''' <param name="szHeaderText">Text Of Header</param>
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String)
        ' Always places the header on row 1 and aligns it Near; the overloads below let the caller
        ' choose the alignment, and with AddCol2 also the row.
        Me.RoundedListview1.AddCol(iColNo, 1, szWidthChars, StringAlignment.Near, szHeaderText)
    End Sub
    Public Sub AddCol(ByVal iColNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        Me.RoundedListview1.AddCol(iColNo, 1, szWidthChars, eAlign, szHeaderText)
    End Sub
    ''' <summary>
    ''' Adds A Column To the listview
    ''' </summary>
    ''' <param name="iColNo">The column number</param>
    ''' <param name="iRowNo">The row number</param>
    Public Sub AddCol2(ByVal iColNo As Integer, ByVal iRowNo As Integer, ByVal szWidthChars As String, ByVal szHeaderText As String, ByVal eAlign As StringAlignment)
        Me.RoundedListview1.AddCol(iColNo, iRowNo, szWidthChars, eAlign, szHeaderText)
    End Sub

    Public Sub AutoSetColWidths()
        Me.RoundedListview1.AutoSetColWidths()
    End Sub

    ''' <summary>
    ''' Backing field for DontSelectFirstItem; the flag is only stored and returned here.
    ''' </summary>
    Private m_bDontSelectFirstItem As Boolean

    Public Property DontSelectFirstItem() As Boolean
        Get
            Return m_bDontSelectFirstItem
        End Get
        Set(ByVal value As Boolean)
            m_bDontSelectFirstItem = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a item to the listview
    ''' </summary>
    Public Sub AddItem(ByVal exItem As CustomControl.RoundedListview.RoundedListViewItem)
        Me.RoundedListview1.AddItem(exItem)
    End Sub

    ''' <summary>
    ''' Sets the space between the rows
    ''' </summary>
    Public Sub ItemPadding(ByVal iPad As Integer)
        Me.RoundedListview1.ItemPadding = iPad
    End Sub

    ''' <summary>
    ''' Gets or sets the text that is shown when no items are present
    ''' </summary>
    Public Property NoRecordsText() As String
        Get
            Return Me.RoundedListview1.NoRecordsText
        End Get
        Set(ByVal value As String)
            Me.RoundedListview1.NoRecordsText = value
        End Set
    End Property

    ''' <summary>
    ''' If True then show an OK And/Or Cancel button at the bottom of the listview
    ''' </summary>
    Public Property ShowOkCancelKeys() As Boolean
        Get
            Return Me.RoundedListview1.ShowOkCancelKeys
        End Get
        Set(ByVal value As Boolean)
            Me.RoundedListview1.ShowOkCancelKeys = value
        End Set
    End Property
    ''' <summary>
    ''' If true, show the colummn headers 
    ''' </summary>
    Public Property ShowHeaders() As Boolean
        Get
            Return Me.RoundedListview1.ShowHeaders
        End Get
        Set(ByVal value As Boolean)
            Me.RoundedListview1.ShowHeaders = value
        End Set
    End Property

    Public Sub AddFooter(ByVal objItem As CustomControl.RoundedListview.RoundedListViewItem)
        Me.RoundedListview1.AddFooterItem(objItem)
    End Sub

    Public Property ShowFooters() As Boolean
        Get
            Return Me.RoundedListview1.ShowFooters
        End Get
        Set(ByVal value As Boolean)
            Me.RoundedListview1.ShowFooters = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the selected item data
    ''' </summary>
    Public Function SelectedItemAsInt() As Integer
        ' Stays 0 when nothing is selected.
        Dim iAns As Integer = 0
        If Not SelectedItem() Is Nothing Then
            ' Option Strict is off, so this is a late-bound conversion. A value that cannot become
            ' an Integer (such as the cRoomTotals that PopulateData stores) throws here, and the
            ' empty Catch leaves the answer at 0.
            Try
                iAns = SelectedItem()
            Catch ex As Exception

            End Try
        End If

        Return iAns
    End Function

    Public Function SelectedItem() As Object
        ' In button mode the answer is the item captured by KeyPadControl1_OnButton; otherwise it
        ' is the list's current selection. Either way the caller gets the item's ItemData, not the
        ' item.
        If m_bUsingButtons Then
            If Not m_objButtonSelectedItem Is Nothing Then
                Return m_objButtonSelectedItem.ItemData
            Else
                Return Nothing
            End If
        Else
            Dim objListviewitem As CustomControl.RoundedListview.RoundedListViewItem = RoundedListview1.SelectedItem()
            If Not objListviewitem Is Nothing Then
                Return objListviewitem.ItemData
            Else
                Return Nothing
            End If
        End If
    End Function
    Public Property SelectedListItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return RoundedListview1.SelectedItem
        End Get
        Set(ByVal value As CustomControl.RoundedListview.RoundedListViewItem)
            RoundedListview1.SelectItemFromItem(value)
        End Set
    End Property
    Public Sub SortCol(ByVal iCol As Integer, ByVal eOrder As CustomControl.RoundedListview.RoundedListViewItem.eSortOrder)
        Me.RoundedListview1.Sort(iCol, eOrder)
    End Sub

    ''' <summary>
    ''' Multi-toggle mode lets several rows be ticked and read back through SelectedItems.
    ''' Double-click is turned off, so OnItemDoubleClicked no longer closes the form and the user
    ''' must confirm with OK.
    ''' </summary>
    Public Sub SetToggleCol(ByVal iCol As Integer, ByVal szToggleOn As String, ByVal szToggleOff As String)
        Me.RoundedListview1.SetToggleCol(iCol, szToggleOn, szToggleOff)
        Me.RoundedListview1.MultiToggleMode = True
        Me.RoundedListview1.DisableDoubleClick = True
    End Sub
    Public ReadOnly Property SelectedItems() As ArrayList
        Get
            Return RoundedListview1.GetSelectedToggledItems
        End Get
    End Property

    ''' <summary>
    ''' Chooses which source SelectedItem reads.
    ''' </summary>
    Private m_bUsingButtons As Boolean = False
    Private m_objButtonSelectedItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing


    Private m_objRezService As cRezlynx

    ''' <summary>
    ''' The type of rooms to show
    ''' </summary>
    Private Enum eRoomType
        eBedroom
        eFunction
        eNra
        eMaster
    End Enum

    ''' <summary>
    ''' Last room type queried. The combo handler compares against it to skip repeat queries, and
    ''' DoWork copies it into the filter.
    ''' </summary>
    Private m_eCurrentFilter As eRoomType = eRoomType.eBedroom
    Private m_szSessionID As String = ""
    Private m_objFilters As New cRezlynxSoapRequests.ReservationBookingSearchFilters

    ''' <summary>
    ''' One-element status array, filled in the constructor, so that only checked-in bookings are
    ''' requested.
    ''' </summary>
    Private m_arrStatus(0) As cRezlynxSoapRequests.BookingSearchBookingStatus
    ''' <summary>
    ''' Most recently started query thread. The next StartQuery hands it to its own thread to Join
    ''' before touching the filters or the list.
    ''' </summary>
    Private m_objLastQuery As Threading.Thread = Nothing

    Private Sub PopulateData(ByVal objFilteredRooms As cRezlynxSoapRequests.ReservationBookingSearchResults)

        ' Rows are only added for reservations with PostsAllowed equal to 0, a guest list and a
        ' BookRefRoomPickID. Each non-null guest with a non-empty name gets its own row, so a room
        ' with two named guests gives two rows showing the same room number.
        For Each iBookingRoom In objFilteredRooms.Reservations
            If Not iBookingRoom Is Nothing Then
                If iBookingRoom.Guests IsNot Nothing Then
                    If iBookingRoom.PostsAllowed = 0 Then
                        For Each objGuestProfiles As cRezlynxSoapRequests.ReservationBookingSearchGuestProfile In iBookingRoom.Guests
                            If Not objGuestProfiles Is Nothing Then
                                If Not iBookingRoom.BookRefRoomPickID Is Nothing Then

                                    Dim szName As String
                                    szName = EposDatabase.cUtilities.MakeName(0, objGuestProfiles.Salutation, objGuestProfiles.Forename, objGuestProfiles.Surname)

                                    If szName.Length > 0 Then
                                        Dim objRoomTotals As New cRoomTotals

                                        ' Reads FolioID through .Value, so FolioID is a nullable
                                        ' field.
                                        objRoomTotals.FolioID = objGuestProfiles.FolioID.Value
                                        objRoomTotals.RoomNo = iBookingRoom.RoomId
                                        objRoomTotals.BookingRef = iBookingRoom.BookRefRoomPickID
                                        objRoomTotals.GuestName = szName

                                        Dim objNewItem As New CustomControl.RoundedListview.RoundedListViewItem
                                        ' The cRoomTotals travels as ItemData, and that is what
                                        ' SelectedItem returns after the user confirms.
                                        objNewItem.ItemData = objRoomTotals
                                        objNewItem.SetItem(1, 1, objRoomTotals.RoomNo)
                                        objNewItem.SetItem(2, 1, objRoomTotals.GuestName)
                                        Me.AddItem(objNewItem)

                                    End If
                                End If
                            End If
                        Next
                    End If


                End If
            End If
        Next
    End Sub
    Private Sub DoWork(ByVal objPrevious As Object)
        ' The query started before this one finishes first, so one query at a time uses the
        ' filters and the list, and its rows never land after this one's clear.
        If Not objPrevious Is Nothing Then CType(objPrevious, Threading.Thread).Join()

        ' Reads the filter when this thread runs, after the Join, not when StartQuery was called.
        ' With quick changes from Bedroom to Function to NRA, a queued thread that starts late
        ' sends whatever type is current at that moment.
        m_objFilters.bookingType = m_eCurrentFilter
        RoundedListview1.Items.Clear()
        ' Shown while the blocking service call below runs, since the list is now empty.
        RoundedListview1.NoRecordsText = "Getting Room Details"
        RoundedListview1.SafeInvalidate()
        Dim myData As cRezlynxSoapRequests.ReservationBookingSearchResults = Nothing
        ' myData is filled through the argument; the returned response only reports success or
        ' failure.
        Dim objResponse As cRezlynxSoapRequests.cResponse = m_objRezService.GetRoomListFiltered(m_szSessionID, m_objFilters, myData)


        ' No response means the call itself failed, so the service's LastException text is shown.
        ' A response with a non-zero ExceptionCode shows its description. A successful call with
        ' no reservations shows the "No Rooms Checked In" text.
        If Not objResponse Is Nothing Then
            If objResponse.ExceptionCode = 0 Then

                If Not myData Is Nothing Then
                    If Not myData.Reservations Is Nothing Then
                        If myData.Reservations.Length > 0 Then
                            PopulateData(myData)
                        Else
                            RoundedListview1.NoRecordsText = "No Rooms Checked In For This Type"
                        End If
                    Else
                        RoundedListview1.NoRecordsText = "No Rooms Checked In For This Type"
                    End If
                Else
                    RoundedListview1.NoRecordsText = "No Rooms Checked In For This Type"
                End If
            Else
                RoundedListview1.NoRecordsText = objResponse.ExceptionDescription
            End If
        Else
            RoundedListview1.NoRecordsText = m_objRezService.LastException
        End If

        ' Redraws once more so the added rows or the final message replace "Getting Room Details".
        RoundedListview1.SafeInvalidate()

    End Sub

    Public Sub New(ByVal objRezService As cRezlynx, ByVal szSessionId As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Title = EposDatabase.cUsrTxt.Txt("Select Room Booking")
        ' Both property values are set before the combo and filters are set up.
        Me.ShowHeaders = True
        Me.ItemPadding(20)

        m_arrStatus(0) = cRezlynxSoapRequests.BookingSearchBookingStatus.CHECKED_IN
        m_objFilters.returnAllGuestsInNameSearches = True
        ' 0 is the first eRoomType member (eBedroom), which matches m_eCurrentFilter below.
        m_objFilters.bookingType = 0
        m_objFilters.bookingStatus = m_arrStatus


        Me.comRoomType.Items.Clear()
        ' The ItemData values 0 to 3 follow the eRoomType order (eBedroom, eFunction, eNra,
        ' eMaster), because comRoomType_SelectedIndexChanged casts them straight to eRoomType.
        Me.comRoomType.Items.Add(New CustomControl.ComboBoxExItem("Bedroom", 0))
        Me.comRoomType.Items.Add(New CustomControl.ComboBoxExItem("Function", 1))
        Me.comRoomType.Items.Add(New CustomControl.ComboBoxExItem("NRA", 2))
        Me.comRoomType.Items.Add(New CustomControl.ComboBoxExItem("Master", 3))
        ' If this raises SelectedIndexChanged, the handler finds type 0 equal to m_eCurrentFilter,
        ' which starts as eBedroom. So no query starts before m_objRezService is assigned below.
        Me.comRoomType.SelectedIndex = 0

        m_objRezService = objRezService
        m_szSessionID = szSessionId

        m_eCurrentFilter = eRoomType.eBedroom

        Me.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

        RoundedListview1.AddCol(1, 1, 60, StringAlignment.Near, "")
        RoundedListview1.AddCol(2, 1, 600, StringAlignment.Near, "")

        RoundedListview1.UseFilteredSearch = True

        ' The sound flags are applied only when a terminal record is loaded; otherwise the
        ' controls keep their defaults.
        If Not gblOptions.cThisECR Is Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableKeyClickSounds)
            Me.OnScreenKeyboard1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableKeyClickSounds)
        End If

        ' Sets the same property as the ItemPadding(20) call above, so 10 is the value that
        ' remains.
        RoundedListview1.ItemPadding = 10
        Me.OnScreenKeyboard1.FocusControl = RoundedListview1
    End Sub

    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        ' A double-click that hits no item leaves the form open.
        If Not e.Item Is Nothing Then
            Me.CloseForm(System.Windows.Forms.DialogResult.OK)
        End If
    End Sub

    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        Me.CloseForm(System.Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' Ignored unless button mode is on. A button with no ItemData closes with Cancel, so an OK
        ' result always has an item for SelectedItem.
        If m_bUsingButtons Then
            m_objButtonSelectedItem = e.ItemData
            If Not m_objButtonSelectedItem Is Nothing Then
                Me.CloseForm(System.Windows.Forms.DialogResult.OK)
            Else
                Me.CloseForm(System.Windows.Forms.DialogResult.Cancel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new thread is started for every call, and it waits for the one started before it.
    ''' </summary>
    Private Sub StartQuery()
        Dim t1 As New Threading.Thread(AddressOf DoWork)
        ' The previous thread is passed in before m_objLastQuery is overwritten, so each thread
        ' joins exactly the one started just before it and the queries form a chain.
        t1.Start(m_objLastQuery)
        m_objLastQuery = t1
    End Sub

    Private Sub frmListSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The widths come from measuring these sample strings in the list's font, not from fixed
        ' pixel values.
        AddCol(1, "RoomXXXXXXXXXX", "Room")
        AddCol(2, "Guest NameXXXXXXXXX", "Guest Name")
        ' The first query uses the Bedroom type set in the constructor.
        StartQuery()
    End Sub

    Public Sub SizeToCols(ByVal iColNo As Integer)
        RoundedListview1.SizeToCols(iColNo)

    End Sub
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub comRoomType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comRoomType.SelectedIndexChanged
        Dim objItem As CustomControl.ComboBoxExItem = Me.comRoomType.SelectedItem
        If Not objItem Is Nothing Then
            ' ItemData holds 0 to 3 from the constructor and maps onto eRoomType.
            Dim iNewType As eRoomType = CInt(objItem.ItemData)
            ' Picking the type already shown starts no query, and this also covers the
            ' SelectedIndex = 0 set in the constructor.
            If iNewType <> m_eCurrentFilter Then
                m_eCurrentFilter = iNewType
                StartQuery()
            End If
        End If
    End Sub
End Class
